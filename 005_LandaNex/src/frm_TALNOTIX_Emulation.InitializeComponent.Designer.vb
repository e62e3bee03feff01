Partial Class frm_TALNOTIX_Emulation : Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem7 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem8 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem9 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem10 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem11 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem12 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem13 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem14 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem15 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem16 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem17 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem18 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem19 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem20 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem21 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem22 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem23 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem24 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem25 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem26 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem27 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_TALNOTIX_Emulation))
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton2 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton3 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", CType(3, Infragistics.Win.ToolTipImage), "Feldeditor", Infragistics.Win.DefaultableBoolean.[True])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", CType(3, Infragistics.Win.ToolTipImage), "Feldeditor", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", CType(3, Infragistics.Win.ToolTipImage), "Feldeditor", Infragistics.Win.DefaultableBoolean.[True])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", CType(3, Infragistics.Win.ToolTipImage), "Feldeditor", Infragistics.Win.DefaultableBoolean.[True])
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.utp_individual_config = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.AutomaticJobDeleteTime = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.uch_delete_jobs = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ute_Coordinate_Delimiter = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel
        Me.ul_Koordinatenformat = New Infragistics.Win.Misc.UltraLabel
        Me.uce_Koordinatenformat = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.udg_individual_type = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.iml_Form_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.ute_type = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ute_csv_import = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_individual_emulationpicture = New Infragistics.Win.Misc.UltraLabel
        Me.ute_individual_emulationpicture = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ute_individual_emulationname = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_individual_emulationname = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel
        Me.utp_individual_assign = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.upa_texteditor = New Infragistics.Win.Misc.UltraPanel
        Me.rtb_individual_texteditor = New System.Windows.Forms.RichTextBox
        Me.upa_texteditor_button = New Infragistics.Win.Misc.UltraPanel
        Me.upb_texteditor_apply = New Infragistics.Win.Misc.UltraButton
        Me.upa_individual_texteditor = New Infragistics.Win.Misc.UltraPanel
        Me.udg_individual_texteditor = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udg_individual_assign = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.utp_individual_hidden = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel
        Me.uce_individual_taltabex = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.uce_individual_emulation = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.PanTour = New Infragistics.Win.Misc.UltraPanel
        Me.TxeTour = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.PanTourTop = New Infragistics.Win.Misc.UltraPanel
        Me.UltraLabel4 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel
        Me.TxeTourPosition = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraPanel2 = New Infragistics.Win.Misc.UltraPanel
        Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.UltraPanel3 = New Infragistics.Win.Misc.UltraPanel
        Me.TxePositionen = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraPanel4 = New Infragistics.Win.Misc.UltraPanel
        Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel
        Me.utp_data_directory = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugb_db = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_db = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ugb_out = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_out = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ugb_in = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_in = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.utp_data_ftp = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.upa_ftp = New Infragistics.Win.Misc.UltraPanel
        Me.TxtResultMessage = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.BtnDAKOTest = New Infragistics.Win.Misc.UltraButton
        Me.ute_ftp_Version = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_ftp_version = New Infragistics.Win.Misc.UltraLabel
        Me.une_ftp_port = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ute_FTP_Server = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_ftp_password = New Infragistics.Win.Misc.UltraLabel
        Me.ute_ftp_user = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_ftp_user = New Infragistics.Win.Misc.UltraLabel
        Me.ute_ftp_password = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_ftp_port = New Infragistics.Win.Misc.UltraLabel
        Me.ul_ftp_server = New Infragistics.Win.Misc.UltraLabel
        Me.upb_ftp_test = New Infragistics.Win.Misc.UltraButton
        Me.utp_data_order = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.udg_Auftraege = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.utp_data_tour = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.udg_Touren = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.utp_data_datafields = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.udg_translation = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.upa_te_right = New Infragistics.Win.Misc.UltraPanel
        Me.ueb_emulation = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
        Me.upb_emu = New Infragistics.Win.Misc.UltraButton
        Me.upa_te_left = New Infragistics.Win.Misc.UltraPanel
        Me.ueb_te_gps = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
        Me.upb_TaltaBex = New Infragistics.Win.Misc.UltraButton
        Me.upa_Datenfelder_oben = New Infragistics.Win.Misc.UltraPanel
        Me.ul_Table = New Infragistics.Win.Misc.UltraLabel
        Me.uce_Table = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.upb_translator_delete = New Infragistics.Win.Misc.UltraButton
        Me.upb_translator_new = New Infragistics.Win.Misc.UltraButton
        Me.utp_data_protocol = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.upa_protokoll = New Infragistics.Win.Misc.UltraPanel
        Me.ugb_emulation_log = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_Log = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.uce_Protokoll_schreiben = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ugb_emulation_archiv = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_Archiv_Fehler = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.uce_Archiv_bei_Fehler = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ute_Archiv_Erfolg = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.uce_Archiv_bei_Erfolg = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.uce_Protokoll_per_Email = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.utp_other_configuration = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugp_request_interval = New Infragistics.Win.Misc.UltraGroupBox
        Me.ute_Emu_Koordinatenformat_Trennzeichen = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lbl_Emu_Koordinatenformat_Trennzeichen = New Infragistics.Win.Misc.UltraLabel
        Me.lbl_Emu_Koordinatenformat = New Infragistics.Win.Misc.UltraLabel
        Me.uce_Emu_Koordinatenformat = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.une_statuswatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_DefaultStatusWatcherMin = New Infragistics.Win.Misc.UltraLabel
        Me.ul_DefaultStatusWatcher = New Infragistics.Win.Misc.UltraLabel
        Me.ul_fms_watcher_ms = New Infragistics.Win.Misc.UltraLabel
        Me.une_fmswatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_fms_watcher = New Infragistics.Win.Misc.UltraLabel
        Me.une_devicewatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_devicewatcher_ms = New Infragistics.Win.Misc.UltraLabel
        Me.une_statewatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_statewatcher_ms = New Infragistics.Win.Misc.UltraLabel
        Me.une_positionwatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_positionwatcher_ms = New Infragistics.Win.Misc.UltraLabel
        Me.une_filewatcher = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ul_filewatcher_ms = New Infragistics.Win.Misc.UltraLabel
        Me.ul_statewatcher = New Infragistics.Win.Misc.UltraLabel
        Me.ul_devicewatcher = New Infragistics.Win.Misc.UltraLabel
        Me.ul_filewatcher = New Infragistics.Win.Misc.UltraLabel
        Me.ul_positionwatcher = New Infragistics.Win.Misc.UltraLabel
        Me.utp_data_filelist = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.udg_filelist = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.utp_individual = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.utc_individual = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TpcTexte = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TcTexte = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraSplitter5 = New Infragistics.Win.Misc.UltraSplitter
        Me.PanSharedProperties = New Infragistics.Win.Misc.UltraPanel
        Me.LisSharedProperties = New System.Windows.Forms.ListView
        Me.utp_Form_Daten = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.upa_Form_Dock = New Infragistics.Win.Misc.UltraPanel
        Me.utc_Daten = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.utp_data_shared = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.upa_Form_Bottom = New Infragistics.Win.Misc.UltraPanel
        Me.ul_state = New Infragistics.Win.Misc.UltraLabel
        Me.upb_save = New Infragistics.Win.Misc.UltraButton
        Me.upb_cancel = New Infragistics.Win.Misc.UltraButton
        Me.upa_Form_Top = New Infragistics.Win.Misc.UltraPanel
        Me.ufll_emu = New Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel
        Me.uce_emulationsprofil = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ul_emulationsprofil = New Infragistics.Win.Misc.UltraLabel
        Me.uce_version = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ul_version = New Infragistics.Win.Misc.UltraLabel
        Me.upb_Logo = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.ul_Emulator = New Infragistics.Win.Misc.UltraLabel
        Me.utp_Form_Versteckt = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugret_Device = New Infragistics.Win.UltraWinGrid.UltraGridRowEditTemplate
        Me.uce_Devices = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ul_typ3 = New Infragistics.Win.Misc.UltraLabel
        Me.ute_typ3 = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.ute_typ2 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_typ2 = New Infragistics.Win.Misc.UltraLabel
        Me.uce_emulation = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.uce_gps_unit = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.uce_gps_fms = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ute_typ = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ul_typ = New Infragistics.Win.Misc.UltraLabel
        Me.uce_gps = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ute_emu = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ute_gps = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblSAP = New Infragistics.Win.Misc.UltraLabel
        Me.lblTaltaBex = New Infragistics.Win.Misc.UltraLabel
        Me.upb_translation_save = New Infragistics.Win.Misc.UltraButton
        Me.upb_translation_abort = New Infragistics.Win.Misc.UltraButton
        Me.utc_Form = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.utp_Form_Shared = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.fbd_Verzeichnis = New System.Windows.Forms.FolderBrowserDialog
        Me.uttm_form = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.utp_individual_config.SuspendLayout()
        CType(Me.AutomaticJobDeleteTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uch_delete_jobs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Coordinate_Delimiter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Koordinatenformat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udg_individual_type, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_type, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_csv_import, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_individual_emulationpicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_individual_emulationname, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_individual_assign.SuspendLayout()
        Me.upa_texteditor.ClientArea.SuspendLayout()
        Me.upa_texteditor.SuspendLayout()
        Me.upa_texteditor_button.ClientArea.SuspendLayout()
        Me.upa_texteditor_button.SuspendLayout()
        Me.upa_individual_texteditor.ClientArea.SuspendLayout()
        Me.upa_individual_texteditor.SuspendLayout()
        CType(Me.udg_individual_texteditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udg_individual_assign, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_individual_hidden.SuspendLayout()
        CType(Me.uce_individual_taltabex, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_individual_emulation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.PanTour.ClientArea.SuspendLayout()
        Me.PanTour.SuspendLayout()
        CType(Me.TxeTour, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanTourTop.ClientArea.SuspendLayout()
        Me.PanTourTop.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        CType(Me.TxeTourPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel2.ClientArea.SuspendLayout()
        Me.UltraPanel2.SuspendLayout()
        Me.UltraTabPageControl4.SuspendLayout()
        Me.UltraPanel3.ClientArea.SuspendLayout()
        Me.UltraPanel3.SuspendLayout()
        CType(Me.TxePositionen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel4.ClientArea.SuspendLayout()
        Me.UltraPanel4.SuspendLayout()
        Me.utp_data_directory.SuspendLayout()
        CType(Me.ugb_db, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugb_db.SuspendLayout()
        CType(Me.ute_db, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ugb_out, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugb_out.SuspendLayout()
        CType(Me.ute_out, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ugb_in, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugb_in.SuspendLayout()
        CType(Me.ute_in, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_ftp.SuspendLayout()
        Me.upa_ftp.ClientArea.SuspendLayout()
        Me.upa_ftp.SuspendLayout()
        CType(Me.TxtResultMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_ftp_Version, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_ftp_port, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_FTP_Server, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_ftp_user, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_ftp_password, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_order.SuspendLayout()
        CType(Me.udg_Auftraege, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_tour.SuspendLayout()
        CType(Me.udg_Touren, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_datafields.SuspendLayout()
        CType(Me.udg_translation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_te_right.ClientArea.SuspendLayout()
        Me.upa_te_right.SuspendLayout()
        CType(Me.ueb_emulation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_te_left.ClientArea.SuspendLayout()
        Me.upa_te_left.SuspendLayout()
        CType(Me.ueb_te_gps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_Datenfelder_oben.ClientArea.SuspendLayout()
        Me.upa_Datenfelder_oben.SuspendLayout()
        CType(Me.uce_Table, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_protocol.SuspendLayout()
        Me.upa_protokoll.ClientArea.SuspendLayout()
        Me.upa_protokoll.SuspendLayout()
        CType(Me.ugb_emulation_log, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugb_emulation_log.SuspendLayout()
        CType(Me.ute_Log, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Protokoll_schreiben, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ugb_emulation_archiv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugb_emulation_archiv.SuspendLayout()
        CType(Me.ute_Archiv_Fehler, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Archiv_bei_Fehler, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_Archiv_Erfolg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Archiv_bei_Erfolg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Protokoll_per_Email, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_other_configuration.SuspendLayout()
        CType(Me.ugp_request_interval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugp_request_interval.SuspendLayout()
        CType(Me.ute_Emu_Koordinatenformat_Trennzeichen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_Emu_Koordinatenformat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_statuswatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_fmswatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_devicewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_statewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_positionwatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.une_filewatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_data_filelist.SuspendLayout()
        CType(Me.udg_filelist, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_individual.SuspendLayout()
        CType(Me.utc_individual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_individual.SuspendLayout()
        Me.TpcTexte.SuspendLayout()
        CType(Me.TcTexte, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TcTexte.SuspendLayout()
        Me.UltraTabSharedControlsPage2.SuspendLayout()
        Me.PanSharedProperties.ClientArea.SuspendLayout()
        Me.PanSharedProperties.SuspendLayout()
        Me.utp_Form_Daten.SuspendLayout()
        Me.upa_Form_Dock.ClientArea.SuspendLayout()
        Me.upa_Form_Dock.SuspendLayout()
        CType(Me.utc_Daten, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Daten.SuspendLayout()
        Me.upa_Form_Bottom.ClientArea.SuspendLayout()
        Me.upa_Form_Bottom.SuspendLayout()
        Me.upa_Form_Top.ClientArea.SuspendLayout()
        Me.upa_Form_Top.SuspendLayout()
        CType(Me.uce_emulationsprofil, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_version, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utp_Form_Versteckt.SuspendLayout()
        CType(Me.ugret_Device, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugret_Device.SuspendLayout()
        CType(Me.uce_Devices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_typ3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_typ2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_emulation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_gps_unit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_gps_fms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_typ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uce_gps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_emu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_gps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utc_Form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_Form.SuspendLayout()
        Me.SuspendLayout()
        '
        'utp_individual_config
        '
        Me.utp_individual_config.Controls.Add(Me.AutomaticJobDeleteTime)
        Me.utp_individual_config.Controls.Add(Me.uch_delete_jobs)
        Me.utp_individual_config.Controls.Add(Me.ute_Coordinate_Delimiter)
        Me.utp_individual_config.Controls.Add(Me.UltraLabel5)
        Me.utp_individual_config.Controls.Add(Me.ul_Koordinatenformat)
        Me.utp_individual_config.Controls.Add(Me.uce_Koordinatenformat)
        Me.utp_individual_config.Controls.Add(Me.udg_individual_type)
        Me.utp_individual_config.Controls.Add(Me.ute_type)
        Me.utp_individual_config.Controls.Add(Me.ute_csv_import)
        Me.utp_individual_config.Controls.Add(Me.ul_individual_emulationpicture)
        Me.utp_individual_config.Controls.Add(Me.ute_individual_emulationpicture)
        Me.utp_individual_config.Controls.Add(Me.ute_individual_emulationname)
        Me.utp_individual_config.Controls.Add(Me.ul_individual_emulationname)
        Me.utp_individual_config.Controls.Add(Me.UltraLabel3)
        Me.utp_individual_config.Location = New System.Drawing.Point(1, 22)
        Me.utp_individual_config.Name = "utp_individual_config"
        Me.utp_individual_config.Size = New System.Drawing.Size(978, 268)
        '
        'AutomaticJobDeleteTime
        '
        Me.AutomaticJobDeleteTime.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.AutomaticJobDeleteTime.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        ValueListItem1.DataValue = 1
        ValueListItem1.DisplayText = "01:00"
        ValueListItem2.DataValue = 2
        ValueListItem2.DisplayText = "02:00"
        ValueListItem3.DataValue = 3
        ValueListItem3.DisplayText = "03:00"
        ValueListItem4.DataValue = 4
        ValueListItem4.DisplayText = "04:00"
        ValueListItem5.DataValue = 5
        ValueListItem5.DisplayText = "05:00"
        ValueListItem6.DataValue = 6
        ValueListItem6.DisplayText = "06:00"
        ValueListItem7.DataValue = 7
        ValueListItem7.DisplayText = "07:00"
        ValueListItem8.DataValue = 8
        ValueListItem8.DisplayText = "08:00"
        ValueListItem9.DataValue = 9
        ValueListItem9.DisplayText = "09:00"
        ValueListItem10.DataValue = 10
        ValueListItem10.DisplayText = "10:00"
        ValueListItem11.DataValue = 11
        ValueListItem11.DisplayText = "11:00"
        ValueListItem12.DataValue = 12
        ValueListItem12.DisplayText = "12:00"
        ValueListItem13.DataValue = 13
        ValueListItem13.DisplayText = "13:00"
        ValueListItem14.DataValue = 14
        ValueListItem14.DisplayText = "14:00"
        ValueListItem15.DataValue = 15
        ValueListItem15.DisplayText = "15:00"
        ValueListItem16.DataValue = 16
        ValueListItem16.DisplayText = "16:00"
        ValueListItem17.DataValue = 17
        ValueListItem17.DisplayText = "17:00"
        ValueListItem18.DataValue = 18
        ValueListItem18.DisplayText = "18:00"
        ValueListItem19.DataValue = 19
        ValueListItem19.DisplayText = "19:00"
        ValueListItem20.DataValue = 20
        ValueListItem20.DisplayText = "20:00"
        ValueListItem21.DataValue = 21
        ValueListItem21.DisplayText = "21:00"
        ValueListItem22.DataValue = 22
        ValueListItem22.DisplayText = "22:00"
        ValueListItem23.DataValue = 23
        ValueListItem23.DisplayText = "23:00"
        Me.AutomaticJobDeleteTime.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4, ValueListItem5, ValueListItem6, ValueListItem7, ValueListItem8, ValueListItem9, ValueListItem10, ValueListItem11, ValueListItem12, ValueListItem13, ValueListItem14, ValueListItem15, ValueListItem16, ValueListItem17, ValueListItem18, ValueListItem19, ValueListItem20, ValueListItem21, ValueListItem22, ValueListItem23})
        Me.AutomaticJobDeleteTime.LimitToList = True
        Me.AutomaticJobDeleteTime.Location = New System.Drawing.Point(297, 214)
        Me.AutomaticJobDeleteTime.Margin = New System.Windows.Forms.Padding(1)
        Me.AutomaticJobDeleteTime.Name = "AutomaticJobDeleteTime"
        Me.AutomaticJobDeleteTime.Size = New System.Drawing.Size(75, 21)
        Me.AutomaticJobDeleteTime.TabIndex = 20
        Me.AutomaticJobDeleteTime.Text = "22:00"
        '
        'uch_delete_jobs
        '
        Me.uch_delete_jobs.BackColor = System.Drawing.Color.Transparent
        Me.uch_delete_jobs.BackColorInternal = System.Drawing.Color.Transparent
        Me.uch_delete_jobs.Location = New System.Drawing.Point(115, 216)
        Me.uch_delete_jobs.Margin = New System.Windows.Forms.Padding(1)
        Me.uch_delete_jobs.Name = "uch_delete_jobs"
        Me.uch_delete_jobs.Size = New System.Drawing.Size(180, 20)
        Me.uch_delete_jobs.TabIndex = 19
        Me.uch_delete_jobs.Text = "alle Aufgaben löschen um"
        '
        'ute_Coordinate_Delimiter
        '
        Me.ute_Coordinate_Delimiter.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Coordinate_Delimiter.Location = New System.Drawing.Point(761, 42)
        Me.ute_Coordinate_Delimiter.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Coordinate_Delimiter.MaxLength = 1
        Me.ute_Coordinate_Delimiter.Name = "ute_Coordinate_Delimiter"
        Me.ute_Coordinate_Delimiter.Size = New System.Drawing.Size(54, 21)
        Me.ute_Coordinate_Delimiter.TabIndex = 18
        '
        'UltraLabel5
        '
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.TextHAlignAsString = "Right"
        Appearance1.TextVAlignAsString = "Middle"
        Me.UltraLabel5.Appearance = Appearance1
        Me.UltraLabel5.Location = New System.Drawing.Point(602, 42)
        Me.UltraLabel5.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel5.Name = "UltraLabel5"
        Me.UltraLabel5.Size = New System.Drawing.Size(155, 21)
        Me.UltraLabel5.TabIndex = 17
        Me.UltraLabel5.Text = "Koordinaten Trennzeichen:"
        '
        'ul_Koordinatenformat
        '
        Appearance5.BackColor = System.Drawing.Color.Transparent
        Appearance5.TextHAlignAsString = "Right"
        Appearance5.TextVAlignAsString = "Middle"
        Me.ul_Koordinatenformat.Appearance = Appearance5
        Me.ul_Koordinatenformat.Location = New System.Drawing.Point(655, 20)
        Me.ul_Koordinatenformat.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_Koordinatenformat.Name = "ul_Koordinatenformat"
        Me.ul_Koordinatenformat.Size = New System.Drawing.Size(102, 21)
        Me.ul_Koordinatenformat.TabIndex = 16
        Me.ul_Koordinatenformat.Text = "Koordinatenformat:"
        '
        'uce_Koordinatenformat
        '
        Me.uce_Koordinatenformat.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        ValueListItem24.DataValue = "0"
        ValueListItem24.DisplayText = "ohne"
        ValueListItem25.DataValue = "1"
        ValueListItem25.DisplayText = "Dezimalgrad"
        ValueListItem26.DataValue = "2"
        ValueListItem26.DisplayText = "Grad Dezimalminuten"
        ValueListItem27.DataValue = "3"
        ValueListItem27.DisplayText = "Grad Minuten Sekunden"
        Me.uce_Koordinatenformat.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem24, ValueListItem25, ValueListItem26, ValueListItem27})
        Me.uce_Koordinatenformat.Location = New System.Drawing.Point(761, 20)
        Me.uce_Koordinatenformat.Name = "uce_Koordinatenformat"
        Me.uce_Koordinatenformat.Size = New System.Drawing.Size(144, 21)
        Me.uce_Koordinatenformat.TabIndex = 15
        '
        'udg_individual_type
        '
        Me.udg_individual_type.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.udg_individual_type.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_individual_type.ImageList = Me.iml_Form_Small
        Me.udg_individual_type.Location = New System.Drawing.Point(115, 78)
        Me.udg_individual_type.Margin = New System.Windows.Forms.Padding(1)
        Me.udg_individual_type.Name = "udg_individual_type"
        Me.udg_individual_type.Size = New System.Drawing.Size(790, 122)
        Me.udg_individual_type.TabIndex = 12
        Me.udg_individual_type.Text = "UltraGrid1"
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
        Me.iml_Form_Small.Images.SetKeyName(6, "Arrow Left_32.png")
        Me.iml_Form_Small.Images.SetKeyName(7, "Arrow Right_32.png")
        Me.iml_Form_Small.Images.SetKeyName(8, "Write_32.png")
        '
        'ute_type
        '
        Appearance3.Image = "Write_32.png"
        EditorButton1.Appearance = Appearance3
        EditorButton1.ButtonStyle = CType(15, Infragistics.Win.UIElementButtonStyle)
        EditorButton1.Text = "Edit"
        Me.ute_type.ButtonsRight.Add(EditorButton1)
        Me.ute_type.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_type.ImageList = Me.iml_Form_Small
        Me.ute_type.Location = New System.Drawing.Point(604, 148)
        Me.ute_type.Name = "ute_type"
        Me.ute_type.Size = New System.Drawing.Size(168, 21)
        Me.ute_type.TabIndex = 14
        Me.ute_type.TabStop = False
        '
        'ute_csv_import
        '
        Appearance4.Image = "Search16.png"
        EditorButton2.Appearance = Appearance4
        EditorButton2.ButtonStyle = CType(15, Infragistics.Win.UIElementButtonStyle)
        EditorButton2.Text = "Suchen"
        Me.ute_csv_import.ButtonsRight.Add(EditorButton2)
        Me.ute_csv_import.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_csv_import.ImageList = Me.iml_Form_Small
        Me.ute_csv_import.Location = New System.Drawing.Point(403, 109)
        Me.ute_csv_import.Name = "ute_csv_import"
        Me.ute_csv_import.Size = New System.Drawing.Size(168, 21)
        Me.ute_csv_import.TabIndex = 13
        Me.ute_csv_import.TabStop = False
        '
        'ul_individual_emulationpicture
        '
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.TextHAlignAsString = "Right"
        Appearance2.TextVAlignAsString = "Middle"
        Me.ul_individual_emulationpicture.Appearance = Appearance2
        Me.ul_individual_emulationpicture.Location = New System.Drawing.Point(11, 43)
        Me.ul_individual_emulationpicture.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_individual_emulationpicture.Name = "ul_individual_emulationpicture"
        Me.ul_individual_emulationpicture.Size = New System.Drawing.Size(102, 21)
        Me.ul_individual_emulationpicture.TabIndex = 11
        Me.ul_individual_emulationpicture.Text = "Emulationsbild:"
        '
        'ute_individual_emulationpicture
        '
        Me.ute_individual_emulationpicture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance9.Image = "Search16.png"
        EditorButton3.Appearance = Appearance9
        EditorButton3.ButtonStyle = CType(15, Infragistics.Win.UIElementButtonStyle)
        EditorButton3.Text = "Suchen"
        Me.ute_individual_emulationpicture.ButtonsRight.Add(EditorButton3)
        Me.ute_individual_emulationpicture.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_individual_emulationpicture.ImageList = Me.iml_Form_Small
        Me.ute_individual_emulationpicture.Location = New System.Drawing.Point(115, 43)
        Me.ute_individual_emulationpicture.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_individual_emulationpicture.Name = "ute_individual_emulationpicture"
        Me.ute_individual_emulationpicture.Size = New System.Drawing.Size(485, 21)
        Me.ute_individual_emulationpicture.TabIndex = 10
        '
        'ute_individual_emulationname
        '
        Me.ute_individual_emulationname.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_individual_emulationname.Location = New System.Drawing.Point(115, 20)
        Me.ute_individual_emulationname.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_individual_emulationname.Name = "ute_individual_emulationname"
        Me.ute_individual_emulationname.Size = New System.Drawing.Size(227, 21)
        Me.ute_individual_emulationname.TabIndex = 9
        '
        'ul_individual_emulationname
        '
        Appearance10.BackColor = System.Drawing.Color.Transparent
        Appearance10.TextHAlignAsString = "Right"
        Appearance10.TextVAlignAsString = "Middle"
        Me.ul_individual_emulationname.Appearance = Appearance10
        Me.ul_individual_emulationname.Location = New System.Drawing.Point(11, 20)
        Me.ul_individual_emulationname.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_individual_emulationname.Name = "ul_individual_emulationname"
        Me.ul_individual_emulationname.Size = New System.Drawing.Size(102, 21)
        Me.ul_individual_emulationname.TabIndex = 8
        Me.ul_individual_emulationname.Text = "Emulationsname:"
        '
        'UltraLabel3
        '
        Appearance11.BackColor = System.Drawing.Color.Transparent
        Appearance11.TextHAlignAsString = "Right"
        Appearance11.TextVAlignAsString = "Middle"
        Me.UltraLabel3.Appearance = Appearance11
        Me.UltraLabel3.Location = New System.Drawing.Point(11, 78)
        Me.UltraLabel3.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(102, 19)
        Me.UltraLabel3.TabIndex = 7
        Me.UltraLabel3.Text = "Emulationstyp:"
        '
        'utp_individual_assign
        '
        Me.utp_individual_assign.Controls.Add(Me.upa_texteditor)
        Me.utp_individual_assign.Controls.Add(Me.upa_individual_texteditor)
        Me.utp_individual_assign.Controls.Add(Me.udg_individual_assign)
        Me.utp_individual_assign.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_individual_assign.Name = "utp_individual_assign"
        Me.utp_individual_assign.Size = New System.Drawing.Size(978, 268)
        UltraToolTipInfo5.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolTipInfo5.ToolTipImage = CType(3, Infragistics.Win.ToolTipImage)
        UltraToolTipInfo5.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo5.ToolTipTextFormatted")
        UltraToolTipInfo5.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        UltraToolTipInfo5.ToolTipTitle = "Feldeditor"
        Me.uttm_form.SetUltraToolTip(Me.utp_individual_assign, UltraToolTipInfo5)
        '
        'upa_texteditor
        '
        '
        'upa_texteditor.ClientArea
        '
        Me.upa_texteditor.ClientArea.Controls.Add(Me.rtb_individual_texteditor)
        Me.upa_texteditor.ClientArea.Controls.Add(Me.upa_texteditor_button)
        Me.upa_texteditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upa_texteditor.Location = New System.Drawing.Point(350, 0)
        Me.upa_texteditor.Name = "upa_texteditor"
        Me.upa_texteditor.Size = New System.Drawing.Size(428, 268)
        Me.upa_texteditor.TabIndex = 4
        '
        'rtb_individual_texteditor
        '
        Me.rtb_individual_texteditor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtb_individual_texteditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtb_individual_texteditor.Location = New System.Drawing.Point(0, 32)
        Me.rtb_individual_texteditor.Name = "rtb_individual_texteditor"
        Me.rtb_individual_texteditor.Size = New System.Drawing.Size(428, 236)
        Me.rtb_individual_texteditor.TabIndex = 3
        Me.rtb_individual_texteditor.Text = ""
        UltraToolTipInfo2.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolTipInfo2.ToolTipImage = CType(3, Infragistics.Win.ToolTipImage)
        UltraToolTipInfo2.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo2.ToolTipTextFormatted")
        UltraToolTipInfo2.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        UltraToolTipInfo2.ToolTipTitle = "Feldeditor"
        Me.uttm_form.SetUltraToolTip(Me.rtb_individual_texteditor, UltraToolTipInfo2)
        '
        'upa_texteditor_button
        '
        '
        'upa_texteditor_button.ClientArea
        '
        Me.upa_texteditor_button.ClientArea.Controls.Add(Me.upb_texteditor_apply)
        Me.upa_texteditor_button.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_texteditor_button.Location = New System.Drawing.Point(0, 0)
        Me.upa_texteditor_button.Name = "upa_texteditor_button"
        Me.upa_texteditor_button.Size = New System.Drawing.Size(428, 32)
        Me.upa_texteditor_button.TabIndex = 4
        '
        'upb_texteditor_apply
        '
        Appearance6.Image = "Arrow Left_32.png"
        Me.upb_texteditor_apply.Appearance = Appearance6
        Me.upb_texteditor_apply.ButtonStyle = CType(27, Infragistics.Win.UIElementButtonStyle)
        Me.upb_texteditor_apply.Dock = System.Windows.Forms.DockStyle.Left
        Me.upb_texteditor_apply.ImageList = Me.iml_Form_Small
        Me.upb_texteditor_apply.Location = New System.Drawing.Point(0, 0)
        Me.upb_texteditor_apply.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_texteditor_apply.Name = "upb_texteditor_apply"
        Me.upb_texteditor_apply.Size = New System.Drawing.Size(118, 32)
        Me.upb_texteditor_apply.TabIndex = 1
        Me.upb_texteditor_apply.Text = "Übernehmen"
        '
        'upa_individual_texteditor
        '
        '
        'upa_individual_texteditor.ClientArea
        '
        Me.upa_individual_texteditor.ClientArea.Controls.Add(Me.udg_individual_texteditor)
        Me.upa_individual_texteditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.upa_individual_texteditor.Location = New System.Drawing.Point(778, 0)
        Me.upa_individual_texteditor.Name = "upa_individual_texteditor"
        Me.upa_individual_texteditor.Size = New System.Drawing.Size(200, 268)
        Me.upa_individual_texteditor.TabIndex = 1
        '
        'udg_individual_texteditor
        '
        Me.udg_individual_texteditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_individual_texteditor.Location = New System.Drawing.Point(0, 0)
        Me.udg_individual_texteditor.Name = "udg_individual_texteditor"
        Me.udg_individual_texteditor.Size = New System.Drawing.Size(200, 268)
        Me.udg_individual_texteditor.TabIndex = 0
        UltraToolTipInfo3.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolTipInfo3.ToolTipImage = CType(3, Infragistics.Win.ToolTipImage)
        UltraToolTipInfo3.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo3.ToolTipTextFormatted")
        UltraToolTipInfo3.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        UltraToolTipInfo3.ToolTipTitle = "Feldeditor"
        Me.uttm_form.SetUltraToolTip(Me.udg_individual_texteditor, UltraToolTipInfo3)
        '
        'udg_individual_assign
        '
        Me.udg_individual_assign.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_individual_assign.Dock = System.Windows.Forms.DockStyle.Left
        Me.udg_individual_assign.Location = New System.Drawing.Point(0, 0)
        Me.udg_individual_assign.Name = "udg_individual_assign"
        Me.udg_individual_assign.Size = New System.Drawing.Size(350, 268)
        Me.udg_individual_assign.TabIndex = 0
        UltraToolTipInfo4.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolTipInfo4.ToolTipImage = CType(3, Infragistics.Win.ToolTipImage)
        UltraToolTipInfo4.ToolTipTextFormatted = resources.GetString("UltraToolTipInfo4.ToolTipTextFormatted")
        UltraToolTipInfo4.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        UltraToolTipInfo4.ToolTipTitle = "Feldeditor"
        Me.uttm_form.SetUltraToolTip(Me.udg_individual_assign, UltraToolTipInfo4)
        '
        'utp_individual_hidden
        '
        Me.utp_individual_hidden.Controls.Add(Me.UltraLabel2)
        Me.utp_individual_hidden.Controls.Add(Me.UltraLabel1)
        Me.utp_individual_hidden.Controls.Add(Me.uce_individual_taltabex)
        Me.utp_individual_hidden.Controls.Add(Me.uce_individual_emulation)
        Me.utp_individual_hidden.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_individual_hidden.Name = "utp_individual_hidden"
        Me.utp_individual_hidden.Size = New System.Drawing.Size(978, 268)
        '
        'UltraLabel2
        '
        Appearance7.TextVAlignAsString = "Middle"
        Me.UltraLabel2.Appearance = Appearance7
        Me.UltraLabel2.Location = New System.Drawing.Point(9, 41)
        Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(138, 21)
        Me.UltraLabel2.TabIndex = 3
        Me.UltraLabel2.Text = "uce_individual_taltabex:"
        '
        'UltraLabel1
        '
        Appearance8.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance8
        Me.UltraLabel1.Location = New System.Drawing.Point(9, 14)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(138, 21)
        Me.UltraLabel1.TabIndex = 2
        Me.UltraLabel1.Text = "uce_individual_emulation:"
        '
        'uce_individual_taltabex
        '
        Me.uce_individual_taltabex.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.uce_individual_taltabex.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.uce_individual_taltabex.LimitToList = True
        Me.uce_individual_taltabex.Location = New System.Drawing.Point(151, 41)
        Me.uce_individual_taltabex.Name = "uce_individual_taltabex"
        Me.uce_individual_taltabex.Size = New System.Drawing.Size(144, 21)
        Me.uce_individual_taltabex.TabIndex = 1
        '
        'uce_individual_emulation
        '
        Me.uce_individual_emulation.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.uce_individual_emulation.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.uce_individual_emulation.LimitToList = True
        Me.uce_individual_emulation.Location = New System.Drawing.Point(151, 14)
        Me.uce_individual_emulation.Name = "uce_individual_emulation"
        Me.uce_individual_emulation.Size = New System.Drawing.Size(144, 21)
        Me.uce_individual_emulation.TabIndex = 0
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.PanTour)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(976, 268)
        '
        'PanTour
        '
        '
        'PanTour.ClientArea
        '
        Me.PanTour.ClientArea.Controls.Add(Me.TxeTour)
        Me.PanTour.ClientArea.Controls.Add(Me.PanTourTop)
        Me.PanTour.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanTour.Location = New System.Drawing.Point(0, 0)
        Me.PanTour.Name = "PanTour"
        Me.PanTour.Size = New System.Drawing.Size(976, 268)
        Me.PanTour.TabIndex = 6
        '
        'TxeTour
        '
        Me.TxeTour.AcceptsReturn = True
        Me.TxeTour.AcceptsTab = True
        Me.TxeTour.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxeTour.Location = New System.Drawing.Point(0, 30)
        Me.TxeTour.Multiline = True
        Me.TxeTour.Name = "TxeTour"
        Me.TxeTour.Scrollbars = System.Windows.Forms.ScrollBars.Both
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub
End Class
