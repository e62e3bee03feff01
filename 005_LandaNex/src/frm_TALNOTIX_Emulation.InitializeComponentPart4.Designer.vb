Partial Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Emulation))
        Dim UltraTab36 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab37 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab38 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab39 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab40 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab41 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab42 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab43 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab50 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab51 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab52 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.[Default], "Individuell", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance_upa_Form_Bottom As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance_upa_Form_Top As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        UltraTab36.TabPage = Me.utp_data_directory
        UltraTab36.Text = "Verzeichnisse"
        UltraTab37.TabPage = Me.utp_data_ftp
        UltraTab37.Text = "FTP"
        UltraTab38.TabPage = Me.utp_data_order
        UltraTab38.Text = "Aufträge"
        UltraTab38.Visible = False
        UltraTab39.TabPage = Me.utp_data_tour
        UltraTab39.Text = "Touren"
        UltraTab39.Visible = False
        UltraTab40.TabPage = Me.utp_data_datafields
        UltraTab40.Text = "Translator-Editor"
        UltraTab41.TabPage = Me.utp_data_protocol
        UltraTab41.Text = "Protokoll"
        UltraTab42.TabPage = Me.utp_other_configuration
        UltraTab42.Text = "Erweitert"
        UltraTab43.TabPage = Me.utp_data_filelist
        UltraTab43.Text = "Filelist"
        UltraTab50.TabPage = Me.utp_individual
        UltraTab50.Text = "Individuell"
        UltraTab51.TabPage = Me.UltraTabPageControl1
        UltraTab51.Text = "Hidden"
        UltraTab51.Visible = False
        UltraTab52.TabPage = Me.TpcTexte
        UltraTab52.Text = "Text Endgerät"
        Me.utc_Daten.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab36, UltraTab37, UltraTab38, UltraTab39, UltraTab40, UltraTab41, UltraTab42, UltraTab43, UltraTab50, UltraTab51, UltraTab52})
        UltraToolTipInfo2.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolTipInfo2.ToolTipImage = Infragistics.Win.ToolTipImage.[Default]
        UltraToolTipInfo2.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo1.ToolTipTextFormatted")
        UltraToolTipInfo2.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        UltraToolTipInfo2.ToolTipTitle = "Individuell"
        Me.uttm_form.SetUltraToolTip(Me.utc_Daten, UltraToolTipInfo2)
        Me.utc_Daten.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio
        '
        'utp_data_shared
        '
        Me.utp_data_shared.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_shared.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_shared.Name = "utp_data_shared"
        Me.utp_data_shared.Size = New System.Drawing.Size(980, 291)
        '
        'upa_Form_Bottom
        '
        Appearance_upa_Form_Bottom.BackColor = System.Drawing.Color.White
        Me.upa_Form_Bottom.Appearance = Appearance_upa_Form_Bottom
        '
        'upa_Form_Bottom.ClientArea
        '
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.ul_state)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_save)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_cancel)
        Me.upa_Form_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_Form_Bottom.Location = New System.Drawing.Point(0, 490)
        Me.upa_Form_Bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Bottom.Name = "upa_Form_Bottom"
        Me.upa_Form_Bottom.Size = New System.Drawing.Size(984, 32)
        Me.upa_Form_Bottom.TabIndex = 4
        '
        'ul_state
        '
        Appearance1.TextHAlignAsString = "Left"
        Appearance1.TextVAlignAsString = "Middle"
        Me.ul_state.Appearance = Appearance1
        Me.ul_state.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ul_state.Location = New System.Drawing.Point(12, 5)
        Me.ul_state.Name = "ul_state"
        Me.ul_state.Size = New System.Drawing.Size(615, 23)
        Me.ul_state.TabIndex = 2
        '
        'upb_save
        '
        Appearance7.Image = "OK16.png"
        Me.upb_save.Appearance = Appearance7
        Me.upb_save.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.upb_save.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_save.ImageList = Me.iml_Form_Small
        Me.upb_save.Location = New System.Drawing.Point(748, 0)
        Me.upb_save.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_save.Name = "upb_save"
        Me.upb_save.Size = New System.Drawing.Size(118, 32)
        Me.upb_save.TabIndex = 0
        Me.upb_save.Text = "&Speichern"
        '
        'upb_cancel
        '
        Appearance9.Image = "Cancel16.png"
        Me.upb_cancel.Appearance = Appearance9
        Me.upb_cancel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.upb_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.upb_cancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.upb_cancel.ImageList = Me.iml_Form_Small
        Me.upb_cancel.Location = New System.Drawing.Point(866, 0)
        Me.upb_cancel.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_cancel.Name = "upb_cancel"
        Me.upb_cancel.Size = New System.Drawing.Size(118, 32)
        Me.upb_cancel.TabIndex = 1
        Me.upb_cancel.Text = "&Schließen"
        '
        'upa_Form_Top
        '
        Appearance_upa_Form_Top.BackColor = System.Drawing.Color.White
        Me.upa_Form_Top.Appearance = Appearance_upa_Form_Top
        '
        'upa_Form_Top.ClientArea
        '
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.ufll_emu)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.uce_emulationsprofil)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.ul_emulationsprofil)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.uce_version)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.ul_version)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.upb_Logo)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.ul_Emulator)
        Me.upa_Form_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Form_Top.Location = New System.Drawing.Point(0, 0)
        Me.upa_Form_Top.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Top.Name = "upa_Form_Top"
        Me.upa_Form_Top.Size = New System.Drawing.Size(984, 176)
        Me.upa_Form_Top.TabIndex = 3
        '
        'ufll_emu
        '
        Me.ufll_emu.Location = New System.Drawing.Point(9, 76)
        Me.ufll_emu.Name = "ufll_emu"
        Me.ufll_emu.Size = New System.Drawing.Size(963, 95)
        Me.ufll_emu.TabIndex = 6
        Me.ufll_emu.TabStop = True
        Me.ufll_emu.Value = resources.GetString("ufll_emu.Value")
        '
        'uce_emulationsprofil
        '
        Me.uce_emulationsprofil.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_emulationsprofil.Enabled = False
        ValueListItem4.DataValue = "Standard"
        Me.uce_emulationsprofil.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem4})
        Me.uce_emulationsprofil.Location = New System.Drawing.Point(284, 31)
        Me.uce_emulationsprofil.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_emulationsprofil.Name = "uce_emulationsprofil"
        Me.uce_emulationsprofil.Size = New System.Drawing.Size(188, 21)
        Me.uce_emulationsprofil.TabIndex = 5
        Me.uce_emulationsprofil.Visible = False
        '
        'ul_emulationsprofil
        '
        Appearance4.TextHAlignAsString = "Right"
        Appearance4.TextVAlignAsString = "Middle"
        Me.ul_emulationsprofil.Appearance = Appearance4
        Me.ul_emulationsprofil.Enabled = False
        Me.ul_emulationsprofil.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_emulationsprofil.Location = New System.Drawing.Point(164, 32)
        Me.ul_emulationsprofil.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_emulationsprofil.Name = "ul_emulationsprofil"
        Me.ul_emulationsprofil.Size = New System.Drawing.Size(118, 19)
        Me.ul_emulationsprofil.TabIndex = 4
        Me.ul_emulationsprofil.Text = "Emulationsprofil:"
        Me.ul_emulationsprofil.Visible = False
        '
        'uce_version
        '
        Me.uce_version.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_version.Enabled = False
        ValueListItem5.DataValue = "1.14"
        Me.uce_version.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem5})
        Me.uce_version.Location = New System.Drawing.Point(284, 10)
        Me.uce_version.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_version.Name = "uce_version"
        Me.uce_version.Size = New System.Drawing.Size(94, 21)
        Me.uce_version.TabIndex = 3
        Me.uce_version.Visible = False
        '
        'ul_version
        '
        Appearance5.TextHAlignAsString = "Right"
        Appearance5.TextVAlignAsString = "Middle"
        Me.ul_version.Appearance = Appearance5
        Me.ul_version.Enabled = False
        Me.ul_version.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_version.Location = New System.Drawing.Point(164, 8)
        Me.ul_version.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_version.Name = "ul_version"
        Me.ul_version.Size = New System.Drawing.Size(118, 19)
        Me.ul_version.TabIndex = 2
        Me.ul_version.Text = "Version:"
        Me.ul_version.Visible = False
        '
        'upb_Logo
        '
        Me.upb_Logo.BorderShadowColor = System.Drawing.Color.Empty
        Me.upb_Logo.ImageTransparentColor = System.Drawing.Color.White
        Me.upb_Logo.Location = New System.Drawing.Point(9, 10)
        Me.upb_Logo.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_Logo.Name = "upb_Logo"
        Me.upb_Logo.Size = New System.Drawing.Size(150, 61)
        Me.upb_Logo.TabIndex = 1
        '
        'ul_Emulator
        '
        Me.ul_Emulator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.TextHAlignAsString = "Right"
        Appearance2.TextVAlignAsString = "Middle"
        Me.ul_Emulator.Appearance = Appearance2
        Me.ul_Emulator.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!)
        Me.ul_Emulator.Location = New System.Drawing.Point(475, 10)
        Me.ul_Emulator.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_Emulator.Name = "ul_Emulator"
        Me.ul_Emulator.Size = New System.Drawing.Size(501, 67)
        Me.ul_Emulator.TabIndex = 0
        Me.ul_Emulator.Text = "Konfiguration"
        '
        'utp_Form_Versteckt
        '
        Me.utp_Form_Versteckt.Controls.Add(Me.ugret_Device)
        Me.utp_Form_Versteckt.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_Form_Versteckt.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_Form_Versteckt.Name = "utp_Form_Versteckt"
        Me.utp_Form_Versteckt.Size = New System.Drawing.Size(984, 522)
        '
        'ugret_Device
        '
        Me.ugret_Device.AutoScroll = True
        Me.ugret_Device.ColumnData.Add(New Infragistics.Win.UltraWinGrid.UltraGridRowEditTemplate.ColumnDescriptorData("TaltaBex", GetType(String), "tbl_Device_Mapping", 0))
        Me.ugret_Device.ColumnData.Add(New Infragistics.Win.UltraWinGrid.UltraGridRowEditTemplate.ColumnDescriptorData("SAP", GetType(String), "tbl_Device_Mapping", 0))
        Me.ugret_Device.Controls.Add(Me.uce_Devices)
        Me.ugret_Device.Controls.Add(Me.ul_typ3)
        Me.ugret_Device.Controls.Add(Me.ute_typ3)
        Me.ugret_Device.Controls.Add(Me.ute_typ2)
        Me.ugret_Device.Controls.Add(Me.ul_typ2)
        Me.ugret_Device.Controls.Add(Me.uce_emulation)
        Me.ugret_Device.Controls.Add(Me.uce_gps_unit)
        Me.ugret_Device.Controls.Add(Me.uce_gps_fms)
        Me.ugret_Device.Controls.Add(Me.ute_typ)
        Me.ugret_Device.Controls.Add(Me.ul_typ)
        Me.ugret_Device.Controls.Add(Me.uce_gps)
        Me.ugret_Device.Controls.Add(Me.ute_emu)
        Me.ugret_Device.Controls.Add(Me.ute_gps)
        Me.ugret_Device.Controls.Add(Me.lblSAP)
        Me.ugret_Device.Controls.Add(Me.lblTaltaBex)
        Me.ugret_Device.Controls.Add(Me.upb_translation_save)
        Me.ugret_Device.Controls.Add(Me.upb_translation_abort)
        Me.ugret_Device.DialogSettings.AcceptButton = Me.upb_translation_save
        Me.ugret_Device.DialogSettings.CancelButton = Me.upb_translation_abort
        Me.ugret_Device.Location = New System.Drawing.Point(51, 70)
        Me.ugret_Device.Margin = New System.Windows.Forms.Padding(2)
        Me.ugret_Device.Name = "ugret_Device"
        Me.ugret_Device.Size = New System.Drawing.Size(426, 128)
        Me.ugret_Device.TabIndex = 0
        Me.ugret_Device.Visible = False
        '
        'uce_Devices
        '
        Me.uce_Devices.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.uce_Devices.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_Devices.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.VerticalResize
        Me.uce_Devices.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.uce_Devices.Location = New System.Drawing.Point(82, 4)
        Me.uce_Devices.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Devices.Name = "uce_Devices"
        Me.uce_Devices.Size = New System.Drawing.Size(202, 21)
        Me.uce_Devices.TabIndex = 18
        Me.uce_Devices.Visible = False
        '
        'ul_typ3
        '
        Appearance3.TextHAlignAsString = "Right"
        Appearance3.TextVAlignAsString = "Middle"
        Me.ul_typ3.Appearance = Appearance3
        Me.ul_typ3.Location = New System.Drawing.Point(5, 96)
        Me.ul_typ3.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_typ3.Name = "ul_typ3"
        Me.ul_typ3.Size = New System.Drawing.Size(75, 21)
        Me.ul_typ3.TabIndex = 17
        Me.ul_typ3.Tag = ""
        Me.ul_typ3.Text = "Art:"
        Me.ul_typ3.Visible = False
        '
        'ute_typ3
        '
        Me.ute_typ3.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_typ3.Location = New System.Drawing.Point(82, 96)
        Me.ute_typ3.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_typ3.Name = "ute_typ3"
        Me.ute_typ3.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.ute_typ3.Size = New System.Drawing.Size(202, 21)
        Me.ute_typ3.TabIndex = 16
        Me.ute_typ3.Visible = False
        '
        'ute_typ2
        '
        Me.ute_typ2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_typ2.Location = New System.Drawing.Point(82, 73)
        Me.ute_typ2.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_typ2.Name = "ute_typ2"
        Me.ute_typ2.Size = New System.Drawing.Size(202, 21)
        Me.ute_typ2.TabIndex = 15
        Me.ute_typ2.Visible = False
        '
        'ul_typ2
        '
        Appearance6.TextHAlignAsString = "Right"
        Appearance6.TextVAlignAsString = "Middle"
        Me.ul_typ2.Appearance = Appearance6
        Me.ul_typ2.Location = New System.Drawing.Point(5, 73)
        Me.ul_typ2.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_typ2.Name = "ul_typ2"
        Me.ul_typ2.Size = New System.Drawing.Size(75, 21)
        Me.ul_typ2.TabIndex = 14
        Me.ul_typ2.Tag = ""
        Me.ul_typ2.Text = "Art:"
        Me.ul_typ2.Visible = False
        '
        'uce_emulation
        '
        Me.uce_emulation.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_emulation.Location = New System.Drawing.Point(82, 27)
        Me.uce_emulation.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_emulation.Name = "uce_emulation"
        Me.uce_emulation.Size = New System.Drawing.Size(202, 21)
        Me.uce_emulation.TabIndex = 13
        Me.uce_emulation.Visible = False
        '
        'uce_gps_unit
        '
        Me.uce_gps_unit.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_gps_unit.Location = New System.Drawing.Point(82, 4)
        Me.uce_gps_unit.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_gps_unit.Name = "uce_gps_unit"
        Me.uce_gps_unit.Size = New System.Drawing.Size(202, 21)
        Me.uce_gps_unit.TabIndex = 11
        Me.uce_gps_unit.Visible = False
        '
        'uce_gps_fms
        '
        Me.uce_gps_fms.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_gps_fms.Location = New System.Drawing.Point(82, 4)
        Me.uce_gps_fms.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_gps_fms.Name = "uce_gps_fms"
        Me.uce_gps_fms.Size = New System.Drawing.Size(202, 21)
        Me.uce_gps_fms.TabIndex = 12
        Me.uce_gps_fms.Visible = False
        '
        'ute_typ
        '
        Me.ute_typ.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_typ.Location = New System.Drawing.Point(82, 50)
        Me.ute_typ.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_typ.Name = "ute_typ"
        Me.ute_typ.Size = New System.Drawing.Size(202, 21)
        Me.ute_typ.TabIndex = 10
        '
        'ul_typ
        '
        Appearance12.TextHAlignAsString = "Right"
        Appearance12.TextVAlignAsString = "Middle"
        Me.ul_typ.Appearance = Appearance12
        Me.ul_typ.Location = New System.Drawing.Point(4, 50)
        Me.ul_typ.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_typ.Name = "ul_typ"
        Me.ul_typ.Size = New System.Drawing.Size(75, 21)
        Me.ul_typ.TabIndex = 9
        Me.ul_typ.Tag = ""
        Me.ul_typ.Text = "Art:"
        '
        'uce_gps
        '
        Me.uce_gps.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.uce_gps.Location = New System.Drawing.Point(82, 4)
        Me.uce_gps.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_gps.Name = "uce_gps"
        Me.uce_gps.Size = New System.Drawing.Size(202, 21)
        Me.uce_gps.TabIndex = 8
        Me.uce_gps.Visible = False
        '
        'ute_emu
        '
        Me.ute_emu.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_emu.Location = New System.Drawing.Point(82, 27)
        Me.ute_emu.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_emu.Name = "ute_emu"
        Me.ute_emu.Size = New System.Drawing.Size(202, 21)
        Me.ute_emu.TabIndex = 7
        '
        'ute_gps
        '
        Me.ute_gps.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.ute_gps.Location = New System.Drawing.Point(82, 4)
        Me.ute_gps.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_gps.Name = "ute_gps"
        Me.ute_gps.Size = New System.Drawing.Size(202, 21)
        Me.ute_gps.TabIndex = 6
        '
        'lblSAP
        '
        Appearance13.TextHAlignAsString = "Right"
        Appearance13.TextVAlignAsString = "Middle"
        Me.lblSAP.Appearance = Appearance13
        Me.lblSAP.Location = New System.Drawing.Point(4, 27)
        Me.lblSAP.Margin = New System.Windows.Forms.Padding(1)
        Me.lblSAP.Name = "lblSAP"
        Me.lblSAP.Size = New System.Drawing.Size(75, 21)
        Me.lblSAP.TabIndex = 2
        Me.lblSAP.Tag = "SAP"
        Me.lblSAP.Text = "Emulation:"
        '
        'lblTaltaBex
        '
        Appearance8.TextHAlignAsString = "Right"
        Appearance8.TextVAlignAsString = "Middle"
        Me.lblTaltaBex.Appearance = Appearance8
        Me.lblTaltaBex.Location = New System.Drawing.Point(4, 4)
        Me.lblTaltaBex.Margin = New System.Windows.Forms.Padding(1)
        Me.lblTaltaBex.Name = "lblTaltaBex"
        Me.lblTaltaBex.Size = New System.Drawing.Size(75, 21)
        Me.lblTaltaBex.TabIndex = 0
        Me.lblTaltaBex.Tag = "TaltaBex"
        Me.lblTaltaBex.Text = "TaltaBex:"
        '
        'upb_translation_save
        '
        Appearance10.Image = "OK16.png"
        Me.upb_translation_save.Appearance = Appearance10
        Me.upb_translation_save.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        Me.upb_translation_save.ImageList = Me.iml_Form_Small
        Me.upb_translation_save.Location = New System.Drawing.Point(314, 4)
        Me.upb_translation_save.Margin = New System.Windows.Forms.Padding(1)
        Me.upb_translation_save.Name = "upb_translation_save"
        Me.upb_translation_save.Size = New System.Drawing.Size(100, 26)
        Me.upb_translation_save.TabIndex = 4
        Me.upb_translation_save.Text = "Speichern"
        '
        'upb_translation_abort
        '
        Appearance11.Image = "Cancel16.png"
        Me.upb_translation_abort.Appearance = Appearance11
        Me.upb_translation_abort.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        Me.upb_translation_abort.ImageList = Me.iml_Form_Small
        Me.upb_translation_abort.Location = New System.Drawing.Point(314, 32)
        Me.upb_translation_abort.Margin = New System.Windows.Forms.Padding(1)
        Me.upb_translation_abort.Name = "upb_translation_abort"
        Me.upb_translation_abort.Size = New System.Drawing.Size(100, 26)
        Me.upb_translation_abort.TabIndex = 5
        Me.upb_translation_abort.Text = "Abbrechen"
        '
        'utc_Form
        '
        Me.utc_Form.Controls.Add(Me.utp_Form_Versteckt)
        Me.utc_Form.Controls.Add(Me.utp_Form_Shared)
        Me.utc_Form.Controls.Add(Me.utp_Form_Daten)
        Me.utc_Form.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_Form.Location = New System.Drawing.Point(0, 0)
        Me.utc_Form.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Form.Name = "utc_Form"
        Me.utc_Form.SharedControlsPage = Me.utp_Form_Shared
        Me.utc_Form.Size = New System.Drawing.Size(984, 522)
        Me.utc_Form.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.StateButtons
        Me.utc_Form.TabIndex = 0
        UltraTab9.TabPage = Me.utp_Form_Daten
        UltraTab9.Text = "Daten"
        UltraTab10.TabPage = Me.utp_Form_Versteckt
        UltraTab10.Text = "Versteckt"
        UltraTab10.Visible = False
        Me.utc_Form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab9, UltraTab10})
        Me.utc_Form.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio
        '
        'utp_Form_Shared
        '
        Me.utp_Form_Shared.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_Form_Shared.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_Form_Shared.Name = "utp_Form_Shared"
        Me.utp_Form_Shared.Size = New System.Drawing.Size(984, 522)
        '
        'uttm_form
        '
        Me.uttm_form.AutoPopDelay = 10000
        Me.uttm_form.ContainingControl = Me
        Me.uttm_form.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007
        '
        'frm_TALNOTIX_Emulation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 522)
        Me.Controls.Add(Me.utc_Form)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimumSize = New System.Drawing.Size(453, 493)
        Me.Name = "frm_TALNOTIX_Emulation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TALNOTIX.Service.NET: Konfiguration"
        Me.utp_individual_config.ResumeLayout(False)
        Me.utp_individual_config.PerformLayout()
        CType(Me.AutomaticJobDeleteTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_delete_jobs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Coordinate_Delimiter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Koordinatenformat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udg_individual_type, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_type, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_csv_import, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_individual_emulationpicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_individual_emulationname, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_individual_assign.ResumeLayout(False)
        Me.upa_texteditor.ClientArea.ResumeLayout(False)
        Me.upa_texteditor.ResumeLayout(False)
        Me.upa_texteditor_button.ClientArea.ResumeLayout(False)
        Me.upa_texteditor_button.ResumeLayout(False)
        Me.upa_individual_texteditor.ClientArea.ResumeLayout(False)
        Me.upa_individual_texteditor.ResumeLayout(False)
        CType(Me.udg_individual_texteditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udg_individual_assign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_individual_hidden.ResumeLayout(False)
        Me.utp_individual_hidden.PerformLayout()
        CType(Me.uce_individual_taltabex, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_individual_emulation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.PanTour.ClientArea.ResumeLayout(False)
        Me.PanTour.ClientArea.PerformLayout()
        Me.PanTour.ResumeLayout(False)
        CType(Me.TxeTour, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanTourTop.ClientArea.ResumeLayout(False)
        Me.PanTourTop.ResumeLayout(False)
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ClientArea.PerformLayout()
        Me.UltraPanel1.ResumeLayout(False)
        CType(Me.TxeTourPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel2.ClientArea.ResumeLayout(False)
        Me.UltraPanel2.ResumeLayout(False)
        Me.UltraTabPageControl4.ResumeLayout(False)
        Me.UltraPanel3.ClientArea.ResumeLayout(False)
        Me.UltraPanel3.ClientArea.PerformLayout()
        Me.UltraPanel3.ResumeLayout(False)
        CType(Me.TxePositionen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel4.ClientArea.ResumeLayout(False)
        Me.UltraPanel4.ResumeLayout(False)
        Me.utp_data_directory.ResumeLayout(False)
        CType(Me.ugb_db, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugb_db.ResumeLayout(False)
        Me.ugb_db.PerformLayout()
        CType(Me.ute_db, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ugb_out, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugb_out.ResumeLayout(False)
        Me.ugb_out.PerformLayout()
        CType(Me.ute_out, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ugb_in, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugb_in.ResumeLayout(False)
        Me.ugb_in.PerformLayout()
        CType(Me.ute_in, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_ftp.ResumeLayout(False)
        Me.upa_ftp.ClientArea.ResumeLayout(False)
        Me.upa_ftp.ClientArea.PerformLayout()
        Me.upa_ftp.ResumeLayout(False)
        CType(Me.TxtResultMessage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_ftp_Version, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_ftp_port, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_FTP_Server, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_ftp_user, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_ftp_password, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_order.ResumeLayout(False)
        CType(Me.udg_Auftraege, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_tour.ResumeLayout(False)
        CType(Me.udg_Touren, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_datafields.ResumeLayout(False)
        CType(Me.udg_translation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_te_right.ClientArea.ResumeLayout(False)
        Me.upa_te_right.ResumeLayout(False)
        CType(Me.ueb_emulation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_te_left.ClientArea.ResumeLayout(False)
        Me.upa_te_left.ResumeLayout(False)
        CType(Me.ueb_te_gps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_Datenfelder_oben.ClientArea.ResumeLayout(False)
        Me.upa_Datenfelder_oben.ClientArea.PerformLayout()
        Me.upa_Datenfelder_oben.ResumeLayout(False)
        CType(Me.uce_Table, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_protocol.ResumeLayout(False)
        Me.upa_protokoll.ClientArea.ResumeLayout(False)
        Me.upa_protokoll.ResumeLayout(False)
        CType(Me.ugb_emulation_log, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugb_emulation_log.ResumeLayout(False)
        Me.ugb_emulation_log.PerformLayout()
        CType(Me.ute_Log, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Protokoll_schreiben, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ugb_emulation_archiv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugb_emulation_archiv.ResumeLayout(False)
        Me.ugb_emulation_archiv.PerformLayout()
        CType(Me.ute_Archiv_Fehler, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Archiv_bei_Fehler, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Archiv_Erfolg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Archiv_bei_Erfolg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Protokoll_per_Email, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_other_configuration.ResumeLayout(False)
        CType(Me.ugp_request_interval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugp_request_interval.ResumeLayout(False)
        Me.ugp_request_interval.PerformLayout()
        CType(Me.ute_Emu_Koordinatenformat_Trennzeichen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Emu_Koordinatenformat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_statuswatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_fmswatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_devicewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_statewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_positionwatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.une_filewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_data_filelist.ResumeLayout(False)
        CType(Me.udg_filelist, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_individual.ResumeLayout(False)
        CType(Me.utc_individual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_individual.ResumeLayout(False)
        Me.TpcTexte.ResumeLayout(False)
        CType(Me.TcTexte, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TcTexte.ResumeLayout(False)
        Me.UltraTabSharedControlsPage2.ResumeLayout(False)
        Me.PanSharedProperties.ClientArea.ResumeLayout(False)
        Me.PanSharedProperties.ResumeLayout(False)
        Me.utp_Form_Daten.ResumeLayout(False)
        Me.upa_Form_Dock.ClientArea.ResumeLayout(False)
        Me.upa_Form_Dock.ResumeLayout(False)
        CType(Me.utc_Daten, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Daten.ResumeLayout(False)
        Me.upa_Form_Bottom.ClientArea.ResumeLayout(False)
        Me.upa_Form_Bottom.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.PerformLayout()
        Me.upa_Form_Top.ResumeLayout(False)
        CType(Me.uce_emulationsprofil, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_version, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_Form_Versteckt.ResumeLayout(False)
        CType(Me.ugret_Device, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugret_Device.ResumeLayout(False)
        Me.ugret_Device.PerformLayout()
        CType(Me.uce_Devices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_typ3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_typ2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_emulation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_gps_unit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_gps_fms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_typ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_gps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_emu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_gps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Form.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
