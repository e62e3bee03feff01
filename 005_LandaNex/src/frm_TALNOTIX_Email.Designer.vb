<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TALNOTIX_Email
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Email))
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.utpc_Account = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ulv_files = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.iml_Form_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.upb_file = New Infragistics.Win.Misc.UltraButton()
        Me.ul_email_adresse = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_Email = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.iml_Form_Large = New System.Windows.Forms.ImageList(Me.components)
        Me.upa_Form_Top = New Infragistics.Win.Misc.UltraPanel()
        Me.ufll_emu = New Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel()
        Me.upb_logo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.upa_Form_Bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_Speichern = New Infragistics.Win.Misc.UltraButton()
        Me.upb_Abbrechen = New Infragistics.Win.Misc.UltraButton()
        Me.utc_Form = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.utpc_Account.SuspendLayout()
        CType(Me.ulv_files, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Email, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_Form_Top.ClientArea.SuspendLayout()
        Me.upa_Form_Top.SuspendLayout()
        Me.upa_Form_Bottom.ClientArea.SuspendLayout()
        Me.upa_Form_Bottom.SuspendLayout()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Form.SuspendLayout()
        Me.SuspendLayout()
        '
        'utpc_Account
        '
        Me.utpc_Account.Controls.Add(Me.ulv_files)
        Me.utpc_Account.Controls.Add(Me.upb_file)
        Me.utpc_Account.Controls.Add(Me.ul_email_adresse)
        Me.utpc_Account.Controls.Add(Me.ute_Email)
        Me.utpc_Account.Location = New System.Drawing.Point(2, 21)
        Me.utpc_Account.Margin = New System.Windows.Forms.Padding(2)
        Me.utpc_Account.Name = "utpc_Account"
        Me.utpc_Account.Size = New System.Drawing.Size(679, 145)
        '
        'ulv_files
        '
        Me.ulv_files.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[False]
        Me.ulv_files.Location = New System.Drawing.Point(156, 40)
        Me.ulv_files.Name = "ulv_files"
        Me.ulv_files.Size = New System.Drawing.Size(504, 97)
        Me.ulv_files.TabIndex = 22
        Me.ulv_files.Text = "UltraListView1"
        Me.ulv_files.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        Me.ulv_files.ViewSettingsDetails.ImageList = Me.iml_Form_Small
        Me.ulv_files.ViewSettingsList.ImageList = Me.iml_Form_Small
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
        'upb_file
        '
        Appearance17.Image = "Add Green16.png"
        Me.upb_file.Appearance = Appearance17
        Me.upb_file.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_file.ImageList = Me.iml_Form_Small
        Me.upb_file.Location = New System.Drawing.Point(25, 41)
        Me.upb_file.Name = "upb_file"
        Me.upb_file.Size = New System.Drawing.Size(127, 32)
        Me.upb_file.TabIndex = 21
        Me.upb_file.Text = "Datei anhängen"
        '
        'ul_email_adresse
        '
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Appearance3.BackColor2 = System.Drawing.Color.Transparent
        Appearance3.TextHAlignAsString = "Right"
        Appearance3.TextVAlignAsString = "Middle"
        Me.ul_email_adresse.Appearance = Appearance3
        Me.ul_email_adresse.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_email_adresse.Location = New System.Drawing.Point(36, 15)
        Me.ul_email_adresse.Name = "ul_email_adresse"
        Me.ul_email_adresse.Size = New System.Drawing.Size(116, 20)
        Me.ul_email_adresse.TabIndex = 20
        Me.ul_email_adresse.Text = "Ihre E-Mail Adresse:"
        '
        'ute_Email
        '
        Me.ute_Email.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.VisualStudio2005
        Me.ute_Email.Location = New System.Drawing.Point(156, 15)
        Me.ute_Email.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Email.MaxLength = 200
        Me.ute_Email.Name = "ute_Email"
        Me.ute_Email.Size = New System.Drawing.Size(504, 21)
        Me.ute_Email.TabIndex = 17
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(679, 145)
        '
        'iml_Form_Large
        '
        Me.iml_Form_Large.ImageStream = CType(resources.GetObject("iml_Form_Large.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Form_Large.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Form_Large.Images.SetKeyName(0, "Question_32.png")
        '
        'upa_Form_Top
        '
        Appearance20.BackColor = System.Drawing.Color.White
        Me.upa_Form_Top.Appearance = Appearance20
        '
        'upa_Form_Top.ClientArea
        '
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.ufll_emu)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.upb_logo)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.upa_Form_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Form_Top.Location = New System.Drawing.Point(0, 0)
        Me.upa_Form_Top.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Top.Name = "upa_Form_Top"
        Me.upa_Form_Top.Size = New System.Drawing.Size(683, 137)
        Me.upa_Form_Top.TabIndex = 22
        '
        'ufll_emu
        '
        Me.ufll_emu.Location = New System.Drawing.Point(9, 56)
        Me.ufll_emu.Name = "ufll_emu"
        Me.ufll_emu.Size = New System.Drawing.Size(664, 76)
        Me.ufll_emu.TabIndex = 7
        Me.ufll_emu.TabStop = True
        Me.ufll_emu.Value = resources.GetString("ufll_emu.Value")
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
        Appearance1.TextHAlignAsString = "Right"
        Appearance1.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance1
        Me.UltraLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.UltraLabel1.Location = New System.Drawing.Point(116, 10)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(557, 45)
        Me.UltraLabel1.TabIndex = 0
        Me.UltraLabel1.Text = "TALNOTIX.NET"
        '
        'upa_Form_Bottom
        '
        Appearance18.BackColor = System.Drawing.Color.White
        Me.upa_Form_Bottom.Appearance = Appearance18
        '
        'upa_Form_Bottom.ClientArea
        '
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Speichern)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Abbrechen)
        Me.upa_Form_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_Form_Bottom.Location = New System.Drawing.Point(0, 305)
        Me.upa_Form_Bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Bottom.Name = "upa_Form_Bottom"
        Me.upa_Form_Bottom.Size = New System.Drawing.Size(683, 32)
        Me.upa_Form_Bottom.TabIndex = 23
        '
        'upb_Speichern
        '
        Appearance5.Image = "OK16.png"
        Me.upb_Speichern.Appearance = Appearance5
        Me.upb_Speichern.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_Speichern.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Speichern.ImageList = Me.iml_Form_Small
        Me.upb_Speichern.Location = New System.Drawing.Point(483, 0)
        Me.upb_Speichern.Name = "upb_Speichern"
        Me.upb_Speichern.Size = New System.Drawing.Size(100, 32)
        Me.upb_Speichern.TabIndex = 4
        Me.upb_Speichern.Text = "Senden"
        '
        'upb_Abbrechen
        '
        Appearance6.Image = "Cancel16.png"
        Me.upb_Abbrechen.Appearance = Appearance6
        Me.upb_Abbrechen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_Abbrechen.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Abbrechen.ImageList = Me.iml_Form_Small
        Me.upb_Abbrechen.Location = New System.Drawing.Point(583, 0)
        Me.upb_Abbrechen.Name = "upb_Abbrechen"
        Me.upb_Abbrechen.Size = New System.Drawing.Size(100, 32)
        Me.upb_Abbrechen.TabIndex = 5
        Me.upb_Abbrechen.Text = "Schließen"
        '
        'utc_Form
        '
        Appearance8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance8.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.utc_Form.ActiveTabAppearance = Appearance8
        Appearance2.BackColor = System.Drawing.Color.White
        Appearance2.BackColor2 = System.Drawing.Color.White
        Me.utc_Form.Appearance = Appearance2
        Me.utc_Form.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_Form.Controls.Add(Me.utpc_Account)
        Me.utc_Form.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_Form.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_Form.Location = New System.Drawing.Point(0, 137)
        Me.utc_Form.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Form.Name = "utc_Form"
        Me.utc_Form.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_Form.Size = New System.Drawing.Size(683, 168)
        Me.utc_Form.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Wizard
        Appearance7.BackColor = System.Drawing.Color.Silver
        Me.utc_Form.TabHeaderAreaAppearance = Appearance7
        Me.utc_Form.TabIndex = 24
        UltraTab2.TabPage = Me.utpc_Account
        UltraTab2.Text = "Email"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Hidden"
        UltraTab1.Visible = False
        Me.utc_Form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab2, UltraTab1})
        Me.utc_Form.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(679, 145)
        '
        'frm_TALNOTIX_Email
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(683, 337)
        Me.Controls.Add(Me.utc_Form)
        Me.Controls.Add(Me.upa_Form_Bottom)
        Me.Controls.Add(Me.upa_Form_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_TALNOTIX_Email"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TALNOTIX.Service.NET"
        Me.utpc_Account.ResumeLayout(False)
        Me.utpc_Account.PerformLayout()
        CType(Me.ulv_files, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Email, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_Form_Top.ClientArea.ResumeLayout(False)
        Me.upa_Form_Top.ResumeLayout(False)
        Me.upa_Form_Bottom.ClientArea.ResumeLayout(False)
        Me.upa_Form_Bottom.ResumeLayout(False)
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Form.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents upa_Form_Top As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents upb_logo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents iml_Form_Large As System.Windows.Forms.ImageList
    Friend WithEvents iml_Form_Small As System.Windows.Forms.ImageList
    Friend WithEvents upa_Form_Bottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents upb_Speichern As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_Abbrechen As Infragistics.Win.Misc.UltraButton
    Friend WithEvents utc_Form As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpc_Account As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ul_email_adresse As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ute_Email As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ufll_emu As Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel
    Friend WithEvents upb_file As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ulv_files As Infragistics.Win.UltraWinListView.UltraListView
End Class
