<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Start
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Start))
        Me.nfi_TALNOTIX = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cms_TALNOTIX = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btn_config = New System.Windows.Forms.ToolStripMenuItem()
        Me.btn_devices = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_support = New System.Windows.Forms.ToolStripMenuItem()
        Me.btn_menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.btn_update_manuell = New System.Windows.Forms.ToolStripMenuItem()
        Me.btn_updater_config = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.upb_start = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.cms_TALNOTIX.SuspendLayout()
        Me.SuspendLayout()
        '
        'nfi_TALNOTIX
        '
        Me.nfi_TALNOTIX.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.nfi_TALNOTIX.BalloonTipText = "TALNOTIX.Service.NET"
        Me.nfi_TALNOTIX.BalloonTipTitle = "TALNOTIX.Service.NET"
        Me.nfi_TALNOTIX.ContextMenuStrip = Me.cms_TALNOTIX
        Me.nfi_TALNOTIX.Icon = CType(resources.GetObject("nfi_TALNOTIX.Icon"), System.Drawing.Icon)
        Me.nfi_TALNOTIX.Text = "TALNOTIX.Service.NET"
        Me.nfi_TALNOTIX.Visible = True
        '
        'cms_TALNOTIX
        '
        Me.cms_TALNOTIX.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cms_TALNOTIX.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btn_config, Me.btn_devices, Me.ToolStripSeparator1, Me.btn_support, Me.btn_menu, Me.ToolStripSeparator2, Me.btn_exit})
        Me.cms_TALNOTIX.Name = "ContextMenuStrip1"
        Me.cms_TALNOTIX.Size = New System.Drawing.Size(157, 168)
        '
        'btn_config
        '
        Me.btn_config.Image = CType(resources.GetObject("btn_config.Image"), System.Drawing.Image)
        Me.btn_config.Name = "btn_config"
        Me.btn_config.Size = New System.Drawing.Size(156, 26)
        Me.btn_config.Text = "Konfiguration"
        '
        'btn_devices
        '
        Me.btn_devices.Image = CType(resources.GetObject("btn_devices.Image"), System.Drawing.Image)
        Me.btn_devices.Name = "btn_devices"
        Me.btn_devices.Size = New System.Drawing.Size(156, 26)
        Me.btn_devices.Text = "Geräteliste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(153, 6)
        '
        'btn_support
        '
        Me.btn_support.Image = CType(resources.GetObject("btn_support.Image"), System.Drawing.Image)
        Me.btn_support.Name = "btn_support"
        Me.btn_support.Size = New System.Drawing.Size(156, 26)
        Me.btn_support.Text = "Support"
        '
        'btn_menu
        '
        Me.btn_menu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btn_update_manuell, Me.btn_updater_config})
        Me.btn_menu.Image = My.Resources.Settings_Edit32
        Me.btn_menu.Name = "btn_menu"
        Me.btn_menu.Size = New System.Drawing.Size(156, 26)
        Me.btn_menu.Text = "Updater"
        '
        'btn_update_manuell
        '
        Me.btn_update_manuell.Name = "btn_update_manuell"
        Me.btn_update_manuell.Size = New System.Drawing.Size(190, 22)
        Me.btn_update_manuell.Text = "Update abrufen"
        '
        'btn_updater_config
        '
        Me.btn_updater_config.Name = "btn_updater_config"
        Me.btn_updater_config.Size = New System.Drawing.Size(190, 22)
        Me.btn_updater_config.Text = "Updater konfigurieren"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(153, 6)
        '
        'btn_exit
        '
        Me.btn_exit.Image = My.Resources.Folder__Adorner_in_front__Cancel32
        Me.btn_exit.Name = "btn_exit"
        Me.btn_exit.Size = New System.Drawing.Size(156, 26)
        Me.btn_exit.Text = "Beenden"
        '
        'upb_start
        '
        Me.upb_start.BorderShadowColor = System.Drawing.Color.Empty
        Me.upb_start.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upb_start.Image = CType(resources.GetObject("upb_start.Image"), Object)
        Me.upb_start.ImageTransparentColor = System.Drawing.Color.White
        Me.upb_start.Location = New System.Drawing.Point(0, 0)
        Me.upb_start.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_start.Name = "upb_start"
        Me.upb_start.Size = New System.Drawing.Size(75, 81)
        Me.upb_start.TabIndex = 1
        '
        'Start
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(75, 81)
        Me.ControlBox = False
        Me.Controls.Add(Me.upb_start)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Start"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Start"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.cms_TALNOTIX.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents nfi_TALNOTIX As NotifyIcon
    Friend WithEvents cms_TALNOTIX As ContextMenuStrip
    Friend WithEvents btn_config As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btn_menu As ToolStripMenuItem
    Friend WithEvents btn_update_manuell As ToolStripMenuItem
    Friend WithEvents btn_updater_config As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btn_exit As ToolStripMenuItem
    Friend WithEvents upb_start As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents btn_devices As ToolStripMenuItem
    Friend WithEvents btn_support As ToolStripMenuItem
End Class
