Partial Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim UltraLabel7_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel6_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel4_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton32 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton33 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton34 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_ftp_version_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_ftp_password_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_ftp_user_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_ftp_port_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_ftp_server_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_GroupByBox_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_GroupByBox_BandLabelAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_ActiveCellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_ActiveRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_CardAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_CellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_HeaderAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_RowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Auftraege_DisplayLayout_Override_TemplateAddRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_GroupByBox_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_GroupByBox_BandLabelAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_GroupByBox_PromptAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_ActiveCellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_ActiveRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_CardAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_CellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_GroupByRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_HeaderAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_RowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_Touren_DisplayLayout_Override_TemplateAddRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_GroupByBox_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_GroupByBox_BandLabelAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_GroupByBox_PromptAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_ActiveCellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_ActiveRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_CardAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_CellAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_GroupByRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_HeaderAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_RowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim udg_translation_DisplayLayout_Override_TemplateAddRowAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraExplorerBarGroup1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim UltraExplorerBarItem1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim UltraExplorerBarItem2 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim UltraExplorerBarGroup2 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim UltraExplorerBarItem3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim UltraExplorerBarGroup3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim UltraExplorerBarItem4 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim UltraExplorerBarItem5 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Me.TxeTour.Size = New System.Drawing.Size(976, 238)
        Me.TxeTour.TabIndex = 3
        '
        'PanTourTop.ClientArea
        '
        Me.PanTourTop.ClientArea.Controls.Add(Me.UltraLabel4)
        Me.PanTourTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanTourTop.Location = New System.Drawing.Point(0, 0)
        Me.PanTourTop.Name = "PanTourTop"
        Me.PanTourTop.Size = New System.Drawing.Size(976, 30)
        Me.PanTourTop.TabIndex = 0
        '
        'UltraLabel4
        '
        UltraLabel4_Appearance.TextHAlignAsString = "Left"
        UltraLabel4_Appearance.TextVAlignAsString = "Middle"
        Me.UltraLabel4.Appearance = UltraLabel4_Appearance
        Me.UltraLabel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraLabel4.Location = New System.Drawing.Point(0, 0)
        Me.UltraLabel4.Name = "UltraLabel4"
        Me.UltraLabel4.Size = New System.Drawing.Size(976, 30)
        Me.UltraLabel4.TabIndex = 0
        Me.UltraLabel4.Text = "Text - Tour"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.UltraPanel1)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(976, 268)
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.TxeTourPosition)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraPanel2)
        Me.UltraPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraPanel1.Location = New System.Drawing.Point(0, 0)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(976, 268)
        Me.UltraPanel1.TabIndex = 6
        '
        'TxeTourPosition
        '
        Me.TxeTourPosition.AcceptsReturn = True
        Me.TxeTourPosition.AcceptsTab = True
        Me.TxeTourPosition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxeTourPosition.Location = New System.Drawing.Point(0, 30)
        Me.TxeTourPosition.Multiline = True
        Me.TxeTourPosition.Name = "TxeTourPosition"
        Me.TxeTourPosition.Scrollbars = System.Windows.Forms.ScrollBars.Both
        Me.TxeTourPosition.Size = New System.Drawing.Size(976, 238)
        Me.TxeTourPosition.TabIndex = 3
        '
        'UltraPanel2.ClientArea
        '
        Me.UltraPanel2.ClientArea.Controls.Add(Me.UltraLabel6)
        Me.UltraPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraPanel2.Location = New System.Drawing.Point(0, 0)
        Me.UltraPanel2.Name = "UltraPanel2"
        Me.UltraPanel2.Size = New System.Drawing.Size(976, 30)
        Me.UltraPanel2.TabIndex = 0
        '
        'UltraLabel6
        '
        UltraLabel6_Appearance.TextHAlignAsString = "Left"
        UltraLabel6_Appearance.TextVAlignAsString = "Middle"
        Me.UltraLabel6.Appearance = UltraLabel6_Appearance
        Me.UltraLabel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraLabel6.Location = New System.Drawing.Point(0, 0)
        Me.UltraLabel6.Name = "UltraLabel6"
        Me.UltraLabel6.Size = New System.Drawing.Size(976, 30)
        Me.UltraLabel6.TabIndex = 1
        Me.UltraLabel6.Text = "Text - Station"
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Controls.Add(Me.UltraPanel3)
        Me.UltraTabPageControl4.Location = New System.Drawing.Point(2, 21)
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        Me.UltraTabPageControl4.Size = New System.Drawing.Size(976, 268)
        '
        'UltraPanel3.ClientArea
        '
        Me.UltraPanel3.ClientArea.Controls.Add(Me.TxePositionen)
        Me.UltraPanel3.ClientArea.Controls.Add(Me.UltraPanel4)
        Me.UltraPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraPanel3.Location = New System.Drawing.Point(0, 0)
        Me.UltraPanel3.Name = "UltraPanel3"
        Me.UltraPanel3.Size = New System.Drawing.Size(976, 268)
        Me.UltraPanel3.TabIndex = 6
        '
        'TxePositionen
        '
        Me.TxePositionen.AcceptsReturn = True
        Me.TxePositionen.AcceptsTab = True
        Me.TxePositionen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxePositionen.Location = New System.Drawing.Point(0, 30)
        Me.TxePositionen.Multiline = True
        Me.TxePositionen.Name = "TxePositionen"
        Me.TxePositionen.Scrollbars = System.Windows.Forms.ScrollBars.Both
        Me.TxePositionen.Size = New System.Drawing.Size(738, 238)
        Me.TxePositionen.TabIndex = 3
        '
        'UltraPanel4.ClientArea
        '
        Me.UltraPanel4.ClientArea.Controls.Add(Me.UltraLabel7)
        Me.UltraPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraPanel4.Location = New System.Drawing.Point(0, 0)
        Me.UltraPanel4.Name = "UltraPanel4"
        Me.UltraPanel4.Size = New System.Drawing.Size(738, 30)
        Me.UltraPanel4.TabIndex = 0
        '
        'UltraLabel7
        '
        UltraLabel7_Appearance.TextHAlignAsString = "Left"
        UltraLabel7_Appearance.TextVAlignAsString = "Middle"
        Me.UltraLabel7.Appearance = UltraLabel7_Appearance
        Me.UltraLabel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraLabel7.Location = New System.Drawing.Point(0, 0)
        Me.UltraLabel7.Name = "UltraLabel7"
        Me.UltraLabel7.Size = New System.Drawing.Size(738, 30)
        Me.UltraLabel7.TabIndex = 1
        Me.UltraLabel7.Text = "Text - Auftrag"
        '
        'utp_data_directory
        '
        Me.utp_data_directory.Controls.Add(Me.ugb_db)
        Me.utp_data_directory.Controls.Add(Me.ugb_out)
        Me.utp_data_directory.Controls.Add(Me.ugb_in)
        Me.utp_data_directory.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_directory.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_directory.Name = "utp_data_directory"
        Me.utp_data_directory.Size = New System.Drawing.Size(980, 291)
        '
        'ugb_db
        '
        Me.ugb_db.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugb_db.Controls.Add(Me.ute_db)
        Me.ugb_db.Location = New System.Drawing.Point(8, 158)
        Me.ugb_db.Margin = New System.Windows.Forms.Padding(2)
        Me.ugb_db.Name = "ugb_db"
        Me.ugb_db.Size = New System.Drawing.Size(847, 65)
        Me.ugb_db.TabIndex = 2
        Me.ugb_db.Text = "TaltaBex to Emulation DB Verzeichnis:"
        '
        'ute_db
        '
        Me.ute_db.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance3.Image = "Search16.png"
        EditorButton32.Appearance = Appearance3
        EditorButton32.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        EditorButton32.Text = "Suchen"
        Me.ute_db.ButtonsRight.Add(EditorButton32)
        Me.ute_db.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_db.ImageList = Me.iml_Form_Small
        Me.ute_db.Location = New System.Drawing.Point(11, 35)
        Me.ute_db.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_db.Name = "ute_db"
        Me.ute_db.Size = New System.Drawing.Size(821, 21)
        Me.ute_db.TabIndex = 1
        '
        'ugb_out
        '
        Me.ugb_out.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugb_out.Controls.Add(Me.ute_out)
        Me.ugb_out.Location = New System.Drawing.Point(8, 89)
        Me.ugb_out.Margin = New System.Windows.Forms.Padding(2)
        Me.ugb_out.Name = "ugb_out"
        Me.ugb_out.Size = New System.Drawing.Size(847, 65)
        Me.ugb_out.TabIndex = 1
        Me.ugb_out.Text = "TaltaBex to Emulation Verzeichnis:"
        '
        'ute_out
        '
        Me.ute_out.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.Image = "Search16.png"
        EditorButton33.Appearance = Appearance2
        EditorButton33.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        EditorButton33.Text = "Suchen"
        Me.ute_out.ButtonsRight.Add(EditorButton33)
        Me.ute_out.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_out.ImageList = Me.iml_Form_Small
        Me.ute_out.Location = New System.Drawing.Point(11, 35)
        Me.ute_out.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_out.Name = "ute_out"
        Me.ute_out.Size = New System.Drawing.Size(821, 21)
        Me.ute_out.TabIndex = 1
        '
        'ugb_in
        '
        Me.ugb_in.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugb_in.Controls.Add(Me.ute_in)
        Me.ugb_in.Location = New System.Drawing.Point(8, 19)
        Me.ugb_in.Margin = New System.Windows.Forms.Padding(2)
        Me.ugb_in.Name = "ugb_in"
        Me.ugb_in.Size = New System.Drawing.Size(847, 65)
        Me.ugb_in.TabIndex = 0
        Me.ugb_in.Text = "Emulation to TaltaBex Verzeichnis:"
        '
        'ute_in
        '
        Me.ute_in.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.Image = "Search16.png"
        EditorButton34.Appearance = Appearance1
        EditorButton34.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        EditorButton34.Text = "Suchen"
        Me.ute_in.ButtonsRight.Add(EditorButton34)
        Me.ute_in.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_in.ImageList = Me.iml_Form_Small
        Me.ute_in.Location = New System.Drawing.Point(11, 32)
        Me.ute_in.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_in.Name = "ute_in"
        Me.ute_in.Size = New System.Drawing.Size(821, 21)
        Me.ute_in.TabIndex = 0
        '
        'utp_data_ftp
        '
        Me.utp_data_ftp.Controls.Add(Me.upa_ftp)
        Me.utp_data_ftp.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_ftp.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_ftp.Name = "utp_data_ftp"
        Me.utp_data_ftp.Size = New System.Drawing.Size(980, 291)
        '
        'upa_ftp.ClientArea
        '
        Me.upa_ftp.ClientArea.Controls.Add(Me.TxtResultMessage)
        Me.upa_ftp.ClientArea.Controls.Add(Me.BtnDAKOTest)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ute_ftp_Version)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ul_ftp_version)
        Me.upa_ftp.ClientArea.Controls.Add(Me.une_ftp_port)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ute_FTP_Server)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ul_ftp_password)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ute_ftp_user)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ul_ftp_user)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ute_ftp_password)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ul_ftp_port)
        Me.upa_ftp.ClientArea.Controls.Add(Me.ul_ftp_server)
        Me.upa_ftp.ClientArea.Controls.Add(Me.upb_ftp_test)
        Me.upa_ftp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upa_ftp.Location = New System.Drawing.Point(0, 0)
        Me.upa_ftp.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_ftp.Name = "upa_ftp"
        Me.upa_ftp.Size = New System.Drawing.Size(980, 291)
        Me.upa_ftp.TabIndex = 6
        '
        'TxtResultMessage
        '
        Me.TxtResultMessage.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.TxtResultMessage.Location = New System.Drawing.Point(577, 113)
        Me.TxtResultMessage.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtResultMessage.Multiline = True
        Me.TxtResultMessage.Name = "TxtResultMessage"
        Me.TxtResultMessage.ReadOnly = True
        Me.TxtResultMessage.Size = New System.Drawing.Size(254, 45)
        Me.TxtResultMessage.TabIndex = 12
        '
        'BtnDAKOTest
        '
        Me.BtnDAKOTest.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton
        Me.BtnDAKOTest.Location = New System.Drawing.Point(453, 112)
        Me.BtnDAKOTest.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnDAKOTest.Name = "BtnDAKOTest"
        Me.BtnDAKOTest.Size = New System.Drawing.Size(120, 46)
        Me.BtnDAKOTest.TabIndex = 11
        Me.BtnDAKOTest.Text = "Verbindungstest"
        Me.BtnDAKOTest.Visible = False
        '
        'ute_ftp_Version
        '
        Me.ute_ftp_Version.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_ftp_Version.Location = New System.Drawing.Point(118, 137)
        Me.ute_ftp_Version.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_ftp_Version.Name = "ute_ftp_Version"
        Me.ute_ftp_Version.Size = New System.Drawing.Size(227, 21)
        Me.ute_ftp_Version.TabIndex = 9
        '
        'ul_ftp_version
        '
        ul_ftp_version_Appearance.TextHAlignAsString = "Right"
        ul_ftp_version_Appearance.TextVAlignAsString = "Middle"
        Me.ul_ftp_version.Appearance = ul_ftp_version_Appearance
        Me.ul_ftp_version.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_ftp_version.Location = New System.Drawing.Point(38, 137)
        Me.ul_ftp_version.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_ftp_version.Name = "ul_ftp_version"
        Me.ul_ftp_version.Size = New System.Drawing.Size(75, 19)
        Me.ul_ftp_version.TabIndex = 10
        Me.ul_ftp_version.Text = "Version:"
        '
        'une_ftp_port
        '
        Me.une_ftp_port.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.une_ftp_port.Location = New System.Drawing.Point(118, 49)
        Me.une_ftp_port.Margin = New System.Windows.Forms.Padding(2)
        Me.une_ftp_port.Name = "une_ftp_port"
        Me.une_ftp_port.Size = New System.Drawing.Size(100, 21)
        Me.une_ftp_port.TabIndex = 1
        '
        'ute_FTP_Server
        '
        Me.ute_FTP_Server.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_FTP_Server.Location = New System.Drawing.Point(118, 24)
        Me.ute_FTP_Server.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_FTP_Server.Name = "ute_FTP_Server"
        Me.ute_FTP_Server.Size = New System.Drawing.Size(350, 21)
        Me.ute_FTP_Server.TabIndex = 0
        '
        'ul_ftp_password
        '
        ul_ftp_password_Appearance.TextHAlignAsString = "Right"
        ul_ftp_password_Appearance.TextVAlignAsString = "Middle"
        Me.ul_ftp_password.Appearance = ul_ftp_password_Appearance
        Me.ul_ftp_password.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_ftp_password.Location = New System.Drawing.Point(38, 113)
        Me.ul_ftp_password.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_ftp_password.Name = "ul_ftp_password"
        Me.ul_ftp_password.Size = New System.Drawing.Size(75, 19)
        Me.ul_ftp_password.TabIndex = 8
        Me.ul_ftp_password.Text = "Kennwort:"
        '
        'ute_ftp_user
        '
        Me.ute_ftp_user.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_ftp_user.Location = New System.Drawing.Point(118, 88)
        Me.ute_ftp_user.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_ftp_user.Name = "ute_ftp_user"
        Me.ute_ftp_user.Size = New System.Drawing.Size(227, 21)
        Me.ute_ftp_user.TabIndex = 2
        '
        'ul_ftp_user
        '
        ul_ftp_user_Appearance.TextHAlignAsString = "Right"
        ul_ftp_user_Appearance.TextVAlignAsString = "Middle"
        Me.ul_ftp_user.Appearance = ul_ftp_user_Appearance
        Me.ul_ftp_user.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_ftp_user.Location = New System.Drawing.Point(38, 88)
        Me.ul_ftp_user.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_ftp_user.Name = "ul_ftp_user"
        Me.ul_ftp_user.Size = New System.Drawing.Size(75, 19)
        Me.ul_ftp_user.TabIndex = 7
        Me.ul_ftp_user.Text = "Benutzer:"
        '
        'ute_ftp_password
        '
        Me.ute_ftp_password.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_ftp_password.Location = New System.Drawing.Point(118, 112)
        Me.ute_ftp_password.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_ftp_password.Name = "ute_ftp_password"
        Me.ute_ftp_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ute_ftp_password.Size = New System.Drawing.Size(227, 21)
        Me.ute_ftp_password.TabIndex = 3
        '
        'ul_ftp_port
        '
        ul_ftp_port_Appearance.TextHAlignAsString = "Right"
        ul_ftp_port_Appearance.TextVAlignAsString = "Middle"
        Me.ul_ftp_port.Appearance = ul_ftp_port_Appearance
        Me.ul_ftp_port.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_ftp_port.Location = New System.Drawing.Point(38, 48)
        Me.ul_ftp_port.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_ftp_port.Name = "ul_ftp_port"
        Me.ul_ftp_port.Size = New System.Drawing.Size(75, 19)
        Me.ul_ftp_port.TabIndex = 6
        Me.ul_ftp_port.Text = "Port:"
        '
        'ul_ftp_server
        '
        ul_ftp_server_Appearance.TextHAlignAsString = "Right"
        ul_ftp_server_Appearance.TextVAlignAsString = "Middle"
        Me.ul_ftp_server.Appearance = ul_ftp_server_Appearance
        Me.ul_ftp_server.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_ftp_server.Location = New System.Drawing.Point(38, 24)
        Me.ul_ftp_server.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_ftp_server.Name = "ul_ftp_server"
        Me.ul_ftp_server.Size = New System.Drawing.Size(75, 19)
        Me.ul_ftp_server.TabIndex = 5
        Me.ul_ftp_server.Text = "Server:"
        '
        'upb_ftp_test
        '
        Me.upb_ftp_test.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton
        Me.upb_ftp_test.Location = New System.Drawing.Point(498, 24)
        Me.upb_ftp_test.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_ftp_test.Name = "upb_ftp_test"
        Me.upb_ftp_test.Size = New System.Drawing.Size(75, 46)
        Me.upb_ftp_test.TabIndex = 4
        Me.upb_ftp_test.Text = "Test"
        '
        'utp_data_order
        '
        Me.utp_data_order.Controls.Add(Me.udg_Auftraege)
        Me.utp_data_order.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_order.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_order.Name = "utp_data_order"
        Me.utp_data_order.Size = New System.Drawing.Size(980, 291)
        '
        'udg_Auftraege
        '
        udg_Auftraege_DisplayLayout_Appearance.BackColor = System.Drawing.SystemColors.Window
        udg_Auftraege_DisplayLayout_Appearance.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.udg_Auftraege.DisplayLayout.Appearance = udg_Auftraege_DisplayLayout_Appearance
        Me.udg_Auftraege.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.udg_Auftraege.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        udg_Auftraege_DisplayLayout_GroupByBox_Appearance.BackColor = System.Drawing.SystemColors.ActiveBorder
        udg_Auftraege_DisplayLayout_GroupByBox_Appearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_Auftraege_DisplayLayout_GroupByBox_Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        udg_Auftraege_DisplayLayout_GroupByBox_Appearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_Auftraege.DisplayLayout.GroupByBox.Appearance = udg_Auftraege_DisplayLayout_GroupByBox_Appearance
        udg_Auftraege_DisplayLayout_GroupByBox_BandLabelAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_Auftraege.DisplayLayout.GroupByBox.BandLabelAppearance = udg_Auftraege_DisplayLayout_GroupByBox_BandLabelAppearance
        Me.udg_Auftraege.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance.BackColor = System.Drawing.SystemColors.ControlLightLight
        udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance.BackColor2 = System.Drawing.SystemColors.Control
        udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_Auftraege.DisplayLayout.GroupByBox.PromptAppearance = udg_Auftraege_DisplayLayout_GroupByBox_PromptAppearance
        Me.udg_Auftraege.DisplayLayout.MaxColScrollRegions = 1
        Me.udg_Auftraege.DisplayLayout.MaxRowScrollRegions = 1
        udg_Auftraege_DisplayLayout_Override_ActiveCellAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_Auftraege_DisplayLayout_Override_ActiveCellAppearance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.udg_Auftraege.DisplayLayout.Override.ActiveCellAppearance = udg_Auftraege_DisplayLayout_Override_ActiveCellAppearance
        udg_Auftraege_DisplayLayout_Override_ActiveRowAppearance.BackColor = System.Drawing.SystemColors.Highlight
        udg_Auftraege_DisplayLayout_Override_ActiveRowAppearance.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.udg_Auftraege.DisplayLayout.Override.ActiveRowAppearance = udg_Auftraege_DisplayLayout_Override_ActiveRowAppearance
        Me.udg_Auftraege.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.udg_Auftraege.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        udg_Auftraege_DisplayLayout_Override_CardAreaAppearance.BackColor = System.Drawing.SystemColors.Window
        Me.udg_Auftraege.DisplayLayout.Override.CardAreaAppearance = udg_Auftraege_DisplayLayout_Override_CardAreaAppearance
        udg_Auftraege_DisplayLayout_Override_CellAppearance.BorderColor = System.Drawing.Color.Silver
        udg_Auftraege_DisplayLayout_Override_CellAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.udg_Auftraege.DisplayLayout.Override.CellAppearance = udg_Auftraege_DisplayLayout_Override_CellAppearance
        Me.udg_Auftraege.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.udg_Auftraege.DisplayLayout.Override.CellPadding = 0
        udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance.BackColor = System.Drawing.SystemColors.Control
        udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_Auftraege.DisplayLayout.Override.GroupByRowAppearance = udg_Auftraege_DisplayLayout_Override_GroupByRowAppearance
        udg_Auftraege_DisplayLayout_Override_HeaderAppearance.TextHAlignAsString = "Left"
        Me.udg_Auftraege.DisplayLayout.Override.HeaderAppearance = udg_Auftraege_DisplayLayout_Override_HeaderAppearance
        Me.udg_Auftraege.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.udg_Auftraege.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        udg_Auftraege_DisplayLayout_Override_RowAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_Auftraege_DisplayLayout_Override_RowAppearance.BorderColor = System.Drawing.Color.Silver
        Me.udg_Auftraege.DisplayLayout.Override.RowAppearance = udg_Auftraege_DisplayLayout_Override_RowAppearance
        Me.udg_Auftraege.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        udg_Auftraege_DisplayLayout_Override_TemplateAddRowAppearance.BackColor = System.Drawing.SystemColors.ControlLight
        Me.udg_Auftraege.DisplayLayout.Override.TemplateAddRowAppearance = udg_Auftraege_DisplayLayout_Override_TemplateAddRowAppearance
        Me.udg_Auftraege.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.udg_Auftraege.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.udg_Auftraege.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_Auftraege.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.udg_Auftraege.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_Auftraege.Location = New System.Drawing.Point(0, 0)
        Me.udg_Auftraege.Margin = New System.Windows.Forms.Padding(2)
        Me.udg_Auftraege.Name = "udg_Auftraege"
        Me.udg_Auftraege.Size = New System.Drawing.Size(980, 291)
        Me.udg_Auftraege.TabIndex = 0
        Me.udg_Auftraege.Text = "UltraGrid1"
        '
        'utp_data_tour
        '
        Me.utp_data_tour.Controls.Add(Me.udg_Touren)
        Me.utp_data_tour.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_tour.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_tour.Name = "utp_data_tour"
        Me.utp_data_tour.Size = New System.Drawing.Size(980, 291)
        '
        'udg_Touren
        '
        udg_Touren_DisplayLayout_Appearance.BackColor = System.Drawing.SystemColors.Window
        udg_Touren_DisplayLayout_Appearance.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.udg_Touren.DisplayLayout.Appearance = udg_Touren_DisplayLayout_Appearance
        Me.udg_Touren.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.udg_Touren.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        udg_Touren_DisplayLayout_GroupByBox_Appearance.BackColor = System.Drawing.SystemColors.ActiveBorder
        udg_Touren_DisplayLayout_GroupByBox_Appearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_Touren_DisplayLayout_GroupByBox_Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        udg_Touren_DisplayLayout_GroupByBox_Appearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_Touren.DisplayLayout.GroupByBox.Appearance = udg_Touren_DisplayLayout_GroupByBox_Appearance
        udg_Touren_DisplayLayout_GroupByBox_BandLabelAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_Touren.DisplayLayout.GroupByBox.BandLabelAppearance = udg_Touren_DisplayLayout_GroupByBox_BandLabelAppearance
        Me.udg_Touren.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        udg_Touren_DisplayLayout_GroupByBox_PromptAppearance.BackColor = System.Drawing.SystemColors.ControlLightLight
        udg_Touren_DisplayLayout_GroupByBox_PromptAppearance.BackColor2 = System.Drawing.SystemColors.Control
        udg_Touren_DisplayLayout_GroupByBox_PromptAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_Touren_DisplayLayout_GroupByBox_PromptAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_Touren.DisplayLayout.GroupByBox.PromptAppearance = udg_Touren_DisplayLayout_GroupByBox_PromptAppearance
        Me.udg_Touren.DisplayLayout.MaxColScrollRegions = 1
        Me.udg_Touren.DisplayLayout.MaxRowScrollRegions = 1
        udg_Touren_DisplayLayout_Override_ActiveCellAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_Touren_DisplayLayout_Override_ActiveCellAppearance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.udg_Touren.DisplayLayout.Override.ActiveCellAppearance = udg_Touren_DisplayLayout_Override_ActiveCellAppearance
        udg_Touren_DisplayLayout_Override_ActiveRowAppearance.BackColor = System.Drawing.SystemColors.Highlight
        udg_Touren_DisplayLayout_Override_ActiveRowAppearance.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.udg_Touren.DisplayLayout.Override.ActiveRowAppearance = udg_Touren_DisplayLayout_Override_ActiveRowAppearance
        Me.udg_Touren.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.udg_Touren.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        udg_Touren_DisplayLayout_Override_CardAreaAppearance.BackColor = System.Drawing.SystemColors.Window
        Me.udg_Touren.DisplayLayout.Override.CardAreaAppearance = udg_Touren_DisplayLayout_Override_CardAreaAppearance
        udg_Touren_DisplayLayout_Override_CellAppearance.BorderColor = System.Drawing.Color.Silver
        udg_Touren_DisplayLayout_Override_CellAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.udg_Touren.DisplayLayout.Override.CellAppearance = udg_Touren_DisplayLayout_Override_CellAppearance
        Me.udg_Touren.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.udg_Touren.DisplayLayout.Override.CellPadding = 0
        udg_Touren_DisplayLayout_Override_GroupByRowAppearance.BackColor = System.Drawing.SystemColors.Control
        udg_Touren_DisplayLayout_Override_GroupByRowAppearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_Touren_DisplayLayout_Override_GroupByRowAppearance.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        udg_Touren_DisplayLayout_Override_GroupByRowAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_Touren_DisplayLayout_Override_GroupByRowAppearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_Touren.DisplayLayout.Override.GroupByRowAppearance = udg_Touren_DisplayLayout_Override_GroupByRowAppearance
        udg_Touren_DisplayLayout_Override_HeaderAppearance.TextHAlignAsString = "Left"
        Me.udg_Touren.DisplayLayout.Override.HeaderAppearance = udg_Touren_DisplayLayout_Override_HeaderAppearance
        Me.udg_Touren.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.udg_Touren.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        udg_Touren_DisplayLayout_Override_RowAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_Touren_DisplayLayout_Override_RowAppearance.BorderColor = System.Drawing.Color.Silver
        Me.udg_Touren.DisplayLayout.Override.RowAppearance = udg_Touren_DisplayLayout_Override_RowAppearance
        Me.udg_Touren.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        udg_Touren_DisplayLayout_Override_TemplateAddRowAppearance.BackColor = System.Drawing.SystemColors.ControlLight
        Me.udg_Touren.DisplayLayout.Override.TemplateAddRowAppearance = udg_Touren_DisplayLayout_Override_TemplateAddRowAppearance
        Me.udg_Touren.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.udg_Touren.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.udg_Touren.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_Touren.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.udg_Touren.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_Touren.Location = New System.Drawing.Point(0, 0)
        Me.udg_Touren.Margin = New System.Windows.Forms.Padding(2)
        Me.udg_Touren.Name = "udg_Touren"
        Me.udg_Touren.Size = New System.Drawing.Size(980, 291)
        Me.udg_Touren.TabIndex = 2
        Me.udg_Touren.Text = "UltraGrid1"
        '
        'utp_data_datafields
        '
        Me.utp_data_datafields.Controls.Add(Me.udg_translation)
        Me.utp_data_datafields.Controls.Add(Me.upa_te_right)
        Me.utp_data_datafields.Controls.Add(Me.upa_te_left)
        Me.utp_data_datafields.Controls.Add(Me.upa_Datenfelder_oben)
        Me.utp_data_datafields.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_datafields.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_datafields.Name = "utp_data_datafields"
        Me.utp_data_datafields.Size = New System.Drawing.Size(980, 291)
        '
        'udg_translation
        '
        udg_translation_DisplayLayout_Appearance.BackColor = System.Drawing.SystemColors.Window
        udg_translation_DisplayLayout_Appearance.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.udg_translation.DisplayLayout.Appearance = udg_translation_DisplayLayout_Appearance
        Me.udg_translation.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.udg_translation.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        udg_translation_DisplayLayout_GroupByBox_Appearance.BackColor = System.Drawing.SystemColors.ActiveBorder
        udg_translation_DisplayLayout_GroupByBox_Appearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_translation_DisplayLayout_GroupByBox_Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        udg_translation_DisplayLayout_GroupByBox_Appearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_translation.DisplayLayout.GroupByBox.Appearance = udg_translation_DisplayLayout_GroupByBox_Appearance
        udg_translation_DisplayLayout_GroupByBox_BandLabelAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_translation.DisplayLayout.GroupByBox.BandLabelAppearance = udg_translation_DisplayLayout_GroupByBox_BandLabelAppearance
        Me.udg_translation.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        udg_translation_DisplayLayout_GroupByBox_PromptAppearance.BackColor = System.Drawing.SystemColors.ControlLightLight
        udg_translation_DisplayLayout_GroupByBox_PromptAppearance.BackColor2 = System.Drawing.SystemColors.Control
        udg_translation_DisplayLayout_GroupByBox_PromptAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_translation_DisplayLayout_GroupByBox_PromptAppearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.udg_translation.DisplayLayout.GroupByBox.PromptAppearance = udg_translation_DisplayLayout_GroupByBox_PromptAppearance
        Me.udg_translation.DisplayLayout.MaxColScrollRegions = 1
        Me.udg_translation.DisplayLayout.MaxRowScrollRegions = 1
        udg_translation_DisplayLayout_Override_ActiveCellAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_translation_DisplayLayout_Override_ActiveCellAppearance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.udg_translation.DisplayLayout.Override.ActiveCellAppearance = udg_translation_DisplayLayout_Override_ActiveCellAppearance
        udg_translation_DisplayLayout_Override_ActiveRowAppearance.BackColor = System.Drawing.SystemColors.Highlight
        udg_translation_DisplayLayout_Override_ActiveRowAppearance.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.udg_translation.DisplayLayout.Override.ActiveRowAppearance = udg_translation_DisplayLayout_Override_ActiveRowAppearance
        Me.udg_translation.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.udg_translation.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        udg_translation_DisplayLayout_Override_CardAreaAppearance.BackColor = System.Drawing.SystemColors.Window
        Me.udg_translation.DisplayLayout.Override.CardAreaAppearance = udg_translation_DisplayLayout_Override_CardAreaAppearance
        udg_translation_DisplayLayout_Override_CellAppearance.BorderColor = System.Drawing.Color.Silver
        udg_translation_DisplayLayout_Override_CellAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.udg_translation.DisplayLayout.Override.CellAppearance = udg_translation_DisplayLayout_Override_CellAppearance
        Me.udg_translation.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.udg_translation.DisplayLayout.Override.CellPadding = 0
        udg_translation_DisplayLayout_Override_GroupByRowAppearance.BackColor = System.Drawing.SystemColors.Control
        udg_translation_DisplayLayout_Override_GroupByRowAppearance.BackColor2 = System.Drawing.SystemColors.ControlDark
        udg_translation_DisplayLayout_Override_GroupByRowAppearance.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        udg_translation_DisplayLayout_Override_GroupByRowAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        udg_translation_DisplayLayout_Override_GroupByRowAppearance.BorderColor = System.Drawing.SystemColors.Window
        Me.udg_translation.DisplayLayout.Override.GroupByRowAppearance = udg_translation_DisplayLayout_Override_GroupByRowAppearance
        udg_translation_DisplayLayout_Override_HeaderAppearance.TextHAlignAsString = "Left"
        Me.udg_translation.DisplayLayout.Override.HeaderAppearance = udg_translation_DisplayLayout_Override_HeaderAppearance
        Me.udg_translation.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.udg_translation.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        udg_translation_DisplayLayout_Override_RowAppearance.BackColor = System.Drawing.SystemColors.Window
        udg_translation_DisplayLayout_Override_RowAppearance.BorderColor = System.Drawing.Color.Silver
        Me.udg_translation.DisplayLayout.Override.RowAppearance = udg_translation_DisplayLayout_Override_RowAppearance
        Me.udg_translation.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        udg_translation_DisplayLayout_Override_TemplateAddRowAppearance.BackColor = System.Drawing.SystemColors.ControlLight
        Me.udg_translation.DisplayLayout.Override.TemplateAddRowAppearance = udg_translation_DisplayLayout_Override_TemplateAddRowAppearance
        Me.udg_translation.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.udg_translation.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.udg_translation.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_translation.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.udg_translation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_translation.Location = New System.Drawing.Point(150, 26)
        Me.udg_translation.Margin = New System.Windows.Forms.Padding(2)
        Me.udg_translation.Name = "udg_translation"
        Me.udg_translation.Size = New System.Drawing.Size(680, 265)
        Me.udg_translation.TabIndex = 4
        '
        'upa_te_right.ClientArea
        '
        Me.upa_te_right.ClientArea.Controls.Add(Me.ueb_emulation)
        Me.upa_te_right.ClientArea.Controls.Add(Me.upb_emu)
        Me.upa_te_right.Dock = System.Windows.Forms.DockStyle.Right
        Me.upa_te_right.Location = New System.Drawing.Point(830, 26)
        Me.upa_te_right.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_te_right.Name = "upa_te_right"
        Me.upa_te_right.Size = New System.Drawing.Size(150, 265)
        Me.upa_te_right.TabIndex = 6
        Me.upa_te_right.Visible = False
        '
        'ueb_emulation
        '
        Me.ueb_emulation.Dock = System.Windows.Forms.DockStyle.Fill
        UltraExplorerBarItem1.Text = "senden"
        UltraExplorerBarItem2.Text = "empfangen"
        UltraExplorerBarGroup1.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {UltraExplorerBarItem1, UltraExplorerBarItem2})
        UltraExplorerBarGroup1.Text = "Freitext"
        UltraExplorerBarItem3.Text = "abfragen"
        UltraExplorerBarGroup2.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {UltraExplorerBarItem3})
        UltraExplorerBarGroup2.Text = "Position"
        UltraExplorerBarItem4.Text = "senden"
        UltraExplorerBarItem5.Text = "abfragen"
        UltraExplorerBarGroup3.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {UltraExplorerBarItem4, UltraExplorerBarItem5})
        UltraExplorerBarGroup3.Text = "Touren"
        Me.ueb_emulation.Groups.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup() {UltraExplorerBarGroup1, UltraExplorerBarGroup2, UltraExplorerBarGroup3})
        Me.ueb_emulation.Location = New System.Drawing.Point(0, 24)
        Me.ueb_emulation.Margin = New System.Windows.Forms.Padding(2)
        Me.ueb_emulation.Name = "ueb_emulation"
        Me.ueb_emulation.Size = New System.Drawing.Size(150, 241)
        Me.ueb_emulation.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.Listbar
        Me.ueb_emulation.TabIndex = 3
        Me.ueb_emulation.ViewStyle = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle.Office2003
        '
        'upb_emu
        '
        Me.upb_emu.Dock = System.Windows.Forms.DockStyle.Top
        Me.upb_emu.Enabled = False
        Me.upb_emu.Location = New System.Drawing.Point(0, 0)
        Me.upb_emu.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_emu.Name = "upb_emu"
        Me.upb_emu.Size = New System.Drawing.Size(150, 24)
        Me.upb_emu.TabIndex = 2
        Me.upb_emu.Text = "API Emulation"
        '
        'upa_te_left.ClientArea
        '
        Me.upa_te_left.ClientArea.Controls.Add(Me.ueb_te_gps)
        Me.upa_te_left.ClientArea.Controls.Add(Me.upb_TaltaBex)
        Me.upa_te_left.Dock = System.Windows.Forms.DockStyle.Left
        Me.upa_te_left.Location = New System.Drawing.Point(0, 26)
        Me.upa_te_left.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_te_left.Name = "upa_te_left"
        Me.upa_te_left.Size = New System.Drawing.Size(150, 265)
        Me.upa_te_left.TabIndex = 5
        Me.upa_te_left.Visible = False
        '
        'ueb_te_gps
        '
        Me.ueb_te_gps.Dock = System.Windows.Forms.DockStyle.Fill
    End Sub

End Class
