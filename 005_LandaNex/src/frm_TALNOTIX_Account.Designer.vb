Partial Class frm_TALNOTIX_Account
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    '         Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    '         Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Account))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("", 0)
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("", 1)
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("", 2)
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem13 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem14 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem15 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance40 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem16 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem17 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem18 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem19 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem20 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem21 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ValueListItem22 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance47 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance48 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance49 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance50 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "TALNOTIX.Service.NET", Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Device-Filemover", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Devicewatcher", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Filewatcher", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Dateigröße", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Dateigröße", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Device-Gruppen aktivieren", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "NFC-Dateien ignorieren", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo20 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "TALNOTIX-Debug aktivieren", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo21 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "TALNOTIX-Debug aktivieren", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo41 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "API-URL DDD Dateien", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo45 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Archiv-Pfad", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance44 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance45 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo44 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Archiv-Pfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo40 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Archiv-Pfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance54 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo17 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Kartenlesegeärt wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance43 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo39 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "API-URL DDD Dateien", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance51 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo42 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Ablagepfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo43 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Ablagepfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance53 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance55 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo29 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "API-URL DDD Dateien", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance57 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance58 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo30 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Archiv-Pfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo31 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Archiv-Pfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo36 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "API-URL DDD Dateien", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance60 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance61 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ToolTipInfo37 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Ablagepfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim ToolTipInfo38 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "Ablagepfad wählen", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance62 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance63 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance64 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance65 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance85 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim ValueListItem26 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem27 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem28 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim Appearance79 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance81 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance78 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance80 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim Appearance82 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance83 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance84 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance66 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance67 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance68 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance69 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance70 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance71 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance72 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.upb_EmuLogo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.utpc_Account = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnPath = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.BtnStart = New Infragistics.Win.Misc.UltraButton()
        Me.iml_Form_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.BtnCheck = New Infragistics.Win.Misc.UltraButton()
        Me.upb_reset_www_url = New Infragistics.Win.Misc.UltraButton()
        Me.upb_reset_live_url = New Infragistics.Win.Misc.UltraButton()
        Me.upb_test = New Infragistics.Win.Misc.UltraButton()
        Me.upa_account_bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraPictureBox3 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnEmu = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.ul_version = New Infragistics.Win.Misc.UltraLabel()
        Me.ucb_emulation = New Infragistics.Win.UltraWinGrid.UltraCombo()
        Me.uce_Emulator = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.ul_Path = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_live_url = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_www_url = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_www_url = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ute_live_url = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ul_GPS_Account = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_Passwort = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_GPS_Account = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ute_Passwort = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ute_Pfad = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.utpc_Files = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.udg_Data = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.utp_talnotix_config = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ul_start = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_delimiter = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_dfm_delimiter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ute_dfm_start = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.uch_devicefilemove = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uch_Devicewatcher = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uch_Filewatcher = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ul_filesize = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_maxfilesize = New Infragistics.Win.Misc.UltraLabel()
        Me.utb_maxfilesize = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.uch_device_groups = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uch_master_talnotix = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uch_ignore_nfc_data = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uch_talnotix_debug = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.TpcKarte = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ChkCard = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ChkDriverCardGatewayActive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ChkDriverCardArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnSelectArchivePath = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.TxeDriverCardArchivePath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.LblCardReader = New Infragistics.Win.Misc.UltraLabel()
        Me.CbeReaders = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel()
        Me.TxeCardURL = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel4 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraPictureBox5 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.TxtCardReaderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraPictureBox4 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.BtnHochladen = New Infragistics.Win.Misc.UltraButton()
        Me.TpcEDK = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.ChkEDKGatewayActive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnEDKArchivePath = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.TxeEDKArchivePath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel9 = New Infragistics.Win.Misc.UltraLabel()
        Me.TxeEDKURL = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel10 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnEDKPath = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.TxtEDKPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraPictureBox8 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraButton1 = New Infragistics.Win.Misc.UltraButton()
        Me.utp_system = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.upb_convert_path_to_unc = New Infragistics.Win.Misc.UltraButton()
        Me.upb_reset_user = New Infragistics.Win.Misc.UltraButton()
        Me.upb_gateway_connectiontest = New Infragistics.Win.Misc.UltraButton()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.upb_test_talnotix = New Infragistics.Win.Misc.UltraButton()
        Me.ute_key2 = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ute_path = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.uch_devicename = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uce_file_copy_move = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.BtnInfo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.iml_Form_Large = New System.Windows.Forms.ImageList(Me.components)
        Me.utc_Form = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.upa_Form_Top = New Infragistics.Win.Misc.UltraPanel()
        Me.BtnClose = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraPictureBox2 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraPictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.upb_logo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.upa_Form_Bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_delete = New Infragistics.Win.Misc.UltraButton()
        Me.upb_new = New Infragistics.Win.Misc.UltraButton()
        Me.upb_save = New Infragistics.Win.Misc.UltraButton()
        Me.upb_Abbrechen = New Infragistics.Win.Misc.UltraButton()
        Me.ul_state = New Infragistics.Win.Misc.UltraLabel()
        Me.fbd_folder = New System.Windows.Forms.FolderBrowserDialog()
        Me.uttm_form = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.utpc_Account.SuspendLayout()
        Me.upa_account_bottom.ClientArea.SuspendLayout()
        Me.upa_account_bottom.SuspendLayout()
        CType(Me.ucb_emulation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Emulator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_www_url, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_live_url, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_GPS_Account, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Passwort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Pfad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utpc_Files.SuspendLayout()
        CType(Me.udg_Data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_talnotix_config.SuspendLayout()
        CType(Me.ute_dfm_delimiter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_dfm_start, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_devicefilemove, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_Devicewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_Filewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utb_maxfilesize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_device_groups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_master_talnotix, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_ignore_nfc_data, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_talnotix_debug, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TpcKarte.SuspendLayout()
        CType(Me.ChkCard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkDriverCardGatewayActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkDriverCardArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxeDriverCardArchivePath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CbeReaders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxeCardURL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCardReaderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TpcEDK.SuspendLayout()
        CType(Me.ChkEDKGatewayActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxeEDKArchivePath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxeEDKURL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtEDKPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_system.SuspendLayout()
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.ute_key2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_path, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_devicename, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_file_copy_move, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Form.SuspendLayout()
        Me.UltraTabSharedControlsPage1.SuspendLayout()
        Me.upa_Form_Top.ClientArea.SuspendLayout()
        Me.upa_Form_Top.SuspendLayout()
        Me.upa_Form_Bottom.ClientArea.SuspendLayout()
        Me.upa_Form_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'upb_EmuLogo
        '
        Appearance3.BackColor = System.Drawing.Color.White
        Appearance3.BackColor2 = System.Drawing.Color.White
        Appearance3.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance3.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.upb_EmuLogo.Appearance = Appearance3
        Me.upb_EmuLogo.BackColor = System.Drawing.Color.White
        Me.upb_EmuLogo.BackColorInternal = System.Drawing.Color.Transparent
        Me.upb_EmuLogo.BorderShadowColor = System.Drawing.Color.Empty
        Me.upb_EmuLogo.Location = New System.Drawing.Point(349, 14)
        Me.upb_EmuLogo.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_EmuLogo.Name = "upb_EmuLogo"
        Me.upb_EmuLogo.Size = New System.Drawing.Size(175, 83)
        Me.upb_EmuLogo.TabIndex = 33
        '
        'utpc_Account
        '
        Me.utpc_Account.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.utpc_Account.Controls.Add(Me.UltraLabel2)
        Me.utpc_Account.Controls.Add(Me.BtnPath)
        Me.utpc_Account.Controls.Add(Me.BtnStart)
        Me.utpc_Account.Controls.Add(Me.BtnCheck)
        Me.utpc_Account.Controls.Add(Me.upb_reset_www_url)
        Me.utpc_Account.Controls.Add(Me.upb_reset_live_url)
        Me.utpc_Account.Controls.Add(Me.upb_test)
        Me.utpc_Account.Controls.Add(Me.upa_account_bottom)
        Me.utpc_Account.Controls.Add(Me.ul_Path)
        Me.utpc_Account.Controls.Add(Me.ul_live_url)
        Me.utpc_Account.Controls.Add(Me.ul_www_url)
        Me.utpc_Account.Controls.Add(Me.ute_www_url)
        Me.utpc_Account.Controls.Add(Me.ute_live_url)
        Me.utpc_Account.Controls.Add(Me.ul_GPS_Account)
        Me.utpc_Account.Controls.Add(Me.ul_Passwort)
        Me.utpc_Account.Controls.Add(Me.ute_GPS_Account)
        Me.utpc_Account.Controls.Add(Me.ute_Passwort)
        Me.utpc_Account.Controls.Add(Me.ute_Pfad)
        Me.utpc_Account.Location = New System.Drawing.Point(-10000, -10000)
        Me.utpc_Account.Margin = New System.Windows.Forms.Padding(2)
        Me.utpc_Account.Name = "utpc_Account"
        Me.utpc_Account.Size = New System.Drawing.Size(542, 269)
        '
        'UltraLabel2
        '
        Appearance5.BackColor = System.Drawing.Color.Transparent
        Appearance5.BackColor2 = System.Drawing.Color.Transparent
        Appearance5.TextHAlignAsString = "Right"
        Appearance5.TextVAlignAsString = "Middle"
        Me.UltraLabel2.Appearance = Appearance5
        Me.UltraLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel2.Location = New System.Drawing.Point(44, 77)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(67, 20)
        Me.UltraLabel2.TabIndex = 46
        Me.UltraLabel2.Text = "Pfad:"
        '
        'BtnPath
        '
        Appearance4.BackColor = System.Drawing.Color.Silver
        Appearance4.BackColor2 = System.Drawing.Color.Silver
        Me.BtnPath.Appearance = Appearance4
        Me.BtnPath.BackColor = System.Drawing.Color.Silver
        Me.BtnPath.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnPath.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnPath.Image = CType(resources.GetObject("BtnPath.Image"), Object)
        Me.BtnPath.Location = New System.Drawing.Point(13, 74)
        Me.BtnPath.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnPath.Name = "BtnPath"
        Me.BtnPath.Size = New System.Drawing.Size(26, 26)
        Me.BtnPath.TabIndex = 45
        '
        'BtnStart
        '
        Appearance1.Image = "OK16.png"
        Me.BtnStart.Appearance = Appearance1
        Me.BtnStart.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button3D
        Me.BtnStart.ImageList = Me.iml_Form_Small
        Me.BtnStart.Location = New System.Drawing.Point(411, 51)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(72, 20)
        Me.BtnStart.TabIndex = 42
        Me.BtnStart.Text = "Start"
        Me.BtnStart.Visible = False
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
        Me.iml_Form_Small.Images.SetKeyName(6, "Info_16.png")
        Me.iml_Form_Small.Images.SetKeyName(7, "SpeichernKlein.png")
        Me.iml_Form_Small.Images.SetKeyName(8, "einstellung.png")
        Me.iml_Form_Small.Images.SetKeyName(9, "Information.png")
        Me.iml_Form_Small.Images.SetKeyName(10, "schliessen.png")
        Me.iml_Form_Small.Images.SetKeyName(11, "speichern.png")
        Me.iml_Form_Small.Images.SetKeyName(12, "suchen.png")
        '
        'BtnCheck
        '
        Appearance2.Image = "OK16.png"
        Me.BtnCheck.Appearance = Appearance2
        Me.BtnCheck.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button3D
        Me.BtnCheck.ImageList = Me.iml_Form_Small
        Me.BtnCheck.Location = New System.Drawing.Point(411, 30)
        Me.BtnCheck.Name = "BtnCheck"
        Me.BtnCheck.Size = New System.Drawing.Size(72, 20)
        Me.BtnCheck.TabIndex = 41
        Me.BtnCheck.Text = "Testcenter"
        Me.BtnCheck.Visible = False
        '
        'upb_reset_www_url
        '
        Appearance6.BackColor = System.Drawing.Color.Silver
        Appearance6.BackColor2 = System.Drawing.Color.Silver
        Appearance6.ForeColor = System.Drawing.Color.White
        Appearance6.ForeColorDisabled = System.Drawing.Color.White
        Me.upb_reset_www_url.Appearance = Appearance6
        Me.upb_reset_www_url.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_reset_www_url.ImageList = Me.iml_Form_Small
        Me.upb_reset_www_url.Location = New System.Drawing.Point(429, 124)
        Me.upb_reset_www_url.Name = "upb_reset_www_url"
        Me.upb_reset_www_url.Size = New System.Drawing.Size(101, 21)
        Me.upb_reset_www_url.TabIndex = 40
        Me.upb_reset_www_url.Text = "Zurücksetzen"
        Me.upb_reset_www_url.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_reset_live_url
        '
        Appearance7.BackColor = System.Drawing.Color.Silver
        Appearance7.BackColor2 = System.Drawing.Color.Silver
        Appearance7.ForeColor = System.Drawing.Color.White
        Appearance7.ForeColorDisabled = System.Drawing.Color.White
        Me.upb_reset_live_url.Appearance = Appearance7
        Me.upb_reset_live_url.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_reset_live_url.ImageList = Me.iml_Form_Small
        Me.upb_reset_live_url.Location = New System.Drawing.Point(429, 100)
        Me.upb_reset_live_url.Name = "upb_reset_live_url"
        Me.upb_reset_live_url.Size = New System.Drawing.Size(101, 21)
        Me.upb_reset_live_url.TabIndex = 39
        Me.upb_reset_live_url.Text = "Zurücksetzen"
        Me.upb_reset_live_url.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_test
        '
        Appearance8.BackColor = System.Drawing.Color.Silver
        Appearance8.BackColor2 = System.Drawing.Color.Silver
        Appearance8.ForeColor = System.Drawing.Color.White
        Appearance8.ForeColorDisabled = System.Drawing.Color.White
        Me.upb_test.Appearance = Appearance8
        Me.upb_test.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_test.ImageList = Me.iml_Form_Small
        Me.upb_test.Location = New System.Drawing.Point(278, 24)
        Me.upb_test.Name = "upb_test"
        Me.upb_test.Size = New System.Drawing.Size(109, 21)
        Me.upb_test.TabIndex = 37
        Me.upb_test.Text = "Account testen"
        Me.upb_test.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upa_account_bottom
        '
        Appearance9.BackColor = System.Drawing.Color.Silver
        Me.upa_account_bottom.Appearance = Appearance9
        '
        'upa_account_bottom.ClientArea
        '
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.upb_EmuLogo)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.UltraPictureBox3)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.UltraLabel3)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.BtnEmu)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.ul_version)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.ucb_emulation)
        Me.upa_account_bottom.ClientArea.Controls.Add(Me.uce_Emulator)
        Me.upa_account_bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_account_bottom.Location = New System.Drawing.Point(0, 160)
        Me.upa_account_bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_account_bottom.Name = "upa_account_bottom"
        Me.upa_account_bottom.Size = New System.Drawing.Size(540, 107)
        Me.upa_account_bottom.TabIndex = 36
        '
        'UltraPictureBox3
        '
        Appearance10.BackColor = System.Drawing.Color.White
        Appearance10.BackColor2 = System.Drawing.Color.White
        Appearance10.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance10.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.UltraPictureBox3.Appearance = Appearance10
        Me.UltraPictureBox3.BackColor = System.Drawing.Color.White
        Me.UltraPictureBox3.BackColorInternal = System.Drawing.Color.Transparent
        Me.UltraPictureBox3.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox3.Location = New System.Drawing.Point(342, 8)
        Me.UltraPictureBox3.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox3.Name = "UltraPictureBox3"
        Me.UltraPictureBox3.Size = New System.Drawing.Size(188, 95)
        Me.UltraPictureBox3.TabIndex = 48
        '
        'UltraLabel3
        '
        Appearance11.BackColor = System.Drawing.Color.Transparent
        Appearance11.BackColor2 = System.Drawing.Color.Transparent
        Appearance11.TextHAlignAsString = "Right"
        Appearance11.TextVAlignAsString = "Middle"
        Me.UltraLabel3.Appearance = Appearance11
        Me.UltraLabel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel3.Location = New System.Drawing.Point(39, 8)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(75, 20)
        Me.UltraLabel3.TabIndex = 47
        Me.UltraLabel3.Text = "Emulation:"
        '
        'BtnEmu
        '
        Appearance12.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance12.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BtnEmu.Appearance = Appearance12
        Me.BtnEmu.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BtnEmu.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnEmu.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnEmu.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnEmu.Image = CType(resources.GetObject("BtnEmu.Image"), Object)
        Me.BtnEmu.Location = New System.Drawing.Point(13, 8)
        Me.BtnEmu.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnEmu.Name = "BtnEmu"
        Me.BtnEmu.Size = New System.Drawing.Size(26, 26)
        Me.BtnEmu.TabIndex = 47
        '
        'ul_version
        '
        Appearance13.ForeColor = System.Drawing.Color.White
        Appearance13.ForeColorDisabled = System.Drawing.Color.White
        Appearance13.TextHAlignAsString = "Left"
        Appearance13.TextVAlignAsString = "Middle"
        Me.ul_version.Appearance = Appearance13
        Me.ul_version.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_version.Location = New System.Drawing.Point(8, 84)
        Me.ul_version.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_version.Name = "ul_version"
        Me.ul_version.Size = New System.Drawing.Size(270, 19)
        Me.ul_version.TabIndex = 36
        Me.ul_version.Text = "Version:"
        '
        'ucb_emulation
        '
        Me.ucb_emulation.AllowNull = Infragistics.Win.DefaultableBoolean.[True]
        Me.ucb_emulation.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Appearance14.BackColor = System.Drawing.SystemColors.Window
        Appearance14.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ucb_emulation.DisplayLayout.Appearance = Appearance14
        UltraGridColumn1.DataType = GetType(Short)
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn3.DataType = GetType(System.Drawing.Bitmap)
        UltraGridColumn3.EditorComponent = Me.upb_EmuLogo
        UltraGridColumn3.Header.VisiblePosition = 2
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3})
        Me.ucb_emulation.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.ucb_emulation.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance21.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance21.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance21.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance21.BorderColor = System.Drawing.SystemColors.Window
        Me.ucb_emulation.DisplayLayout.GroupByBox.Appearance = Appearance21
        Appearance17.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ucb_emulation.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance17
        Me.ucb_emulation.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance18.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance18.BackColor2 = System.Drawing.SystemColors.Control
        Appearance18.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance18.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ucb_emulation.DisplayLayout.GroupByBox.PromptAppearance = Appearance18
        Me.ucb_emulation.DisplayLayout.MaxColScrollRegions = 1
        Me.ucb_emulation.DisplayLayout.MaxRowScrollRegions = 1
        Appearance19.BackColor = System.Drawing.SystemColors.Window
        Appearance19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ucb_emulation.DisplayLayout.Override.ActiveCellAppearance = Appearance19
        Appearance20.BackColor = System.Drawing.SystemColors.Highlight
        Appearance20.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ucb_emulation.DisplayLayout.Override.ActiveRowAppearance = Appearance20
        Me.ucb_emulation.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ucb_emulation.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance23.BackColor = System.Drawing.SystemColors.Window
        Me.ucb_emulation.DisplayLayout.Override.CardAreaAppearance = Appearance23
        Appearance25.BorderColor = System.Drawing.Color.Silver
        Appearance25.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ucb_emulation.DisplayLayout.Override.CellAppearance = Appearance25
        Me.ucb_emulation.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.ucb_emulation.DisplayLayout.Override.CellPadding = 0
        Appearance22.BackColor = System.Drawing.SystemColors.Control
        Appearance22.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance22.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance22.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance22.BorderColor = System.Drawing.SystemColors.Window
        Me.ucb_emulation.DisplayLayout.Override.GroupByRowAppearance = Appearance22
        Appearance24.TextHAlignAsString = "Left"
        Me.ucb_emulation.DisplayLayout.Override.HeaderAppearance = Appearance24
        Me.ucb_emulation.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ucb_emulation.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance15.BackColor = System.Drawing.SystemColors.Window
        Appearance15.BorderColor = System.Drawing.Color.Silver
        Me.ucb_emulation.DisplayLayout.Override.RowAppearance = Appearance15
        Me.ucb_emulation.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance16.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ucb_emulation.DisplayLayout.Override.TemplateAddRowAppearance = Appearance16
        Me.ucb_emulation.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ucb_emulation.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ucb_emulation.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.ucb_emulation.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ucb_emulation.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.ucb_emulation.EditAreaDisplayStyle = Infragistics.Win.UltraWinGrid.EditAreaDisplayStyle.DisplayText
        Me.ucb_emulation.LimitToList = True
        Me.ucb_emulation.Location = New System.Drawing.Point(114, 42)
        Me.ucb_emulation.Margin = New System.Windows.Forms.Padding(2)
        Me.ucb_emulation.Name = "ucb_emulation"
        Me.ucb_emulation.Size = New System.Drawing.Size(233, 22)
        Me.ucb_emulation.TabIndex = 35
        Me.ucb_emulation.Visible = False
        '
        'uce_Emulator
        '
        Appearance26.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance26.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance26.TextHAlignAsString = "Left"
        Appearance26.TextVAlignAsString = "Middle"
        Me.uce_Emulator.Appearance = Appearance26
        Me.uce_Emulator.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.uce_Emulator.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem13.DataValue = 0
        ValueListItem13.DisplayText = "Emulation wählen"
        Appearance38.Image = Global.LandaNex.My.Resources.Resources.C_Logistic
        Appearance38.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance38.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance38.TextHAlignAsString = "Left"
        Appearance38.TextVAlignAsString = "Middle"
        ValueListItem14.Appearance = Appearance38
        ValueListItem14.DataValue = 1
        ValueListItem14.DisplayText = "C-Logistic"
        Appearance40.Image = Global.LandaNex.My.Resources.Resources.NorviFen
        Appearance40.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance40.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance40.TextHAlignAsString = "Left"
        Appearance40.TextVAlignAsString = "Middle"
        ValueListItem15.Appearance = Appearance40
        ValueListItem15.DataValue = 2
        ValueListItem15.DisplayText = "NorviFen"
        Appearance42.Image = Global.LandaNex.My.Resources.Resources.SAP
        Appearance42.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance42.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance42.TextHAlignAsString = "Left"
        Appearance42.TextVAlignAsString = "Middle"
        ValueListItem16.Appearance = Appearance42
        ValueListItem16.DataValue = 3
        ValueListItem16.DisplayText = "SAP"
        Appearance36.Image = Global.LandaNex.My.Resources.Resources.Transdata
        Appearance36.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance36.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance36.TextHAlignAsString = "Left"
        Appearance36.TextVAlignAsString = "Middle"
        ValueListItem17.Appearance = Appearance36
        ValueListItem17.DataValue = 4
        ValueListItem17.DisplayText = "Transdata"
        Appearance32.Image = Global.LandaNex.My.Resources.Resources.WinSped
        Appearance32.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance32.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance32.TextHAlignAsString = "Left"
        Appearance32.TextVAlignAsString = "Middle"
        ValueListItem18.Appearance = Appearance32
        ValueListItem18.DataValue = 5
        ValueListItem18.DisplayText = "WinSped"
        Appearance34.Image = Global.LandaNex.My.Resources.Resources.Transporeon
        Appearance34.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance34.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance34.TextHAlignAsString = "Left"
        Appearance34.TextVAlignAsString = "Middle"
        ValueListItem19.Appearance = Appearance34
        ValueListItem19.DataValue = 6
        ValueListItem19.DisplayText = "Transporeon"
        Appearance28.Image = Global.LandaNex.My.Resources.Resources.PTVMapGuide
        Appearance28.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance28.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance28.TextHAlignAsString = "Left"
        Appearance28.TextVAlignAsString = "Middle"
        ValueListItem20.Appearance = Appearance28
        ValueListItem20.DataValue = 7
        ValueListItem20.DisplayText = "PTV"
        Appearance30.Image = Global.LandaNex.My.Resources.Resources.Tachoplus
        Appearance30.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance30.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance30.TextHAlignAsString = "Left"
        Appearance30.TextVAlignAsString = "Middle"
        ValueListItem21.Appearance = Appearance30
        ValueListItem21.DataValue = "8"
        ValueListItem21.DisplayText = "TachoPlus"
        ValueListItem22.DataValue = "9"
        ValueListItem22.DisplayText = "Telematik Lite"
        Me.uce_Emulator.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem13, ValueListItem14, ValueListItem15, ValueListItem16, ValueListItem17, ValueListItem18, ValueListItem19, ValueListItem20, ValueListItem21, ValueListItem22})
        Me.uce_Emulator.LimitToList = True
        Me.uce_Emulator.Location = New System.Drawing.Point(115, 8)
        Me.uce_Emulator.Margin = New System.Windows.Forms.Padding(1)
        Me.uce_Emulator.Name = "uce_Emulator"
        Me.uce_Emulator.Nullable = False
        Me.uce_Emulator.Size = New System.Drawing.Size(201, 21)
        Me.uce_Emulator.TabIndex = 23
        '
        'ul_Path
        '
        Appearance46.TextHAlignAsString = "Left"
        Appearance46.TextVAlignAsString = "Middle"
        Me.ul_Path.Appearance = Appearance46
        Me.ul_Path.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.ul_Path.Location = New System.Drawing.Point(350, 76)
        Me.ul_Path.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_Path.Name = "ul_Path"
        Me.ul_Path.Size = New System.Drawing.Size(75, 19)
        Me.ul_Path.TabIndex = 31
        Me.ul_Path.Text = "\TALNOTIX\"
        '
        'ul_live_url
        '
        Appearance47.BackColor = System.Drawing.Color.Transparent
        Appearance47.BackColor2 = System.Drawing.Color.Transparent
        Appearance47.TextHAlignAsString = "Right"
        Appearance47.TextVAlignAsString = "Middle"
        Me.ul_live_url.Appearance = Appearance47
        Me.ul_live_url.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ul_live_url.Location = New System.Drawing.Point(36, 100)
        Me.ul_live_url.Name = "ul_live_url"
        Me.ul_live_url.Size = New System.Drawing.Size(75, 20)
        Me.ul_live_url.TabIndex = 29
        Me.ul_live_url.Text = "Live URL:"
        '
        'ul_www_url
        '
        Appearance48.BackColor = System.Drawing.Color.Transparent
        Appearance48.BackColor2 = System.Drawing.Color.Transparent
        Appearance48.TextHAlignAsString = "Right"
        Appearance48.TextVAlignAsString = "Middle"
        Me.ul_www_url.Appearance = Appearance48
        Me.ul_www_url.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ul_www_url.Location = New System.Drawing.Point(36, 124)
        Me.ul_www_url.Name = "ul_www_url"
        Me.ul_www_url.Size = New System.Drawing.Size(75, 20)
        Me.ul_www_url.TabIndex = 28
        Me.ul_www_url.Text = "www URL:"
        '
        'ute_www_url
        '
        Me.ute_www_url.Location = New System.Drawing.Point(115, 124)
        Me.ute_www_url.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_www_url.MaxLength = 100
        Me.ute_www_url.Name = "ute_www_url"
        Me.ute_www_url.Size = New System.Drawing.Size(310, 21)
        Me.ute_www_url.TabIndex = 27
        '
        'ute_live_url
        '
        Me.ute_live_url.Location = New System.Drawing.Point(115, 100)
        Me.ute_live_url.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_live_url.MaxLength = 100
        Me.ute_live_url.Name = "ute_live_url"
        Me.ute_live_url.Size = New System.Drawing.Size(310, 21)
        Me.ute_live_url.TabIndex = 26
        '
        'ul_GPS_Account
        '
        Appearance49.BackColor = System.Drawing.Color.Transparent
        Appearance49.BackColor2 = System.Drawing.Color.Transparent
        Appearance49.TextHAlignAsString = "Right"
        Appearance49.TextVAlignAsString = "Middle"
        Me.ul_GPS_Account.Appearance = Appearance49
        Me.ul_GPS_Account.Location = New System.Drawing.Point(36, 15)
        Me.ul_GPS_Account.Name = "ul_GPS_Account"
        Me.ul_GPS_Account.Size = New System.Drawing.Size(75, 20)
        Me.ul_GPS_Account.TabIndex = 20
        Me.ul_GPS_Account.Text = "GPS Account:"
        '
        'ul_Passwort
        '
        Appearance50.BackColor = System.Drawing.Color.Transparent
        Appearance50.BackColor2 = System.Drawing.Color.Transparent
        Appearance50.TextHAlignAsString = "Right"
        Appearance50.TextVAlignAsString = "Middle"
        Me.ul_Passwort.Appearance = Appearance50
        Me.ul_Passwort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ul_Passwort.Location = New System.Drawing.Point(39, 40)
        Me.ul_Passwort.Name = "ul_Passwort"
        Me.ul_Passwort.Size = New System.Drawing.Size(75, 20)
        Me.ul_Passwort.TabIndex = 21
        Me.ul_Passwort.Text = "Password:"
        '
        'ute_GPS_Account
        '
        Me.ute_GPS_Account.Location = New System.Drawing.Point(115, 15)
        Me.ute_GPS_Account.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_GPS_Account.MaxLength = 50
        Me.ute_GPS_Account.Name = "ute_GPS_Account"
        Me.ute_GPS_Account.Size = New System.Drawing.Size(150, 21)
        Me.ute_GPS_Account.TabIndex = 17
        '
        'ute_Passwort
        '
        Me.ute_Passwort.Location = New System.Drawing.Point(115, 39)
        Me.ute_Passwort.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Passwort.MaxLength = 50
        Me.ute_Passwort.Name = "ute_Passwort"
        Me.ute_Passwort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ute_Passwort.Size = New System.Drawing.Size(150, 21)
        Me.ute_Passwort.TabIndex = 18
        '
        'ute_Pfad
        '
        Me.ute_Pfad.Location = New System.Drawing.Point(115, 76)
        Me.ute_Pfad.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Pfad.MaxLength = 50
        Me.ute_Pfad.Name = "ute_Pfad"
        Me.ute_Pfad.Size = New System.Drawing.Size(232, 21)
        Me.ute_Pfad.TabIndex = 19
        '
        'utpc_Files
        '
        Me.utpc_Files.Controls.Add(Me.udg_Data)
        Me.utpc_Files.Location = New System.Drawing.Point(-10000, -10000)
        Me.utpc_Files.Margin = New System.Windows.Forms.Padding(2)
        Me.utpc_Files.Name = "utpc_Files"
        Me.utpc_Files.Size = New System.Drawing.Size(542, 269)
        '
        'udg_Data
        '
        Me.udg_Data.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance27.BackColor = System.Drawing.Color.Magenta
        Appearance27.BackColor2 = System.Drawing.Color.Magenta
        Me.udg_Data.DisplayLayout.Override.FixedHeaderAppearance = Appearance27
        Appearance35.BackColor = System.Drawing.Color.Cyan
        Appearance35.BackColor2 = System.Drawing.Color.Cyan
        Me.udg_Data.DisplayLayout.Override.HeaderAppearance = Appearance35
        Appearance29.BackColor = System.Drawing.Color.Lime
        Appearance29.BackColor2 = System.Drawing.Color.Lime
        Me.udg_Data.DisplayLayout.Override.HotTrackHeaderAppearance = Appearance29
        Appearance31.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Appearance31.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.udg_Data.DisplayLayout.Override.RowSelectorHeaderAppearance = Appearance31
        Me.udg_Data.Dock = System.Windows.Forms.DockStyle.Left
        Me.udg_Data.Location = New System.Drawing.Point(0, 0)
        Me.udg_Data.Margin = New System.Windows.Forms.Padding(2)
        Me.udg_Data.Name = "udg_Data"
        Me.udg_Data.Size = New System.Drawing.Size(507, 269)
        Me.udg_Data.TabIndex = 20
        Me.udg_Data.Text = "UltraGrid1"
        ToolTipInfo1.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo1.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo24.ToolTipTextFormatted")
        ToolTipInfo1.ToolTipTitle = "TALNOTIX.Service.NET"
        Me.uttm_form.SetUltraToolTip(Me.udg_Data, ToolTipInfo1)
        '
        'utp_talnotix_config
        '
        Me.utp_talnotix_config.Controls.Add(Me.ul_start)
        Me.utp_talnotix_config.Controls.Add(Me.ul_delimiter)
        Me.utp_talnotix_config.Controls.Add(Me.ute_dfm_delimiter)
        Me.utp_talnotix_config.Controls.Add(Me.ute_dfm_start)
        Me.utp_talnotix_config.Controls.Add(Me.uch_devicefilemove)
        Me.utp_talnotix_config.Controls.Add(Me.uch_Devicewatcher)
        Me.utp_talnotix_config.Controls.Add(Me.uch_Filewatcher)
        Me.utp_talnotix_config.Controls.Add(Me.ul_filesize)
        Me.utp_talnotix_config.Controls.Add(Me.ul_maxfilesize)
        Me.utp_talnotix_config.Controls.Add(Me.utb_maxfilesize)
        Me.utp_talnotix_config.Controls.Add(Me.uch_device_groups)
        Me.utp_talnotix_config.Controls.Add(Me.uch_master_talnotix)
        Me.utp_talnotix_config.Controls.Add(Me.uch_ignore_nfc_data)
        Me.utp_talnotix_config.Controls.Add(Me.uch_talnotix_debug)
        Me.utp_talnotix_config.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_talnotix_config.Name = "utp_talnotix_config"
        Me.utp_talnotix_config.Size = New System.Drawing.Size(542, 269)
        '
        'ul_start
        '
        Appearance33.TextHAlignAsString = "Right"
        Appearance33.TextVAlignAsString = "Middle"
        Me.ul_start.Appearance = Appearance33
        Me.ul_start.Location = New System.Drawing.Point(139, 103)
        Me.ul_start.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_start.Name = "ul_start"
        Me.ul_start.Size = New System.Drawing.Size(75, 21)
        Me.ul_start.TabIndex = 53
        Me.ul_start.Text = "Startzeichen:"
        '
        'ul_delimiter
        '
        Appearance37.TextHAlignAsString = "Right"
        Appearance37.TextVAlignAsString = "Middle"
        Me.ul_delimiter.Appearance = Appearance37
        Me.ul_delimiter.Location = New System.Drawing.Point(268, 103)
        Me.ul_delimiter.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_delimiter.Name = "ul_delimiter"
        Me.ul_delimiter.Size = New System.Drawing.Size(80, 21)
        Me.ul_delimiter.TabIndex = 52
        Me.ul_delimiter.Text = "Trennzeichen:"
        '
        'ute_dfm_delimiter
        '
        Me.ute_dfm_delimiter.Location = New System.Drawing.Point(350, 103)
        Me.ute_dfm_delimiter.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_dfm_delimiter.MaxLength = 1
        Me.ute_dfm_delimiter.Name = "ute_dfm_delimiter"
        Me.ute_dfm_delimiter.Size = New System.Drawing.Size(50, 21)
        Me.ute_dfm_delimiter.TabIndex = 51
        Me.ute_dfm_delimiter.Text = "_"
        '
        'ute_dfm_start
        '
        Me.ute_dfm_start.Location = New System.Drawing.Point(216, 103)
        Me.ute_dfm_start.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_dfm_start.Name = "ute_dfm_start"
        Me.ute_dfm_start.Size = New System.Drawing.Size(50, 21)
        Me.ute_dfm_start.TabIndex = 50
        Me.ute_dfm_start.Text = "ID"
        '
        'uch_devicefilemove
        '
        Me.uch_devicefilemove.Location = New System.Drawing.Point(27, 104)
        Me.uch_devicefilemove.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_devicefilemove.Name = "uch_devicefilemove"
        Me.uch_devicefilemove.Size = New System.Drawing.Size(136, 20)
        Me.uch_devicefilemove.TabIndex = 49
        Me.uch_devicefilemove.Text = "Device-Filemover"
        ToolTipInfo2.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo2.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo2.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo1.ToolTipTextFormatted")
        ToolTipInfo2.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo2.ToolTipTitle = "Device-Filemover"
        Me.uttm_form.SetUltraToolTip(Me.uch_devicefilemove, ToolTipInfo2)
        '
        'uch_Devicewatcher
        '
        Me.uch_Devicewatcher.Location = New System.Drawing.Point(10, 82)
        Me.uch_Devicewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_Devicewatcher.Name = "uch_Devicewatcher"
        Me.uch_Devicewatcher.Size = New System.Drawing.Size(188, 20)
        Me.uch_Devicewatcher.TabIndex = 4
        Me.uch_Devicewatcher.Text = "Devicewatcher"
        ToolTipInfo4.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo4.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo4.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo2.ToolTipTextFormatted")
        ToolTipInfo4.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo4.ToolTipTitle = "Devicewatcher"
        Me.uttm_form.SetUltraToolTip(Me.uch_Devicewatcher, ToolTipInfo4)
        '
        'uch_Filewatcher
        '
        Me.uch_Filewatcher.Location = New System.Drawing.Point(10, 47)
        Me.uch_Filewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_Filewatcher.Name = "uch_Filewatcher"
        Me.uch_Filewatcher.Size = New System.Drawing.Size(188, 20)
        Me.uch_Filewatcher.TabIndex = 3
        Me.uch_Filewatcher.Text = "Filewatcher"
        ToolTipInfo5.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo5.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo5.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo3.ToolTipTextFormatted")
        ToolTipInfo5.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo5.ToolTipTitle = "Filewatcher"
        Me.uttm_form.SetUltraToolTip(Me.uch_Filewatcher, ToolTipInfo5)
        '
        'ul_filesize
        '
        Appearance39.TextVAlignAsString = "Middle"
        Me.ul_filesize.Appearance = Appearance39
        Me.ul_filesize.Location = New System.Drawing.Point(145, 191)
        Me.ul_filesize.Name = "ul_filesize"
        Me.ul_filesize.Size = New System.Drawing.Size(129, 23)
        Me.ul_filesize.TabIndex = 48
        '
        'ul_maxfilesize
        '
        Appearance41.TextVAlignAsString = "Middle"
        Me.ul_maxfilesize.Appearance = Appearance41
        Me.ul_maxfilesize.Location = New System.Drawing.Point(10, 191)
        Me.ul_maxfilesize.Name = "ul_maxfilesize"
        Me.ul_maxfilesize.Size = New System.Drawing.Size(129, 23)
        Me.ul_maxfilesize.TabIndex = 47
        Me.ul_maxfilesize.Text = "Gewählte Dateigröße:"
        ToolTipInfo6.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo6.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo6.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo4.ToolTipTextFormatted")
        ToolTipInfo6.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo6.ToolTipTitle = "Dateigröße"
        Me.uttm_form.SetUltraToolTip(Me.ul_maxfilesize, ToolTipInfo6)
        '
        'utb_maxfilesize
        '
        Me.utb_maxfilesize.Location = New System.Drawing.Point(10, 220)
        Me.utb_maxfilesize.MaxValue = 2000
        Me.utb_maxfilesize.MinValue = 150
        Me.utb_maxfilesize.Name = "utb_maxfilesize"
        Me.utb_maxfilesize.Size = New System.Drawing.Size(520, 29)
        Me.utb_maxfilesize.TabIndex = 6
        ToolTipInfo7.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo7.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo7.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo5.ToolTipTextFormatted")
        ToolTipInfo7.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo7.ToolTipTitle = "Dateigröße"
        Me.uttm_form.SetUltraToolTip(Me.utb_maxfilesize, ToolTipInfo7)
        Me.utb_maxfilesize.Value = 150
        Me.utb_maxfilesize.ValueObject = 150
        '
        'uch_device_groups
        '
        Me.uch_device_groups.Location = New System.Drawing.Point(10, 164)
        Me.uch_device_groups.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_device_groups.Name = "uch_device_groups"
        Me.uch_device_groups.Size = New System.Drawing.Size(188, 20)
        Me.uch_device_groups.TabIndex = 5
        Me.uch_device_groups.Text = "Device-Gruppen aktivieren"
        ToolTipInfo8.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo8.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo8.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo6.ToolTipTextFormatted")
        ToolTipInfo8.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo8.ToolTipTitle = "Device-Gruppen aktivieren"
        Me.uttm_form.SetUltraToolTip(Me.uch_device_groups, ToolTipInfo8)
        '
        'uch_master_talnotix
        '
        Me.uch_master_talnotix.Location = New System.Drawing.Point(330, 14)
        Me.uch_master_talnotix.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_master_talnotix.Name = "uch_master_talnotix"
        Me.uch_master_talnotix.Size = New System.Drawing.Size(188, 20)
        Me.uch_master_talnotix.TabIndex = 2
        Me.uch_master_talnotix.Text = "Master - TALNOTIX"
        Me.uch_master_talnotix.Visible = False
        '
        'uch_ignore_nfc_data
        '
        Me.uch_ignore_nfc_data.Location = New System.Drawing.Point(27, 126)
        Me.uch_ignore_nfc_data.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_ignore_nfc_data.Name = "uch_ignore_nfc_data"
        Me.uch_ignore_nfc_data.Size = New System.Drawing.Size(188, 20)
        Me.uch_ignore_nfc_data.TabIndex = 1
        Me.uch_ignore_nfc_data.Text = "NFC-Dateien ignorieren"
        ToolTipInfo13.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo13.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo13.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo7.ToolTipTextFormatted")
        ToolTipInfo13.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo13.ToolTipTitle = "NFC-Dateien ignorieren"
        Me.uttm_form.SetUltraToolTip(Me.uch_ignore_nfc_data, ToolTipInfo13)
        '
        'uch_talnotix_debug
        '
        Me.uch_talnotix_debug.Location = New System.Drawing.Point(10, 14)
        Me.uch_talnotix_debug.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_talnotix_debug.Name = "uch_talnotix_debug"
        Me.uch_talnotix_debug.Size = New System.Drawing.Size(188, 20)
        Me.uch_talnotix_debug.TabIndex = 0
        Me.uch_talnotix_debug.Text = "TALNOTIX-Debug aktivieren"
        ToolTipInfo20.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo20.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo20.ToolTipTextFormatted = "Änderungen bezüglich dieser Funktion sollten nur nach Rücksprache mit dem Custome" & _
    "r Support der TaltaBex vorgenommen werden.&edsp;"
        ToolTipInfo20.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo20.ToolTipTitle = "TALNOTIX-Debug aktivieren"
        Me.uttm_form.SetUltraToolTip(Me.uch_talnotix_debug, ToolTipInfo20)
        '
        'TpcKarte
        '
        Me.TpcKarte.Controls.Add(Me.ChkCard)
        Me.TpcKarte.Controls.Add(Me.ChkDriverCardGatewayActive)
        Me.TpcKarte.Controls.Add(Me.ChkDriverCardArchive)
        Me.TpcKarte.Controls.Add(Me.UltraLabel6)
        Me.TpcKarte.Controls.Add(Me.BtnSelectArchivePath)
        Me.TpcKarte.Controls.Add(Me.TxeDriverCardArchivePath)
        Me.TpcKarte.Controls.Add(Me.LblCardReader)
        Me.TpcKarte.Controls.Add(Me.CbeReaders)
        Me.TpcKarte.Controls.Add(Me.UltraLabel5)
        Me.TpcKarte.Controls.Add(Me.TxeCardURL)
        Me.TpcKarte.Controls.Add(Me.UltraLabel4)
        Me.TpcKarte.Controls.Add(Me.UltraPictureBox5)
        Me.TpcKarte.Controls.Add(Me.TxtCardReaderPath)
        Me.TpcKarte.Controls.Add(Me.UltraPictureBox4)
        Me.TpcKarte.Controls.Add(Me.BtnHochladen)
        Me.TpcKarte.Location = New System.Drawing.Point(-10000, -10000)
        Me.TpcKarte.Name = "TpcKarte"
        Me.TpcKarte.Size = New System.Drawing.Size(542, 269)
        '
        'ChkCard
        '
        Me.ChkCard.Location = New System.Drawing.Point(159, 42)
        Me.ChkCard.Margin = New System.Windows.Forms.Padding(1)
        Me.ChkCard.Name = "ChkCard"
        Me.ChkCard.Size = New System.Drawing.Size(188, 20)
        Me.ChkCard.TabIndex = 61
        Me.ChkCard.Text = "Karte einlesen"
        ToolTipInfo21.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo21.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo21.ToolTipTextFormatted = "Änderungen bezüglich dieser Funktion sollten nur nach Rücksprache mit dem Custome" & _
    "r Support der TaltaBex vorgenommen werden.&edsp;"
        ToolTipInfo21.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo21.ToolTipTitle = "TALNOTIX-Debug aktivieren"
        Me.uttm_form.SetUltraToolTip(Me.ChkCard, ToolTipInfo21)
        '
        'ChkDriverCardGatewayActive
        '
        Me.ChkDriverCardGatewayActive.Location = New System.Drawing.Point(159, 89)
        Me.ChkDriverCardGatewayActive.Margin = New System.Windows.Forms.Padding(1)
        Me.ChkDriverCardGatewayActive.Name = "ChkDriverCardGatewayActive"
        Me.ChkDriverCardGatewayActive.Size = New System.Drawing.Size(188, 20)
        Me.ChkDriverCardGatewayActive.TabIndex = 60
        Me.ChkDriverCardGatewayActive.Text = "Gateway Übertragung aktivieren"
        ToolTipInfo41.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo41.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo41.ToolTipTextFormatted = "Aktieren oder deaktivieren Sie die Übertragung der Kartendaten aus dem Ablageverz" & _
    "eichnis an TaltaBex GmbH."
        ToolTipInfo41.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo41.ToolTipTitle = "API-URL DDD Dateien"
        Me.uttm_form.SetUltraToolTip(Me.ChkDriverCardGatewayActive, ToolTipInfo41)
        '
        'ChkDriverCardArchive
        '
        Me.ChkDriverCardArchive.Location = New System.Drawing.Point(159, 136)
        Me.ChkDriverCardArchive.Margin = New System.Windows.Forms.Padding(1)
        Me.ChkDriverCardArchive.Name = "ChkDriverCardArchive"
        Me.ChkDriverCardArchive.Size = New System.Drawing.Size(188, 20)
        Me.ChkDriverCardArchive.TabIndex = 59
        Me.ChkDriverCardArchive.Text = "Archiv aktivieren"
        ToolTipInfo45.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo45.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo45.ToolTipTextFormatted = "Aktieren oder deaktivieren Sie die Archivierung der Kartendaten in den ausgewählt" & _
    "en Archivpfad."
        ToolTipInfo45.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo45.ToolTipTitle = "Archiv-Pfad"
        Me.uttm_form.SetUltraToolTip(Me.ChkDriverCardArchive, ToolTipInfo45)
        '
        'UltraLabel6
        '
        Appearance44.BackColor = System.Drawing.Color.Transparent
        Appearance44.BackColor2 = System.Drawing.Color.Transparent
        Appearance44.TextHAlignAsString = "Right"
        Appearance44.TextVAlignAsString = "Middle"
        Me.UltraLabel6.Appearance = Appearance44
        Me.UltraLabel6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel6.Location = New System.Drawing.Point(49, 159)
        Me.UltraLabel6.Name = "UltraLabel6"
        Me.UltraLabel6.Size = New System.Drawing.Size(106, 20)
        Me.UltraLabel6.TabIndex = 58
        Me.UltraLabel6.Text = "Archiv Pfad:"
        '
        'BtnSelectArchivePath
        '
        Appearance45.BackColor = System.Drawing.Color.Silver
        Appearance45.BackColor2 = System.Drawing.Color.Silver
        Me.BtnSelectArchivePath.Appearance = Appearance45
        Me.BtnSelectArchivePath.BackColor = System.Drawing.Color.Silver
        Me.BtnSelectArchivePath.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnSelectArchivePath.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnSelectArchivePath.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnSelectArchivePath.Image = CType(resources.GetObject("BtnSelectArchivePath.Image"), Object)
        Me.BtnSelectArchivePath.Location = New System.Drawing.Point(18, 156)
        Me.BtnSelectArchivePath.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnSelectArchivePath.Name = "BtnSelectArchivePath"
        Me.BtnSelectArchivePath.Size = New System.Drawing.Size(26, 26)
        Me.BtnSelectArchivePath.TabIndex = 57
        ToolTipInfo44.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo44.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo44.ToolTipTextFormatted = "Wählen Sie den Archivpfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo44.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo44.ToolTipTitle = "Archiv-Pfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.BtnSelectArchivePath, ToolTipInfo44)
        '
        'TxeDriverCardArchivePath
        '
        Me.TxeDriverCardArchivePath.Location = New System.Drawing.Point(159, 158)
        Me.TxeDriverCardArchivePath.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.TxeDriverCardArchivePath.MaxLength = 50
        Me.TxeDriverCardArchivePath.Name = "TxeDriverCardArchivePath"
        Me.TxeDriverCardArchivePath.Size = New System.Drawing.Size(310, 21)
        Me.TxeDriverCardArchivePath.TabIndex = 56
        ToolTipInfo40.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo40.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo40.ToolTipTextFormatted = "Wählen Sie den Archivpfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo40.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo40.ToolTipTitle = "Archiv-Pfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.TxeDriverCardArchivePath, ToolTipInfo40)
        '
        'LblCardReader
        '
        Appearance54.BackColor = System.Drawing.Color.Transparent
        Appearance54.BackColor2 = System.Drawing.Color.Transparent
        Appearance54.TextHAlignAsString = "Right"
        Appearance54.TextVAlignAsString = "Middle"
        Me.LblCardReader.Appearance = Appearance54
        Me.LblCardReader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.LblCardReader.Location = New System.Drawing.Point(80, 64)
        Me.LblCardReader.Name = "LblCardReader"
        Me.LblCardReader.Size = New System.Drawing.Size(75, 20)
        Me.LblCardReader.TabIndex = 55
        Me.LblCardReader.Text = "Kartenleser:"
        '
        'CbeReaders
        '
        Appearance56.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance56.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance56.TextHAlignAsString = "Left"
        Appearance56.TextVAlignAsString = "Middle"
        Me.CbeReaders.Appearance = Appearance56
        Me.CbeReaders.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.CbeReaders.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.CbeReaders.Location = New System.Drawing.Point(159, 64)
        Me.CbeReaders.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.CbeReaders.Name = "CbeReaders"
        Me.CbeReaders.Size = New System.Drawing.Size(310, 21)
        Me.CbeReaders.TabIndex = 54
        ToolTipInfo17.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo17.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo17.ToolTipTextFormatted = "Änderungen bezüglich dieser Funktion sollten nur nach Rücksprache mit dem Custome" & _
    "r Support der TaltaBex vorgenommen werden.&edsp;"
        ToolTipInfo17.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo17.ToolTipTitle = "Kartenlesegeärt wählen"
        Me.uttm_form.SetUltraToolTip(Me.CbeReaders, ToolTipInfo17)
        '
        'UltraLabel5
        '
        Appearance43.BackColor = System.Drawing.Color.Transparent
        Appearance43.BackColor2 = System.Drawing.Color.Transparent
        Appearance43.TextHAlignAsString = "Right"
        Appearance43.TextVAlignAsString = "Middle"
        Me.UltraLabel5.Appearance = Appearance43
        Me.UltraLabel5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel5.Location = New System.Drawing.Point(80, 111)
        Me.UltraLabel5.Name = "UltraLabel5"
        Me.UltraLabel5.Size = New System.Drawing.Size(75, 20)
        Me.UltraLabel5.TabIndex = 53
        Me.UltraLabel5.Text = "www URL:"
        '
        'TxeCardURL
        '
        Me.TxeCardURL.Location = New System.Drawing.Point(159, 111)
        Me.TxeCardURL.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.TxeCardURL.MaxLength = 100
        Me.TxeCardURL.Name = "TxeCardURL"
        Me.TxeCardURL.Size = New System.Drawing.Size(310, 21)
        Me.TxeCardURL.TabIndex = 52
        ToolTipInfo39.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo39.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo39.ToolTipTextFormatted = "Änderungen bezüglich dieser Funktion sollten nur nach Rücksprache mit dem Custome" & _
    "r Support der TaltaBex vorgenommen werden.&edsp;"
        ToolTipInfo39.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo39.ToolTipTitle = "API-URL DDD Dateien"
        Me.uttm_form.SetUltraToolTip(Me.TxeCardURL, ToolTipInfo39)
        '
        'UltraLabel4
        '
        Appearance51.BackColor = System.Drawing.Color.Transparent
        Appearance51.BackColor2 = System.Drawing.Color.Transparent
        Appearance51.TextHAlignAsString = "Right"
        Appearance51.TextVAlignAsString = "Middle"
        Me.UltraLabel4.Appearance = Appearance51
        Me.UltraLabel4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel4.Location = New System.Drawing.Point(49, 18)
        Me.UltraLabel4.Name = "UltraLabel4"
        Me.UltraLabel4.Size = New System.Drawing.Size(106, 20)
        Me.UltraLabel4.TabIndex = 50
        Me.UltraLabel4.Text = "gewählter Pfad:"
        '
        'UltraPictureBox5
        '
        Appearance52.BackColor = System.Drawing.Color.Silver
        Appearance52.BackColor2 = System.Drawing.Color.Silver
        Me.UltraPictureBox5.Appearance = Appearance52
        Me.UltraPictureBox5.BackColor = System.Drawing.Color.Silver
        Me.UltraPictureBox5.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UltraPictureBox5.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox5.Cursor = System.Windows.Forms.Cursors.Default
        Me.UltraPictureBox5.Image = CType(resources.GetObject("UltraPictureBox5.Image"), Object)
        Me.UltraPictureBox5.Location = New System.Drawing.Point(18, 15)
        Me.UltraPictureBox5.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox5.Name = "UltraPictureBox5"
        Me.UltraPictureBox5.Size = New System.Drawing.Size(26, 26)
        Me.UltraPictureBox5.TabIndex = 49
        ToolTipInfo42.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo42.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo42.ToolTipTextFormatted = "Wählen Sie den Ablagepfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo42.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo42.ToolTipTitle = "Ablagepfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.UltraPictureBox5, ToolTipInfo42)
        '
        'TxtCardReaderPath
        '
        Me.TxtCardReaderPath.Location = New System.Drawing.Point(159, 17)
        Me.TxtCardReaderPath.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.TxtCardReaderPath.MaxLength = 50
        Me.TxtCardReaderPath.Name = "TxtCardReaderPath"
        Me.TxtCardReaderPath.Size = New System.Drawing.Size(310, 21)
        Me.TxtCardReaderPath.TabIndex = 48
        ToolTipInfo43.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo43.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo43.ToolTipTextFormatted = "Wählen Sie den Ablagepfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo43.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo43.ToolTipTitle = "Ablagepfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.TxtCardReaderPath, ToolTipInfo43)
        '
        'UltraPictureBox4
        '
        Appearance53.BackColor = System.Drawing.Color.White
        Appearance53.BackColor2 = System.Drawing.Color.White
        Appearance53.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance53.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.UltraPictureBox4.Appearance = Appearance53
        Me.UltraPictureBox4.BackColor = System.Drawing.Color.White
        Me.UltraPictureBox4.BackColorInternal = System.Drawing.Color.Transparent
        Me.UltraPictureBox4.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox4.Image = CType(resources.GetObject("UltraPictureBox4.Image"), Object)
        Me.UltraPictureBox4.Location = New System.Drawing.Point(314, 191)
        Me.UltraPictureBox4.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox4.Name = "UltraPictureBox4"
        Me.UltraPictureBox4.Size = New System.Drawing.Size(204, 71)
        Me.UltraPictureBox4.TabIndex = 47
        '
        'BtnHochladen
        '
        Appearance55.BackColor = System.Drawing.Color.Silver
        Appearance55.BackColor2 = System.Drawing.Color.Silver
        Appearance55.ForeColor = System.Drawing.Color.White
        Appearance55.ForeColorDisabled = System.Drawing.Color.White
        Me.BtnHochladen.Appearance = Appearance55
        Me.BtnHochladen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.BtnHochladen.ImageList = Me.iml_Form_Small
        Me.BtnHochladen.Location = New System.Drawing.Point(49, 235)
        Me.BtnHochladen.Name = "BtnHochladen"
        Me.BtnHochladen.Size = New System.Drawing.Size(109, 21)
        Me.BtnHochladen.TabIndex = 46
        Me.BtnHochladen.Text = "hochladen"
        Me.BtnHochladen.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        Me.BtnHochladen.Visible = False
        '
        'TpcEDK
        '
        Me.TpcEDK.Controls.Add(Me.ChkEDKGatewayActive)
        Me.TpcEDK.Controls.Add(Me.UltraLabel7)
        Me.TpcEDK.Controls.Add(Me.BtnEDKArchivePath)
        Me.TpcEDK.Controls.Add(Me.TxeEDKArchivePath)
        Me.TpcEDK.Controls.Add(Me.UltraLabel9)
        Me.TpcEDK.Controls.Add(Me.TxeEDKURL)
        Me.TpcEDK.Controls.Add(Me.UltraLabel10)
        Me.TpcEDK.Controls.Add(Me.BtnEDKPath)
        Me.TpcEDK.Controls.Add(Me.TxtEDKPath)
        Me.TpcEDK.Controls.Add(Me.UltraPictureBox8)
        Me.TpcEDK.Controls.Add(Me.UltraButton1)
        Me.TpcEDK.Location = New System.Drawing.Point(1, 22)
        Me.TpcEDK.Name = "TpcEDK"
        Me.TpcEDK.Size = New System.Drawing.Size(542, 269)
        '
        'ChkEDKGatewayActive
        '
        Me.ChkEDKGatewayActive.Location = New System.Drawing.Point(159, 8)
        Me.ChkEDKGatewayActive.Margin = New System.Windows.Forms.Padding(1)
        Me.ChkEDKGatewayActive.Name = "ChkEDKGatewayActive"
        Me.ChkEDKGatewayActive.Size = New System.Drawing.Size(188, 20)
        Me.ChkEDKGatewayActive.TabIndex = 75
        Me.ChkEDKGatewayActive.Text = "Gateway Übertragung aktivieren"
        ToolTipInfo29.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo29.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo29.ToolTipTextFormatted = "Aktieren oder deaktivieren Sie die Übertragung der Kartendaten aus dem Ablageverz" & _
    "eichnis an TaltaBex GmbH."
        ToolTipInfo29.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo29.ToolTipTitle = "API-URL DDD Dateien"
        Me.uttm_form.SetUltraToolTip(Me.ChkEDKGatewayActive, ToolTipInfo29)
        '
        'UltraLabel7
        '
        Appearance57.BackColor = System.Drawing.Color.Transparent
        Appearance57.BackColor2 = System.Drawing.Color.Transparent
        Appearance57.TextHAlignAsString = "Right"
        Appearance57.TextVAlignAsString = "Middle"
        Me.UltraLabel7.Appearance = Appearance57
        Me.UltraLabel7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel7.Location = New System.Drawing.Point(49, 101)
        Me.UltraLabel7.Name = "UltraLabel7"
        Me.UltraLabel7.Size = New System.Drawing.Size(106, 20)
        Me.UltraLabel7.TabIndex = 73
        Me.UltraLabel7.Text = "Archiv Pfad:"
        '
        'BtnEDKArchivePath
        '
        Appearance58.BackColor = System.Drawing.Color.Silver
        Appearance58.BackColor2 = System.Drawing.Color.Silver
        Me.BtnEDKArchivePath.Appearance = Appearance58
        Me.BtnEDKArchivePath.BackColor = System.Drawing.Color.Silver
        Me.BtnEDKArchivePath.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnEDKArchivePath.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnEDKArchivePath.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnEDKArchivePath.Image = CType(resources.GetObject("BtnEDKArchivePath.Image"), Object)
        Me.BtnEDKArchivePath.Location = New System.Drawing.Point(18, 98)
        Me.BtnEDKArchivePath.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnEDKArchivePath.Name = "BtnEDKArchivePath"
        Me.BtnEDKArchivePath.Size = New System.Drawing.Size(26, 26)
        Me.BtnEDKArchivePath.TabIndex = 72
        ToolTipInfo30.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo30.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo30.ToolTipTextFormatted = "Wählen Sie den Archivpfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo30.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo30.ToolTipTitle = "Archiv-Pfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.BtnEDKArchivePath, ToolTipInfo30)
        '
        'TxeEDKArchivePath
        '
        Me.TxeEDKArchivePath.Location = New System.Drawing.Point(159, 100)
        Me.TxeEDKArchivePath.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.TxeEDKArchivePath.MaxLength = 50
        Me.TxeEDKArchivePath.Name = "TxeEDKArchivePath"
        Me.TxeEDKArchivePath.Size = New System.Drawing.Size(310, 21)
        Me.TxeEDKArchivePath.TabIndex = 71
        ToolTipInfo31.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo31.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo31.ToolTipTextFormatted = "Wählen Sie den Archivpfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo31.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo31.ToolTipTitle = "Archiv-Pfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.TxeEDKArchivePath, ToolTipInfo31)
        '
        'UltraLabel9
        '
        Appearance59.BackColor = System.Drawing.Color.Transparent
        Appearance59.BackColor2 = System.Drawing.Color.Transparent
        Appearance59.TextHAlignAsString = "Right"
        Appearance59.TextVAlignAsString = "Middle"
        Me.UltraLabel9.Appearance = Appearance59
        Me.UltraLabel9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel9.Location = New System.Drawing.Point(80, 66)
        Me.UltraLabel9.Name = "UltraLabel9"
        Me.UltraLabel9.Size = New System.Drawing.Size(75, 20)
        Me.UltraLabel9.TabIndex = 68
        Me.UltraLabel9.Text = "www URL:"
        '
        'TxeEDKURL
        '
        Me.TxeEDKURL.Location = New System.Drawing.Point(159, 66)
        Me.TxeEDKURL.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.TxeEDKURL.MaxLength = 100
        Me.TxeEDKURL.Name = "TxeEDKURL"
        Me.TxeEDKURL.Size = New System.Drawing.Size(310, 21)
        Me.TxeEDKURL.TabIndex = 67
        ToolTipInfo36.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo36.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo36.ToolTipTextFormatted = "Änderungen bezüglich dieser Funktion sollten nur nach Rücksprache mit dem Custome" & _
    "r Support der TaltaBex vorgenommen werden.&edsp;"
        ToolTipInfo36.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo36.ToolTipTitle = "API-URL DDD Dateien"
        Me.uttm_form.SetUltraToolTip(Me.TxeEDKURL, ToolTipInfo36)
        '
        'UltraLabel10
        '
        Appearance60.BackColor = System.Drawing.Color.Transparent
        Appearance60.BackColor2 = System.Drawing.Color.Transparent
        Appearance60.TextHAlignAsString = "Right"
        Appearance60.TextVAlignAsString = "Middle"
        Me.UltraLabel10.Appearance = Appearance60
        Me.UltraLabel10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel10.Location = New System.Drawing.Point(49, 33)
        Me.UltraLabel10.Name = "UltraLabel10"
        Me.UltraLabel10.Size = New System.Drawing.Size(106, 20)
        Me.UltraLabel10.TabIndex = 66
        Me.UltraLabel10.Text = "gewählter Pfad:"
        '
        'BtnEDKPath
        '
        Appearance61.BackColor = System.Drawing.Color.Silver
        Appearance61.BackColor2 = System.Drawing.Color.Silver
        Me.BtnEDKPath.Appearance = Appearance61
        Me.BtnEDKPath.BackColor = System.Drawing.Color.Silver
        Me.BtnEDKPath.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnEDKPath.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnEDKPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnEDKPath.Image = CType(resources.GetObject("BtnEDKPath.Image"), Object)
        Me.BtnEDKPath.Location = New System.Drawing.Point(18, 30)
        Me.BtnEDKPath.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnEDKPath.Name = "BtnEDKPath"
        Me.BtnEDKPath.Size = New System.Drawing.Size(26, 26)
        Me.BtnEDKPath.TabIndex = 65
        ToolTipInfo37.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo37.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo37.ToolTipTextFormatted = "Wählen Sie den Ablagepfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo37.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo37.ToolTipTitle = "Ablagepfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.BtnEDKPath, ToolTipInfo37)
        '
        'TxtEDKPath
        '
        Me.TxtEDKPath.Location = New System.Drawing.Point(159, 32)
        Me.TxtEDKPath.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.TxtEDKPath.MaxLength = 50
        Me.TxtEDKPath.Name = "TxtEDKPath"
        Me.TxtEDKPath.Size = New System.Drawing.Size(310, 21)
        Me.TxtEDKPath.TabIndex = 64
        ToolTipInfo38.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        ToolTipInfo38.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        ToolTipInfo38.ToolTipTextFormatted = "Wählen Sie den Ablagepfad für die von der Karte ausgelesenen Dateien aus."
        ToolTipInfo38.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        ToolTipInfo38.ToolTipTitle = "Ablagepfad wählen"
        Me.uttm_form.SetUltraToolTip(Me.TxtEDKPath, ToolTipInfo38)
        '
        'UltraPictureBox8
        '
        Appearance62.BackColor = System.Drawing.Color.White
        Appearance62.BackColor2 = System.Drawing.Color.White
        Appearance62.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance62.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.UltraPictureBox8.Appearance = Appearance62
        Me.UltraPictureBox8.BackColor = System.Drawing.Color.White
        Me.UltraPictureBox8.BackColorInternal = System.Drawing.Color.Transparent
        Me.UltraPictureBox8.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox8.Image = CType(resources.GetObject("UltraPictureBox8.Image"), Object)
        Me.UltraPictureBox8.Location = New System.Drawing.Point(317, 187)
        Me.UltraPictureBox8.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox8.Name = "UltraPictureBox8"
        Me.UltraPictureBox8.Size = New System.Drawing.Size(204, 71)
        Me.UltraPictureBox8.TabIndex = 63
        '
        'UltraButton1
        '
        Appearance63.BackColor = System.Drawing.Color.Silver
        Appearance63.BackColor2 = System.Drawing.Color.Silver
        Appearance63.ForeColor = System.Drawing.Color.White
        Appearance63.ForeColorDisabled = System.Drawing.Color.White
        Me.UltraButton1.Appearance = Appearance63
        Me.UltraButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.UltraButton1.ImageList = Me.iml_Form_Small
        Me.UltraButton1.Location = New System.Drawing.Point(52, 231)
        Me.UltraButton1.Name = "UltraButton1"
        Me.UltraButton1.Size = New System.Drawing.Size(109, 21)
        Me.UltraButton1.TabIndex = 62
        Me.UltraButton1.Text = "hochladen"
        Me.UltraButton1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraButton1.Visible = False
        '
        'utp_system
        '
        Me.utp_system.Controls.Add(Me.upb_convert_path_to_unc)
        Me.utp_system.Controls.Add(Me.upb_reset_user)
        Me.utp_system.Controls.Add(Me.upb_gateway_connectiontest)
        Me.utp_system.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_system.Name = "utp_system"
        Me.utp_system.Size = New System.Drawing.Size(542, 269)
        '
        'upb_convert_path_to_unc
        '
        Appearance64.BackColor = System.Drawing.Color.Silver
        Appearance64.BackColor2 = System.Drawing.Color.Silver
        Appearance64.ForeColor = System.Drawing.Color.White
        Appearance64.ForeColorDisabled = System.Drawing.Color.White
        Me.upb_convert_path_to_unc.Appearance = Appearance64
        Me.upb_convert_path_to_unc.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_convert_path_to_unc.ImageList = Me.iml_Form_Small
        Me.upb_convert_path_to_unc.Location = New System.Drawing.Point(10, 108)
        Me.upb_convert_path_to_unc.Name = "upb_convert_path_to_unc"
        Me.upb_convert_path_to_unc.Size = New System.Drawing.Size(188, 42)
        Me.upb_convert_path_to_unc.TabIndex = 40
        Me.upb_convert_path_to_unc.Text = "Laufwerksbuchstaben -> UNC"
        Me.upb_convert_path_to_unc.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_reset_user
        '
        Appearance65.BackColor = System.Drawing.Color.Silver
        Appearance65.BackColor2 = System.Drawing.Color.Silver
        Appearance65.ForeColor = System.Drawing.Color.White
        Appearance65.ForeColorDisabled = System.Drawing.Color.White
        Me.upb_reset_user.Appearance = Appearance65
        Me.upb_reset_user.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_reset_user.ImageList = Me.iml_Form_Small
        Me.upb_reset_user.Location = New System.Drawing.Point(10, 60)
        Me.upb_reset_user.Name = "upb_reset_user"
        Me.upb_reset_user.Size = New System.Drawing.Size(188, 42)
        Me.upb_reset_user.TabIndex = 39
        Me.upb_reset_user.Text = "Auf Standart zurücksetzen"
        Me.upb_reset_user.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_gateway_connectiontest
        '
        Appearance85.BackColor = System.Drawing.Color.Silver
        Appearance85.BackColor2 = System.Drawing.Color.Silver
        Appearance85.ForeColor = System.Drawing.Color.White
        Appearance85.ForeColorDisabled = System.Drawing.Color.White
        Appearance85.Image = "OK16.png"
        Me.upb_gateway_connectiontest.Appearance = Appearance85
        Me.upb_gateway_connectiontest.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_gateway_connectiontest.ImageList = Me.iml_Form_Small
        Me.upb_gateway_connectiontest.Location = New System.Drawing.Point(10, 12)
        Me.upb_gateway_connectiontest.Name = "upb_gateway_connectiontest"
        Me.upb_gateway_connectiontest.Size = New System.Drawing.Size(188, 42)
        Me.upb_gateway_connectiontest.TabIndex = 38
        Me.upb_gateway_connectiontest.Text = "Verbindung zum Gateway überprüfen"
        Me.upb_gateway_connectiontest.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.upb_test_talnotix)
        Me.UltraTabPageControl1.Controls.Add(Me.ute_key2)
        Me.UltraTabPageControl1.Controls.Add(Me.ute_path)
        Me.UltraTabPageControl1.Controls.Add(Me.uch_devicename)
        Me.UltraTabPageControl1.Controls.Add(Me.uce_file_copy_move)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(542, 269)
        '
        'upb_test_talnotix
        '
        Me.upb_test_talnotix.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button3D
        Me.upb_test_talnotix.ImageList = Me.iml_Form_Small
        Me.upb_test_talnotix.Location = New System.Drawing.Point(344, 12)
        Me.upb_test_talnotix.Name = "upb_test_talnotix"
        Me.upb_test_talnotix.Size = New System.Drawing.Size(188, 42)
        Me.upb_test_talnotix.TabIndex = 42
        Me.upb_test_talnotix.Text = "Teste TALNOTIX-Service"
        '
        'ute_key2
        '
        Me.ute_key2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_key2.Location = New System.Drawing.Point(156, 187)
        Me.ute_key2.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_key2.MaxLength = 500
        Me.ute_key2.Name = "ute_key2"
        Me.ute_key2.Size = New System.Drawing.Size(229, 21)
        Me.ute_key2.TabIndex = 38
        '
        'ute_path
        '
        EditorButton1.Text = "..."
        Me.ute_path.ButtonsRight.Add(EditorButton1)
        Me.ute_path.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_path.Location = New System.Drawing.Point(194, 113)
        Me.ute_path.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_path.Name = "ute_path"
        Me.ute_path.Size = New System.Drawing.Size(75, 21)
        Me.ute_path.TabIndex = 2
        '
        'uch_devicename
        '
        Me.uch_devicename.BackColor = System.Drawing.Color.Transparent
        Me.uch_devicename.BackColorInternal = System.Drawing.Color.Transparent
        Me.uch_devicename.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Button3D
        Me.uch_devicename.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.uch_devicename.Location = New System.Drawing.Point(184, 75)
        Me.uch_devicename.Margin = New System.Windows.Forms.Padding(2)
        Me.uch_devicename.Name = "uch_devicename"
        Me.uch_devicename.Size = New System.Drawing.Size(15, 16)
        Me.uch_devicename.TabIndex = 1
        '
        'uce_file_copy_move
        '
        Me.uce_file_copy_move.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        ValueListItem26.DataValue = "copy"
        ValueListItem27.DataValue = "move"
        ValueListItem28.DataValue = "rename"
        Me.uce_file_copy_move.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem26, ValueListItem27, ValueListItem28})
        Me.uce_file_copy_move.Location = New System.Drawing.Point(184, 33)
        Me.uce_file_copy_move.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_file_copy_move.Name = "uce_file_copy_move"
        Me.uce_file_copy_move.Size = New System.Drawing.Size(108, 21)
        Me.uce_file_copy_move.TabIndex = 0
        '
        'BtnInfo
        '
        Me.BtnInfo.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnInfo.Image = CType(resources.GetObject("BtnInfo.Image"), Object)
        Me.BtnInfo.Location = New System.Drawing.Point(514, 2)
        Me.BtnInfo.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Size = New System.Drawing.Size(26, 26)
        Me.BtnInfo.TabIndex = 45
        '
        'iml_Form_Large
        '
        Me.iml_Form_Large.ImageStream = CType(resources.GetObject("iml_Form_Large.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iml_Form_Large.TransparentColor = System.Drawing.Color.Transparent
        Me.iml_Form_Large.Images.SetKeyName(0, "Question_32.png")
        Me.iml_Form_Large.Images.SetKeyName(1, "einstellung.png")
        Me.iml_Form_Large.Images.SetKeyName(2, "Information.png")
        Me.iml_Form_Large.Images.SetKeyName(3, "schliessen.png")
        Me.iml_Form_Large.Images.SetKeyName(4, "speichern.png")
        Me.iml_Form_Large.Images.SetKeyName(5, "suchen.png")
        '
        'utc_Form
        '
        Appearance79.BackColor = System.Drawing.Color.DarkOrange
        Appearance79.BackColor2 = System.Drawing.Color.DarkOrange
        Appearance79.BorderColor = System.Drawing.Color.DarkOrange
        Appearance79.BorderColor2 = System.Drawing.Color.DarkOrange
        Appearance79.BorderColor3DBase = System.Drawing.Color.DarkOrange
        Appearance79.ForeColor = System.Drawing.Color.White
        Me.utc_Form.ActiveTabAppearance = Appearance79
        Appearance81.BackColor = System.Drawing.Color.White
        Appearance81.BackColor2 = System.Drawing.Color.White
        Me.utc_Form.Appearance = Appearance81
        Me.utc_Form.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_Form.Controls.Add(Me.utpc_Account)
        Me.utc_Form.Controls.Add(Me.utpc_Files)
        Me.utc_Form.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_Form.Controls.Add(Me.utp_system)
        Me.utc_Form.Controls.Add(Me.utp_talnotix_config)
        Me.utc_Form.Controls.Add(Me.TpcKarte)
        Me.utc_Form.Controls.Add(Me.TpcEDK)
        Me.utc_Form.Location = New System.Drawing.Point(11, 80)
        Me.utc_Form.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Form.Name = "utc_Form"
        Appearance78.BackColor = System.Drawing.Color.White
        Appearance78.BorderColor = System.Drawing.Color.DarkOrange
        Appearance78.BorderColor2 = System.Drawing.Color.DarkOrange
        Me.utc_Form.SelectedTabAppearance = Appearance78
        Me.utc_Form.SharedControls.AddRange(New System.Windows.Forms.Control() {Me.BtnInfo})
        Me.utc_Form.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_Form.Size = New System.Drawing.Size(544, 292)
        Me.utc_Form.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2003
        Appearance80.BackColor = System.Drawing.Color.White
        Me.utc_Form.TabHeaderAreaAppearance = Appearance80
        Me.utc_Form.TabIndex = 0
        UltraTab1.TabPage = Me.utpc_Account
        UltraTab1.Text = "Account"
        UltraTab2.TabPage = Me.utpc_Files
        UltraTab2.Text = "Datei-Ausnahmen"
        UltraTab3.TabPage = Me.utp_talnotix_config
        UltraTab3.Text = "TALNOTIX-Konfiguration"
        UltraTab4.TabPage = Me.TpcKarte
        UltraTab4.Text = "DDD Übertragung"
        UltraTab5.TabPage = Me.TpcEDK
        UltraTab5.Text = "EDK Übertragung"
        UltraTab6.TabPage = Me.utp_system
        UltraTab6.Text = "System"
        UltraTab7.TabPage = Me.UltraTabPageControl1
        UltraTab7.Text = "Hidden"
        UltraTab7.Visible = False
        Me.utc_Form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Controls.Add(Me.BtnInfo)
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(542, 269)
        '
        'upa_Form_Top
        '
        Appearance82.BackColor = System.Drawing.Color.White
        Me.upa_Form_Top.Appearance = Appearance82
        '
        'upa_Form_Top.ClientArea
        '
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.BtnClose)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraPictureBox2)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraPictureBox1)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.upb_logo)
        Me.upa_Form_Top.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.upa_Form_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Form_Top.Location = New System.Drawing.Point(0, 0)
        Me.upa_Form_Top.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Top.Name = "upa_Form_Top"
        Me.upa_Form_Top.Size = New System.Drawing.Size(569, 67)
        Me.upa_Form_Top.TabIndex = 21
        '
        'BtnClose
        '
        Appearance83.BackColor = System.Drawing.Color.Red
        Me.BtnClose.Appearance = Appearance83
        Me.BtnClose.BackColor = System.Drawing.Color.Red
        Me.BtnClose.BackColorInternal = System.Drawing.Color.Red
        Me.BtnClose.BorderShadowColor = System.Drawing.Color.Empty
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), Object)
        Me.BtnClose.Location = New System.Drawing.Point(529, 11)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(26, 26)
        Me.BtnClose.TabIndex = 45
        '
        'UltraPictureBox2
        '
        Appearance84.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UltraPictureBox2.Appearance = Appearance84
        Me.UltraPictureBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UltraPictureBox2.BackColorInternal = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.UltraPictureBox2.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox2.Image = CType(resources.GetObject("UltraPictureBox2.Image"), Object)
        Me.UltraPictureBox2.Location = New System.Drawing.Point(499, 11)
        Me.UltraPictureBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox2.Name = "UltraPictureBox2"
        Me.UltraPictureBox2.Size = New System.Drawing.Size(26, 26)
        Me.UltraPictureBox2.TabIndex = 44
        '
        'UltraPictureBox1
        '
        Me.UltraPictureBox1.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox1.Image = CType(resources.GetObject("UltraPictureBox1.Image"), Object)
        Me.UltraPictureBox1.Location = New System.Drawing.Point(141, 1)
        Me.UltraPictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraPictureBox1.Name = "UltraPictureBox1"
        Me.UltraPictureBox1.Size = New System.Drawing.Size(237, 61)
        Me.UltraPictureBox1.TabIndex = 2
        '
        'upb_logo
        '
        Me.upb_logo.BorderShadowColor = System.Drawing.Color.Empty
        Me.upb_logo.Image = CType(resources.GetObject("upb_logo.Image"), Object)
        Me.upb_logo.Location = New System.Drawing.Point(3, 11)
        Me.upb_logo.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_logo.Name = "upb_logo"
        Me.upb_logo.Size = New System.Drawing.Size(127, 88)
        Me.upb_logo.TabIndex = 1
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance66.TextHAlignAsString = "Right"
        Appearance66.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance66
        Me.UltraLabel1.AutoSize = True
        Me.UltraLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel1.Location = New System.Drawing.Point(502, 48)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(53, 14)
        Me.UltraLabel1.TabIndex = 0
        Me.UltraLabel1.Text = "TALNOTIX.NET"
        '
        'upa_Form_Bottom
        '
        Appearance67.BackColor = System.Drawing.Color.White
        Me.upa_Form_Bottom.Appearance = Appearance67
        '
        'upa_Form_Bottom.ClientArea
        '
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_delete)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_new)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_save)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.upb_Abbrechen)
        Me.upa_Form_Bottom.ClientArea.Controls.Add(Me.ul_state)
        Me.upa_Form_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_Form_Bottom.Location = New System.Drawing.Point(0, 373)
        Me.upa_Form_Bottom.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Form_Bottom.Name = "upa_Form_Bottom"
        Me.upa_Form_Bottom.Size = New System.Drawing.Size(569, 43)
        Me.upa_Form_Bottom.TabIndex = 22
        '
        'upb_delete
        '
        Appearance68.BackColor = System.Drawing.Color.Silver
        Appearance68.BackColor2 = System.Drawing.Color.Silver
        Appearance68.ForeColor = System.Drawing.Color.White
        Appearance68.ForeColorDisabled = System.Drawing.Color.White
        Appearance68.Image = "Delete16.png"
        Me.upb_delete.Appearance = Appearance68
        Me.upb_delete.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_delete.ImageList = Me.iml_Form_Small
        Me.upb_delete.Location = New System.Drawing.Point(117, 12)
        Me.upb_delete.Name = "upb_delete"
        Me.upb_delete.Size = New System.Drawing.Size(100, 24)
        Me.upb_delete.TabIndex = 7
        Me.upb_delete.Text = "Löschen"
        Me.upb_delete.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_new
        '
        Appearance69.BackColor = System.Drawing.Color.Silver
        Appearance69.BackColor2 = System.Drawing.Color.Silver
        Appearance69.ForeColor = System.Drawing.Color.White
        Appearance69.ForeColorDisabled = System.Drawing.Color.White
        Appearance69.Image = "Add Green16.png"
        Me.upb_new.Appearance = Appearance69
        Me.upb_new.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_new.ImageList = Me.iml_Form_Small
        Me.upb_new.Location = New System.Drawing.Point(11, 12)
        Me.upb_new.Name = "upb_new"
        Me.upb_new.Size = New System.Drawing.Size(100, 24)
        Me.upb_new.TabIndex = 6
        Me.upb_new.Text = "Neu"
        Me.upb_new.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_save
        '
        Appearance70.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Appearance70.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Appearance70.ForeColor = System.Drawing.Color.White
        Appearance70.ForeColorDisabled = System.Drawing.Color.White
        Appearance70.Image = "speichern.png"
        Me.upb_save.Appearance = Appearance70
        Me.upb_save.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_save.ImageList = Me.iml_Form_Small
        Me.upb_save.Location = New System.Drawing.Point(347, 12)
        Me.upb_save.Name = "upb_save"
        Me.upb_save.Size = New System.Drawing.Size(100, 24)
        Me.upb_save.TabIndex = 4
        Me.upb_save.Text = "Speichern"
        Me.upb_save.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'upb_Abbrechen
        '
        Appearance71.BackColor = System.Drawing.Color.Red
        Appearance71.BackColor2 = System.Drawing.Color.Red
        Appearance71.ForeColor = System.Drawing.Color.White
        Appearance71.ForeColorDisabled = System.Drawing.Color.White
        Appearance71.Image = "schliessen.png"
        Appearance71.ImageHAlign = Infragistics.Win.HAlign.Right
        Me.upb_Abbrechen.Appearance = Appearance71
        Me.upb_Abbrechen.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.upb_Abbrechen.ImageList = Me.iml_Form_Small
        Me.upb_Abbrechen.Location = New System.Drawing.Point(453, 12)
        Me.upb_Abbrechen.Name = "upb_Abbrechen"
        Me.upb_Abbrechen.Size = New System.Drawing.Size(100, 24)
        Me.upb_Abbrechen.TabIndex = 5
        Me.upb_Abbrechen.Text = "&Schließen"
        Me.upb_Abbrechen.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'ul_state
        '
        Appearance72.TextHAlignAsString = "Left"
        Appearance72.TextVAlignAsString = "Middle"
        Me.ul_state.Appearance = Appearance72
        Me.ul_state.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ul_state.Location = New System.Drawing.Point(12, 10)
        Me.ul_state.Name = "ul_state"
        Me.ul_state.Size = New System.Drawing.Size(335, 23)
        Me.ul_state.TabIndex = 8
        '
        'uttm_form
        '
        Me.uttm_form.AutoPopDelay = 10000
        Me.uttm_form.ContainingControl = Me
        Me.uttm_form.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.WindowsVista
        '
        'frm_TALNOTIX_Account
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(569, 416)
        Me.ControlBox = False
        Me.Controls.Add(Me.utc_Form)
        Me.Controls.Add(Me.upa_Form_Bottom)
        Me.Controls.Add(Me.upa_Form_Top)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frm_TALNOTIX_Account"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TALNOTIX.Service.NET"
        Me.utpc_Account.ResumeLayout(False)
        Me.utpc_Account.PerformLayout()
        Me.upa_account_bottom.ClientArea.ResumeLayout(False)
        Me.upa_account_bottom.ClientArea.PerformLayout()
        Me.upa_account_bottom.ResumeLayout(False)
        CType(Me.ucb_emulation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_Emulator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_www_url, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_live_url, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_GPS_Account, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Passwort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_Pfad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utpc_Files.ResumeLayout(False)
        CType(Me.udg_Data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_talnotix_config.ResumeLayout(False)
        Me.utp_talnotix_config.PerformLayout()
        CType(Me.ute_dfm_delimiter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_dfm_start, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_devicefilemove, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_Devicewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_Filewatcher, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utb_maxfilesize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_device_groups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_master_talnotix, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_ignore_nfc_data, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_talnotix_debug, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TpcKarte.ResumeLayout(False)
        Me.TpcKarte.PerformLayout()
        CType(Me.ChkCard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkDriverCardGatewayActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkDriverCardArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxeDriverCardArchivePath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CbeReaders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxeCardURL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCardReaderPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TpcEDK.ResumeLayout(False)
        Me.TpcEDK.PerformLayout()
        CType(Me.ChkEDKGatewayActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxeEDKArchivePath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxeEDKURL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtEDKPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utp_system.ResumeLayout(False)
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl1.PerformLayout()
        CType(Me.ute_key2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_path, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uch_devicename, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uce_file_copy_move, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_Form.ResumeLayout(False)
        Me.UltraTabSharedControlsPage1.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.ResumeLayout(False)
        Me.upa_Form_Top.ClientArea.PerformLayout()
        Me.upa_Form_Top.ResumeLayout(False)
        Me.upa_Form_Bottom.ClientArea.ResumeLayout(False)
        Me.upa_Form_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
