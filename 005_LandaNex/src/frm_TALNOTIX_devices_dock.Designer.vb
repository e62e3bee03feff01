<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TALNOTIX_devices_dock
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_devices_dock))
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.upb_close = New Infragistics.Win.Misc.UltraButton()
        Me.uch_vordergrund = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraPictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.udg_devices = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.upb_close_top = New Infragistics.Win.Misc.UltraButton()
        CType(Me.uch_vordergrund, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udg_devices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'upb_close
        '
        Me.upb_close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.upb_close.Location = New System.Drawing.Point(10, 184)
        Me.upb_close.Margin = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.upb_close.Name = "upb_close"
        Me.upb_close.Size = New System.Drawing.Size(200, 32)
        Me.upb_close.TabIndex = 0
        Me.upb_close.Text = "&Schließen"
        '
        'uch_vordergrund
        '
        Me.uch_vordergrund.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.uch_vordergrund.Location = New System.Drawing.Point(10, 222)
        Me.uch_vordergrund.Margin = New System.Windows.Forms.Padding(10, 3, 3, 10)
        Me.uch_vordergrund.Name = "uch_vordergrund"
        Me.uch_vordergrund.Size = New System.Drawing.Size(198, 20)
        Me.uch_vordergrund.TabIndex = 1
        Me.uch_vordergrund.Text = "immer im Vordergrund"
        '
        'UltraPictureBox1
        '
        Me.UltraPictureBox1.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox1.Image = CType(resources.GetObject("UltraPictureBox1.Image"), Object)
        Me.UltraPictureBox1.Location = New System.Drawing.Point(10, 10)
        Me.UltraPictureBox1.Margin = New System.Windows.Forms.Padding(10, 10, 10, 3)
        Me.UltraPictureBox1.Name = "UltraPictureBox1"
        Me.UltraPictureBox1.Size = New System.Drawing.Size(198, 66)
        Me.UltraPictureBox1.TabIndex = 2
        '
        'udg_devices
        '
        Me.udg_devices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Appearance3.Image = My.Resources.Resources.SAP
        Me.udg_devices.DisplayLayout.Override.ActiveCardCaptionAppearance = Appearance3
        Appearance1.Image = My.Resources.Resources.TALNOTIX
        Me.udg_devices.DisplayLayout.Override.CardAreaAppearance = Appearance1
        Appearance2.Image = My.Resources.Resources.TALNOTIX
        Me.udg_devices.DisplayLayout.Override.CardCaptionAppearance = Appearance2
        Me.udg_devices.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_devices.Location = New System.Drawing.Point(10, 82)
        Me.udg_devices.Name = "udg_devices"
        Me.udg_devices.Size = New System.Drawing.Size(200, 96)
        Me.udg_devices.TabIndex = 3
        Me.udg_devices.Text = "Devices"
        '
        'upb_close_top
        '
        Me.upb_close_top.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.upb_close_top.Location = New System.Drawing.Point(187, 3)
        Me.upb_close_top.Margin = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.upb_close_top.Name = "upb_close_top"
        Me.upb_close_top.Size = New System.Drawing.Size(30, 28)
        Me.upb_close_top.TabIndex = 4
        Me.upb_close_top.Text = "X"
        '
        'frm_TALNOTIX_devices_dock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(220, 261)
        Me.Controls.Add(Me.upb_close_top)
        Me.Controls.Add(Me.udg_devices)
        Me.Controls.Add(Me.UltraPictureBox1)
        Me.Controls.Add(Me.uch_vordergrund)
        Me.Controls.Add(Me.upb_close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frm_TALNOTIX_devices_dock"
        Me.ShowInTaskbar = False
        CType(Me.uch_vordergrund, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udg_devices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents upb_close As Infragistics.Win.Misc.UltraButton
    Friend WithEvents uch_vordergrund As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraPictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents udg_devices As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents upb_close_top As Infragistics.Win.Misc.UltraButton
End Class
