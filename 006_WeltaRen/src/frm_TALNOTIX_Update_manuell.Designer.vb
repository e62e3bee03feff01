<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TALNOTIX_Update_manuell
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
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Update_manuell))
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.utpc_Account = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ul_file = New Infragistics.Win.Misc.UltraLabel()
        Me.upr_file_copy = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.ul_Neustart = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_aktiviert = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_Aktiviert = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ul_Version = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_Version = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.iml_Form_Large = New System.Windows.Forms.ImageList(Me.components)
        Me.iml_Form_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.fbd_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.bgw_progressbar = New System.ComponentModel.BackgroundWorker()
        Me.utc_Form = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.upa_Form_Bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_Speichern = New Infragistics.Win.Misc.UltraButton()
        Me.upb_Abbrechen = New Infragistics.Win.Misc.UltraButton()
        Me.upa_Form_Top = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_logo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.uttm_form = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.utpc_Account.SuspendLayout()
        CType(Me.ute_Aktiviert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Version, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Form.SuspendLayout()
        Me.upa_Form_Bottom.ClientArea.SuspendLayout()
        Me.upa_Form_Bottom.SuspendLayout()
        Me.upa_Form_Top.ClientArea.SuspendLayout()
        Me.upa_Form_Top.SuspendLayout()
        Me.SuspendLayout()
        '
        'utpc_Account
        '
        Me.utpc_Account.Controls.Add(Me.ul_file)
        Me.utpc_Account.Controls.Add(Me.upr_file_copy)
        Me.utpc_Account.Controls.Add(Me.ul_Neustart)
        Me.utpc_Account.Controls.Add(Me.ul_aktiviert)
        Me.utpc_Account.Controls.Add(Me.ute_Aktiviert)
        Me.utpc_Account.Controls.Add(Me.ul_Version)
        Me.utpc_Account.Controls.Add(Me.ute_Version)
        Me.utpc_Account.Location = New System.Drawing.Point(2, 21)
        Me.utpc_Account.Margin = New System.Windows.Forms.Padding(2)
        Me.utpc_Account.Name = "utpc_Account"
        Me.utpc_Account.Size = New System.Drawing.Size(545, 150)
        '
        'ul_file
        '
        Appearance6.BackColor = System.Drawing.Color.Transparent
        Appearance6.BackColor2 = System.Drawing.Color.Transparent
        Appearance6.TextHAlignAsString = "Left"
        Appearance6.TextVAlignAsString = "Middle"
        Me.ul_file.Appearance = Appearance6
        Me.ul_file.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_file.Location = New System.Drawing.Point(115, 95)
        Me.ul_file.Name = "ul_file"
        Me.ul_file.Size = New System.Drawing.Size(319, 20)
        Me.ul_file.TabIndex = 41
        '
        'upr_file_copy
        '
        Me.upr_file_copy.Location = New System.Drawing.Point(115, 71)
        Me.upr_file_copy.Margin = New System.Windows.Forms.Padding(2)
        Me.upr_file_copy.Name = "upr_file_copy"
        Me.upr_file_copy.Size = New System.Drawing.Size(319, 19)
        Me.upr_file_copy.Style = Infragistics.Win.UltraWinProgressBar.ProgressBarStyle.Continuous
        Me.upr_file_copy.TabIndex = 40
        Me.upr_file_copy.Text = "[Formatted]"
        '
        'ul_Neustart
        '
        Appearance11.BackColor = System.Drawing.Color.Transparent
        Appearance11.BackColor2 = System.Drawing.Color.Transparent
        Appearance11.TextHAlignAsString = "Left"
        Appearance11.TextVAlignAsString = "Middle"
        Me.ul_Neustart.Appearance = Appearance11
        Me.ul_Neustart.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_Neustart.Location = New System.Drawing.Point(284, 15)
        Me.ul_Neustart.Name = "ul_Neustart"
        Me.ul_Neustart.Size = New System.Drawing.Size(75, 20)
        Me.ul_Neustart.TabIndex = 39
        Me.ul_Neustart.Text = "Server:"
        '
        'ul_aktiviert
        '
        Appearance7.BackColor = System.Drawing.Color.Transparent
        Appearance7.BackColor2 = System.Drawing.Color.Transparent
        Appearance7.TextHAlignAsString = "Left"
        Appearance7.TextVAlignAsString = "Middle"
        Me.ul_aktiviert.Appearance = Appearance7
        Me.ul_aktiviert.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_aktiviert.Location = New System.Drawing.Point(115, 15)
        Me.ul_aktiviert.Name = "ul_aktiviert"
        Me.ul_aktiviert.Size = New System.Drawing.Size(75, 20)
        Me.ul_aktiviert.TabIndex = 37
        Me.ul_aktiviert.Text = "Client:"
        '
        'ute_Aktiviert
        '
        Me.ute_Aktiviert.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Aktiviert.Location = New System.Drawing.Point(284, 36)
        Me.ute_Aktiviert.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Aktiviert.MaxLength = 50
        Me.ute_Aktiviert.Name = "ute_Aktiviert"
        Me.ute_Aktiviert.Size = New System.Drawing.Size(150, 21)
        Me.ute_Aktiviert.TabIndex = 36
        '
        'ul_Version
        '
        Appearance4.BackColor = System.Drawing.Color.Transparent
        Appearance4.BackColor2 = System.Drawing.Color.Transparent
        Appearance4.TextHAlignAsString = "Right"
        Appearance4.TextVAlignAsString = "Middle"
        Me.ul_Version.Appearance = Appearance4
        Me.ul_Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_Version.Location = New System.Drawing.Point(36, 36)
        Me.ul_Version.Name = "ul_Version"
        Me.ul_Version.Size = New System.Drawing.Size(75, 20)
        Me.ul_Version.TabIndex = 20
        Me.ul_Version.Text = "Version:"
        '
        'ute_Version
        '
        Me.ute_Version.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Version.Location = New System.Drawing.Point(115, 36)
        Me.ute_Version.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Version.MaxLength = 50
        Me.ute_Version.Name = "ute_Version"
        Me.ute_Version.Size = New System.Drawing.Size(150, 21)
        Me.ute_Version.TabIndex = 17
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(545, 150)
        '
        'iml_Form_Large
        '
        Me.iml_Form_Large.ImageStream = CType(resources.GetObject("iml_Form_Large.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Form_Large.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Form_Large.Images.SetKeyName(0, "Question_32.png")
        '
        'iml_Form_Small
        '
        Me.iml_Form_Small.ImageStream = CType(resources.GetObject("iml_Form_Small.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Form_Small.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Form_Small.Images.SetKeyName(0, "Add Green16.png")
        Me.iml_Form_Small.Images.SetKeyName(1, "Save16.png")
        Me.iml_Form_Small.Images.SetKeyName(2, "Delete16.png")
        Me.iml_Form_Small.Images.SetKeyName(3, "Cancel16.png")
        Me.iml_Form_Small.Images.SetKeyName(4, "Search16.png")
        Me.iml_Form_Small.Images.SetKeyName(5, "OK16.png")
        '
        'bgw_progressbar
        '
        Me.bgw_progressbar.WorkerReportsProgress = True
        Me.bgw_progressbar.WorkerSupportsCancellation = True
        '
        'utc_Form
        '
        Appearance10.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance10.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.utc_Form.ActiveTabAppearance = Appearance10
        Appearance8.BackColor = System.Drawing.Color.White
        Appearance8.BackColor2 = System.Drawing.Color.White
        Me.utc_Form.Appearance = Appearance8
        Me.utc_Form.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_Form.Controls.Add(Me.utpc_Account)
        Me.utc_Form.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_Form.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_Form.Location = New System.Drawing.Point(0, 56)
        Me.utc_Form.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Form.Name = "utc_Form"
        Me.utc_Form.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_Form.Size = New System.Drawing.Size(549, 173)
        Me.utc_Form.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.StateButtons
        Appearance9.BackColor = System.Drawing.Color.Silver
        Me.utc_Form.TabHeaderAreaAppearance = Appearance9
        Me.utc_Form.TabIndex = 23
        UltraTab1.TabPage = Me.utpc_Account
        UltraTab1.Text = "Update manuell"
        UltraTab2.TabPage = Me.UltraTabPageControl1
        UltraTab2.Text = "Hidden"
        UltraTab2.Visible = False
        Me.utc_Form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        Me.utc_Form.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(545, 150)
        '
        'upa_Form_Bottom
        '
        Appearance21.BackColor = System.Drawing.Color.White
        Me.upa_Form_Bottom.Appearance = Appearance21
        '
        'upa_Form_Bottom.ClientArea
        '
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Speichern)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Abbrechen)
        Me.upa_Form_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_Form_Bottom.Location = New System.Drawing.Point(0, 229)
        Me.upa_Form_Bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Bottom.Name = "upa_Form_Bottom"
        Me.upa_Form_Bottom.Size = New System.Drawing.Size(549, 32)
        Me.upa_Form_Bottom.TabIndex = 25
        '
        'upb_Speichern
        '
        Appearance31.Image = "OK16.png"
        Me.upb_Speichern.Appearance = Appearance31
        Me.upb_Speichern.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.upb_Speichern.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Speichern.ImageList = Me.iml_Form_Small
        Me.upb_Speichern.Location = New System.Drawing.Point(349, 0)
        Me.upb_Speichern.Name = "upb_Speichern"
        Me.upb_Speichern.Size = New System.Drawing.Size(100, 32)
        Me.upb_Speichern.TabIndex = 4
        Me.upb_Speichern.Text = "Updaten"
        '
        'upb_Abbrechen
        '
        Appearance27.Image = "Cancel16.png"
        Me.upb_Abbrechen.Appearance = Appearance27
        Me.upb_Abbrechen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.upb_Abbrechen.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Abbrechen.ImageList = Me.iml_Form_Small
        Me.upb_Abbrechen.Location = New System.Drawing.Point(449, 0)
        Me.upb_Abbrechen.Name = "upb_Abbrechen"
        Me.upb_Abbrechen.Size = New System.Drawing.Size(100, 32)
        Me.upb_Abbrechen.TabIndex = 5
        Me.upb_Abbrechen.Text = "Abbrechen"
        '
        'upa_Form_Top
        '
        Appearance24.BackColor = System.Drawing.Color.White
        Me.upa_Form_Top.Appearance = Appearance24
        '
        'upa_Form_Top.ClientArea
        '
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.upb_logo)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.upa_Form_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Form_Top.Location = New System.Drawing.Point(0, 0)
        Me.upa_Form_Top.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Top.Name = "upa_Form_Top"
        Me.upa_Form_Top.Size = New System.Drawing.Size(549, 56)
        Me.upa_Form_Top.TabIndex = 24
        '
        'upb_logo
        '
        Me.upb_logo.BorderShadowColor = System.Drawing.Color.Empty
        Me.upb_logo.Image = CType(resources.GetObject("upb_logo.Image"), Object)
        Me.upb_logo.Location = New System.Drawing.Point(9, 2)
        Me.upb_logo.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_logo.Name = "upb_logo"
        Me.upb_logo.Size = New System.Drawing.Size(91, 49)
        Me.upb_logo.TabIndex = 1
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance25.TextHAlignAsString = "Right"
        Appearance25.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance25
        Me.UltraLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.UltraLabel1.Location = New System.Drawing.Point(116, 10)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(423, 45)
        Me.UltraLabel1.TabIndex = 0
        Me.UltraLabel1.Text = "TALNOTIX.NET"
        '
        'uttm_form
        '
        Me.uttm_form.AutoPopDelay = 10000
        Me.uttm_form.ContainingControl = Me
        Me.uttm_form.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007
        '
        'frm_TALNOTIX_Update_manuell
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(549, 261)
        Me.Controls.Add(Me.utc_Form)
        Me.Controls.Add(Me.upa_Form_Bottom)
        Me.Controls.Add(Me.upa_Form_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_TALNOTIX_Update_manuell"
        Me.Text = "TALNOTIX.Service.NET"
        Me.utpc_Account.ResumeLayout(False)
        Me.utpc_Account.PerformLayout()
        CType(Me.ute_Aktiviert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Version, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Form.ResumeLayout(False)
        Me.upa_Form_Bottom.ClientArea.ResumeLayout(False)
        Me.upa_Form_Bottom.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.ResumeLayout(False)
        Me.upa_Form_Top.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents iml_Form_Large As System.Windows.Forms.ImageList
    Friend WithEvents iml_Form_Small As System.Windows.Forms.ImageList
    Friend WithEvents fbd_folder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents bgw_progressbar As System.ComponentModel.BackgroundWorker
    Friend WithEvents utc_Form As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpc_Account As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ul_file As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upr_file_copy As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents ul_Neustart As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ul_aktiviert As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ute_Aktiviert As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ul_Version As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ute_Version As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents upa_Form_Bottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents upb_Speichern As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_Abbrechen As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upa_Form_Top As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents upb_logo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uttm_form As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
End Class
