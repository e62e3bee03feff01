<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TALNOTIX_Updater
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
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Updater))
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.utpc_Account = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.uce_Neustart = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.uce_Aktiviert = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.ul_Neustart = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_aktiviert = New Infragistics.Win.Misc.UltraLabel()
        Me.upb_help = New Infragistics.Win.Misc.UltraButton()
        Me.iml_Form_Large = New System.Windows.Forms.ImageList(Me.components)
        Me.ul_Version = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_Version = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.iml_Form_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.utc_Form = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.upa_Form_Top = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_logo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.upa_Form_Bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_Speichern = New Infragistics.Win.Misc.UltraButton()
        Me.upb_Abbrechen = New Infragistics.Win.Misc.UltraButton()
        Me.fbd_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.uttm_form = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.umbm_form = New Infragistics.Win.UltraMessageBox.UltraMessageBoxManager(Me.components)
        Me.utpc_Account.SuspendLayout()
        CType(Me.uce_Neustart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Aktiviert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Version, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Form.SuspendLayout()
        Me.upa_Form_Top.ClientArea.SuspendLayout()
        Me.upa_Form_Top.SuspendLayout()
        Me.upa_Form_Bottom.ClientArea.SuspendLayout()
        Me.upa_Form_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'utpc_Account
        '
        Me.utpc_Account.Controls.Add(Me.uce_Neustart)
        Me.utpc_Account.Controls.Add(Me.uce_Aktiviert)
        Me.utpc_Account.Controls.Add(Me.ul_Neustart)
        Me.utpc_Account.Controls.Add(Me.ul_aktiviert)
        Me.utpc_Account.Controls.Add(Me.upb_help)
        Me.utpc_Account.Controls.Add(Me.ul_Version)
        Me.utpc_Account.Controls.Add(Me.ute_Version)
        Me.utpc_Account.Location = New System.Drawing.Point(2, 21)
        Me.utpc_Account.Margin = New System.Windows.Forms.Padding(2)
        Me.utpc_Account.Name = "utpc_Account"
        Me.utpc_Account.Size = New System.Drawing.Size(472, 96)
        '
        'uce_Neustart
        '
        Me.uce_Neustart.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        ValueListItem1.DataValue = "0"
        ValueListItem1.DisplayText = "Nein"
        ValueListItem2.DataValue = "1"
        ValueListItem2.DisplayText = "Ja"
        Me.uce_Neustart.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.uce_Neustart.Location = New System.Drawing.Point(115, 57)
        Me.uce_Neustart.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_Neustart.Name = "uce_Neustart"
        Me.uce_Neustart.Size = New System.Drawing.Size(75, 21)
        Me.uce_Neustart.TabIndex = 41
        '
        'uce_Aktiviert
        '
        Me.uce_Aktiviert.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        ValueListItem3.DataValue = "0"
        ValueListItem3.DisplayText = "Nein"
        ValueListItem4.DataValue = "1"
        ValueListItem4.DisplayText = "Ja"
        Me.uce_Aktiviert.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem3, ValueListItem4})
        Me.uce_Aktiviert.Location = New System.Drawing.Point(115, 36)
        Me.uce_Aktiviert.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_Aktiviert.Name = "uce_Aktiviert"
        Me.uce_Aktiviert.Size = New System.Drawing.Size(75, 21)
        Me.uce_Aktiviert.TabIndex = 40
        '
        'ul_Neustart
        '
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.BackColor2 = System.Drawing.Color.Transparent
        Appearance1.TextHAlignAsString = "Right"
        Appearance1.TextVAlignAsString = "Middle"
        Me.ul_Neustart.Appearance = Appearance1
        Me.ul_Neustart.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_Neustart.Location = New System.Drawing.Point(36, 57)
        Me.ul_Neustart.Name = "ul_Neustart"
        Me.ul_Neustart.Size = New System.Drawing.Size(75, 20)
        Me.ul_Neustart.TabIndex = 39
        Me.ul_Neustart.Text = "Neustart:"
        '
        'ul_aktiviert
        '
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.BackColor2 = System.Drawing.Color.Transparent
        Appearance2.TextHAlignAsString = "Right"
        Appearance2.TextVAlignAsString = "Middle"
        Me.ul_aktiviert.Appearance = Appearance2
        Me.ul_aktiviert.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_aktiviert.Location = New System.Drawing.Point(36, 36)
        Me.ul_aktiviert.Name = "ul_aktiviert"
        Me.ul_aktiviert.Size = New System.Drawing.Size(75, 20)
        Me.ul_aktiviert.TabIndex = 37
        Me.ul_aktiviert.Text = "Aktiviert:"
        '
        'upb_help
        '
        Appearance3.Image = "Question_32.png"
        Appearance3.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance3.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.upb_help.Appearance = Appearance3
        Me.upb_help.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007CommandButton
        Me.upb_help.ImageList = Me.iml_Form_Large
        Me.upb_help.ImageSize = New System.Drawing.Size(32, 32)
        Me.upb_help.Location = New System.Drawing.Point(395, 15)
        Me.upb_help.Name = "upb_help"
        Me.upb_help.Size = New System.Drawing.Size(30, 32)
        Me.upb_help.TabIndex = 35
        '
        'iml_Form_Large
        '
        Me.iml_Form_Large.ImageStream = CType(resources.GetObject("iml_Form_Large.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Form_Large.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Form_Large.Images.SetKeyName(0, "Question_32.png")
        '
        'ul_Version
        '
        Appearance4.BackColor = System.Drawing.Color.Transparent
        Appearance4.BackColor2 = System.Drawing.Color.Transparent
        Appearance4.TextHAlignAsString = "Right"
        Appearance4.TextVAlignAsString = "Middle"
        Me.ul_Version.Appearance = Appearance4
        Me.ul_Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_Version.Location = New System.Drawing.Point(36, 15)
        Me.ul_Version.Name = "ul_Version"
        Me.ul_Version.Size = New System.Drawing.Size(75, 20)
        Me.ul_Version.TabIndex = 20
        Me.ul_Version.Text = "Version:"
        '
        'ute_Version
        '
        Me.ute_Version.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_Version.Enabled = False
        Me.ute_Version.Location = New System.Drawing.Point(115, 15)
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
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(472, 96)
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
        'utc_Form
        '
        Appearance8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance8.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.utc_Form.ActiveTabAppearance = Appearance8
        Appearance9.BackColor = System.Drawing.Color.White
        Appearance9.BackColor2 = System.Drawing.Color.White
        Me.utc_Form.Appearance = Appearance9
        Me.utc_Form.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_Form.Controls.Add(Me.utpc_Account)
        Me.utc_Form.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_Form.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_Form.Location = New System.Drawing.Point(0, 56)
        Me.utc_Form.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Form.Name = "utc_Form"
        Me.utc_Form.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_Form.Size = New System.Drawing.Size(476, 119)
        Me.utc_Form.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Office2010KeyTips
        Appearance12.BackColor = System.Drawing.Color.Silver
        Me.utc_Form.TabHeaderAreaAppearance = Appearance12
        Me.utc_Form.TabIndex = 0
        UltraTab1.TabPage = Me.utpc_Account
        UltraTab1.Text = "Updater"
        UltraTab2.TabPage = Me.UltraTabPageControl1
        UltraTab2.Text = "Hidden"
        UltraTab2.Visible = False
        Me.utc_Form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        Me.utc_Form.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(472, 96)
        '
        'upa_Form_Top
        '
        Appearance5.BackColor = System.Drawing.Color.White
        Me.upa_Form_Top.Appearance = Appearance5
        '
        'upa_Form_Top.ClientArea
        '
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.upb_logo)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.upa_Form_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Form_Top.Location = New System.Drawing.Point(0, 0)
        Me.upa_Form_Top.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Top.Name = "upa_Form_Top"
        Me.upa_Form_Top.Size = New System.Drawing.Size(476, 56)
        Me.upa_Form_Top.TabIndex = 21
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
        Appearance6.TextHAlignAsString = "Right"
        Appearance6.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance6
        Me.UltraLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.UltraLabel1.Location = New System.Drawing.Point(116, 10)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(350, 45)
        Me.UltraLabel1.TabIndex = 0
        Me.UltraLabel1.Text = "TALNOTIX.NET"
        '
        'upa_Form_Bottom
        '
        Appearance7.BackColor = System.Drawing.Color.White
        Me.upa_Form_Bottom.Appearance = Appearance7
        '
        'upa_Form_Bottom.ClientArea
        '
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Speichern)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Abbrechen)
        Me.upa_Form_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_Form_Bottom.Location = New System.Drawing.Point(0, 175)
        Me.upa_Form_Bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Bottom.Name = "upa_Form_Bottom"
        Me.upa_Form_Bottom.Size = New System.Drawing.Size(476, 32)
        Me.upa_Form_Bottom.TabIndex = 22
        '
        'upb_Speichern
        '
        Appearance10.Image = "OK16.png"
        Me.upb_Speichern.Appearance = Appearance10
        Me.upb_Speichern.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007CommandButton
        Me.upb_Speichern.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Speichern.ImageList = Me.iml_Form_Small
        Me.upb_Speichern.Location = New System.Drawing.Point(276, 0)
        Me.upb_Speichern.Name = "upb_Speichern"
        Me.upb_Speichern.Size = New System.Drawing.Size(100, 32)
        Me.upb_Speichern.TabIndex = 4
        Me.upb_Speichern.Text = "Speichern"
        '
        'upb_Abbrechen
        '
        Appearance11.Image = "Cancel16.png"
        Me.upb_Abbrechen.Appearance = Appearance11
        Me.upb_Abbrechen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007CommandButton
        Me.upb_Abbrechen.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_Abbrechen.ImageList = Me.iml_Form_Small
        Me.upb_Abbrechen.Location = New System.Drawing.Point(376, 0)
        Me.upb_Abbrechen.Name = "upb_Abbrechen"
        Me.upb_Abbrechen.Size = New System.Drawing.Size(100, 32)
        Me.upb_Abbrechen.TabIndex = 5
        Me.upb_Abbrechen.Text = "Schließen"
        '
        'uttm_form
        '
        Me.uttm_form.AutoPopDelay = 10000
        Me.uttm_form.ContainingControl = Me
        Me.uttm_form.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007
        '
        'umbm_form
        '
        Me.umbm_form.ContainingControl = Me
        Me.umbm_form.StartPosition = Infragistics.Win.UltraMessageBox.DialogStartPosition.CenterScreen
        '
        'frm_TALNOTIX_Updater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 207)
        Me.Controls.Add(Me.utc_Form)
        Me.Controls.Add(Me.upa_Form_Bottom)
        Me.Controls.Add(Me.upa_Form_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frm_TALNOTIX_Updater"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TALNOTIX.Service.NET"
        Me.utpc_Account.ResumeLayout(False)
        Me.utpc_Account.PerformLayout()
        CType(Me.uce_Neustart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Aktiviert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Version, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Form.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.ResumeLayout(False)
        Me.upa_Form_Top.ResumeLayout(False)
        Me.upa_Form_Bottom.ClientArea.ResumeLayout(False)
        Me.upa_Form_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utc_Form As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents utpc_Account As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ul_Version As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ute_Version As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents upa_Form_Top As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upa_Form_Bottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents upb_Speichern As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_Abbrechen As Infragistics.Win.Misc.UltraButton
    Friend WithEvents iml_Form_Small As System.Windows.Forms.ImageList
    Friend WithEvents fbd_folder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents upb_help As Infragistics.Win.Misc.UltraButton
    Friend WithEvents iml_Form_Large As System.Windows.Forms.ImageList
    Friend WithEvents uttm_form As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents upb_logo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents ul_Neustart As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ul_aktiviert As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uce_Neustart As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents uce_Aktiviert As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents umbm_form As Infragistics.Win.UltraMessageBox.UltraMessageBoxManager
End Class
