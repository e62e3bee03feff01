Partial Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim ueb_te_gps_Group1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim ueb_te_gps_Item2 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim ueb_te_gps_Group3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim ueb_te_gps_Item3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim ueb_te_gps_Item4 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim ueb_te_gps_Group5 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim ueb_te_gps_Item5 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim ueb_te_gps_Item6 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim ueb_te_gps_Group6 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim ueb_te_gps_Item7 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
        Dim UltraLabel7_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim upb_translator_delete_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim upb_translator_new_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance_Emulation_SearchLog As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance_Emulation_SearchFehler As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim EditorButton2 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton
        Dim Appearance_Emulation_SearchErfolg As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel71_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel72_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim UltraLabel71_appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel17_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_fms_watcher_ms_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel69_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_devicewatcher_ms_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_statewatcher_ms_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_positionwatcher_ms_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ul_filewatcher_ms_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel66_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel67_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel64_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraLabel65_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim TcTexte_ActiveTabAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TcTexte_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TcTexte_TabHeaderAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim utc_Daten_ActiveTabAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim utc_Daten_appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim utc_Daten_TabHeaderAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        '
        'ueb_te_gps_Item2
        '
        ueb_te_gps_Item2.Key = "GPSAccount"
        ueb_te_gps_Item2.Text = "GPSAccount"
        '
        'ueb_te_gps_Group1
        '
        ueb_te_gps_Group1.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {ueb_te_gps_Item2})
        ueb_te_gps_Group1.Text = "Benutzerprofil"
        '
        'ueb_te_gps_Item3
        '
        ueb_te_gps_Item3.Text = "Fahrzeugliste"
        '
        'ueb_te_gps_Item4
        '
        ueb_te_gps_Item4.Text = "Position"
        '
        'ueb_te_gps_Group3
        '
        ueb_te_gps_Group3.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {ueb_te_gps_Item3, ueb_te_gps_Item4})
        ueb_te_gps_Group3.Text = "Ortung und Status"
        '
        'ueb_te_gps_Item5
        '
        ueb_te_gps_Item5.Text = "Auftrag senden GPX"
        '
        'ueb_te_gps_Item6
        '
        ueb_te_gps_Item6.Text = "Status abfragen"
        '
        'ueb_te_gps_Group5
        '
        ueb_te_gps_Group5.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {ueb_te_gps_Item5, ueb_te_gps_Item6})
        ueb_te_gps_Group5.Text = "Aufträge"
        '
        'ueb_te_gps_Item7
        '
        ueb_te_gps_Item7.Text = "Tourenliste senden"
        '
        'ueb_te_gps_Group6
        '
        ueb_te_gps_Group6.Items.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem() {ueb_te_gps_Item7})
        ueb_te_gps_Group6.Text = "Touren"
        '
        'ueb_te_gps
        '
        Me.ueb_te_gps.Groups.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup() {ueb_te_gps_Group1, ueb_te_gps_Group3, ueb_te_gps_Group5, ueb_te_gps_Group6})
        Me.ueb_te_gps.Location = New System.Drawing.Point(0, 24)
        Me.ueb_te_gps.Margin = New System.Windows.Forms.Padding(2)
        Me.ueb_te_gps.Name = "ueb_te_gps"
        Me.ueb_te_gps.Size = New System.Drawing.Size(150, 241)
        Me.ueb_te_gps.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.Listbar
        Me.ueb_te_gps.TabIndex = 0
        Me.ueb_te_gps.ViewStyle = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle.Office2003
        '
        'upb_TaltaBex
        '
        Me.upb_TaltaBex.Dock = System.Windows.Forms.DockStyle.Top
        Me.upb_TaltaBex.Enabled = False
        Me.upb_TaltaBex.Location = New System.Drawing.Point(0, 0)
        Me.upb_TaltaBex.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_TaltaBex.Name = "upb_TaltaBex"
        Me.upb_TaltaBex.Size = New System.Drawing.Size(150, 24)
        Me.upb_TaltaBex.TabIndex = 1
        Me.upb_TaltaBex.Text = "API TaltaBex"
        '
        'upa_Datenfelder_oben.ClientArea
        '
        Me.upa_Datenfelder_oben.ClientArea.Controls.Add(Me.ul_Table)
        Me.upa_Datenfelder_oben.ClientArea.Controls.Add(Me.uce_Table)
        Me.upa_Datenfelder_oben.ClientArea.Controls.Add(Me.upb_translator_delete)
        Me.upa_Datenfelder_oben.ClientArea.Controls.Add(Me.upb_translator_new)
        Me.upa_Datenfelder_oben.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_Datenfelder_oben.Location = New System.Drawing.Point(0, 0)
        Me.upa_Datenfelder_oben.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_Datenfelder_oben.Name = "upa_Datenfelder_oben"
        Me.upa_Datenfelder_oben.Size = New System.Drawing.Size(980, 26)
        Me.upa_Datenfelder_oben.TabIndex = 3
        '
        'ul_Table
        '
        UltraLabel7_appearance.TextHAlignAsString = "Right"
        UltraLabel7_appearance.TextVAlignAsString = "Middle"
        Me.ul_Table.Appearance = UltraLabel7_appearance
        Me.ul_Table.Location = New System.Drawing.Point(259, 3)
        Me.ul_Table.Margin = New System.Windows.Forms.Padding(2)
        Me.ul_Table.Name = "ul_Table"
        Me.ul_Table.Size = New System.Drawing.Size(62, 19)
        Me.ul_Table.TabIndex = 5
        Me.ul_Table.Text = "Table:"
        '
        'uce_Table
        '
        Me.uce_Table.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.uce_Table.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.uce_Table.Location = New System.Drawing.Point(325, 2)
        Me.uce_Table.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Table.Name = "uce_Table"
        Me.uce_Table.Size = New System.Drawing.Size(108, 21)
        Me.uce_Table.TabIndex = 4
        '
        'upb_translator_delete
        '
        upb_translator_delete_Appearance.Image = "Delete16.png"
        Me.upb_translator_delete.Appearance = upb_translator_delete_Appearance
        Me.upb_translator_delete.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.upb_translator_delete.Dock = System.Windows.Forms.DockStyle.Left
        Me.upb_translator_delete.ImageList = Me.iml_Form_Small
        Me.upb_translator_delete.Location = New System.Drawing.Point(118, 0)
        Me.upb_translator_delete.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_translator_delete.Name = "upb_translator_delete"
        Me.upb_translator_delete.Size = New System.Drawing.Size(118, 26)
        Me.upb_translator_delete.TabIndex = 3
        Me.upb_translator_delete.Text = "&Löschen"
        '
        'upb_translator_new
        '
        upb_translator_new_Appearance.Image = "Add Green16.png"
        Me.upb_translator_new.Appearance = upb_translator_new_Appearance
        Me.upb_translator_new.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.upb_translator_new.Dock = System.Windows.Forms.DockStyle.Left
        Me.upb_translator_new.ImageList = Me.iml_Form_Small
        Me.upb_translator_new.Location = New System.Drawing.Point(0, 0)
        Me.upb_translator_new.Margin = New System.Windows.Forms.Padding(2)
        Me.upb_translator_new.Name = "upb_translator_new"
        Me.upb_translator_new.Size = New System.Drawing.Size(118, 26)
        Me.upb_translator_new.TabIndex = 2
        Me.upb_translator_new.Text = "&Neu"
        '
        'utp_data_protocol
        '
        Me.utp_data_protocol.Controls.Add(Me.upa_protokoll)
        Me.utp_data_protocol.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_protocol.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_data_protocol.Name = "utp_data_protocol"
        Me.utp_data_protocol.Size = New System.Drawing.Size(980, 291)
        '
        'upa_protokoll.ClientArea
        '
        Me.upa_protokoll.ClientArea.Controls.Add(Me.ugb_emulation_log)
        Me.upa_protokoll.ClientArea.Controls.Add(Me.ugb_emulation_archiv)
        Me.upa_protokoll.ClientArea.Controls.Add(Me.uce_Protokoll_per_Email)
        Me.upa_protokoll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upa_protokoll.Location = New System.Drawing.Point(0, 0)
        Me.upa_protokoll.Margin = New System.Windows.Forms.Padding(2)
        Me.upa_protokoll.Name = "upa_protokoll"
        Me.upa_protokoll.Size = New System.Drawing.Size(980, 291)
        Me.upa_protokoll.TabIndex = 9
        '
        'ugb_emulation_log
        '
        Me.ugb_emulation_log.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugb_emulation_log.Controls.Add(Me.ute_Log)
        Me.ugb_emulation_log.Controls.Add(Me.uce_Protokoll_schreiben)
        Me.ugb_emulation_log.Location = New System.Drawing.Point(8, 10)
        Me.ugb_emulation_log.Margin = New System.Windows.Forms.Padding(2)
        Me.ugb_emulation_log.Name = "ugb_emulation_log"
        Me.ugb_emulation_log.Size = New System.Drawing.Size(964, 84)
        Me.ugb_emulation_log.TabIndex = 7
        Me.ugb_emulation_log.Text = "Emulation Log Verzeichnis:"
        '
        'ute_Log
        '
        Me.ute_Log.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance_Emulation_SearchLog.Image = "Search16.png"
        EditorButton.Appearance = Appearance_Emulation_SearchLog
        EditorButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        EditorButton.Text = "Suchen"
        Me.ute_Log.ButtonsRight.Add(EditorButton)
        Me.ute_Log.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Log.ImageList = Me.iml_Form_Small
        Me.ute_Log.Location = New System.Drawing.Point(11, 44)
        Me.ute_Log.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_Log.Name = "ute_Log"
        Me.ute_Log.Size = New System.Drawing.Size(938, 21)
        Me.ute_Log.TabIndex = 1
        '
        'uce_Protokoll_schreiben
        '
        Me.uce_Protokoll_schreiben.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.uce_Protokoll_schreiben.Location = New System.Drawing.Point(11, 23)
        Me.uce_Protokoll_schreiben.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Protokoll_schreiben.Name = "uce_Protokoll_schreiben"
        Me.uce_Protokoll_schreiben.Size = New System.Drawing.Size(230, 16)
        Me.uce_Protokoll_schreiben.TabIndex = 0
        Me.uce_Protokoll_schreiben.Text = "Protokoll schreiben"
        '
        'ugb_emulation_archiv
        '
        Me.ugb_emulation_archiv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugb_emulation_archiv.Controls.Add(Me.ute_Archiv_Fehler)
        Me.ugb_emulation_archiv.Controls.Add(Me.uce_Archiv_bei_Fehler)
        Me.ugb_emulation_archiv.Controls.Add(Me.ute_Archiv_Erfolg)
        Me.ugb_emulation_archiv.Controls.Add(Me.uce_Archiv_bei_Erfolg)
        Me.ugb_emulation_archiv.Location = New System.Drawing.Point(8, 99)
        Me.ugb_emulation_archiv.Margin = New System.Windows.Forms.Padding(2)
        Me.ugb_emulation_archiv.Name = "ugb_emulation_archiv"
        Me.ugb_emulation_archiv.Size = New System.Drawing.Size(964, 141)
        Me.ugb_emulation_archiv.TabIndex = 8
        Me.ugb_emulation_archiv.Text = "Emulation Archiv Verzeichnisse:"
        '
        'ute_Archiv_Fehler
        '
        Me.ute_Archiv_Fehler.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance_Emulation_SearchFehler.Image = "Search16.png"
        EditorButton1.Appearance = Appearance_Emulation_SearchFehler
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        EditorButton1.Text = "Suchen"
        Me.ute_Archiv_Fehler.ButtonsRight.Add(EditorButton1)
        Me.ute_Archiv_Fehler.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Archiv_Fehler.ImageList = Me.iml_Form_Small
        Me.ute_Archiv_Fehler.Location = New System.Drawing.Point(11, 98)
        Me.ute_Archiv_Fehler.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_Archiv_Fehler.Name = "ute_Archiv_Fehler"
        Me.ute_Archiv_Fehler.Size = New System.Drawing.Size(938, 21)
        Me.ute_Archiv_Fehler.TabIndex = 3
        '
        'uce_Archiv_bei_Fehler
        '
        Me.uce_Archiv_bei_Fehler.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.uce_Archiv_bei_Fehler.Location = New System.Drawing.Point(11, 76)
        Me.uce_Archiv_bei_Fehler.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Archiv_bei_Fehler.Name = "uce_Archiv_bei_Fehler"
        Me.uce_Archiv_bei_Fehler.Size = New System.Drawing.Size(230, 16)
        Me.uce_Archiv_bei_Fehler.TabIndex = 2
        Me.uce_Archiv_bei_Fehler.Text = "bei Fehler"
        '
        'ute_Archiv_Erfolg
        '
        Me.ute_Archiv_Erfolg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance_Emulation_SearchErfolg.Image = "Search16.png"
        EditorButton2.Appearance = Appearance_Emulation_SearchErfolg
        EditorButton2.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        EditorButton2.Text = "Suchen"
        Me.ute_Archiv_Erfolg.ButtonsRight.Add(EditorButton2)
        Me.ute_Archiv_Erfolg.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Archiv_Erfolg.ImageList = Me.iml_Form_Small
        Me.ute_Archiv_Erfolg.Location = New System.Drawing.Point(11, 44)
        Me.ute_Archiv_Erfolg.Margin = New System.Windows.Forms.Padding(2)
        Me.ute_Archiv_Erfolg.Name = "ute_Archiv_Erfolg"
        Me.ute_Archiv_Erfolg.Size = New System.Drawing.Size(938, 21)
        Me.ute_Archiv_Erfolg.TabIndex = 1
        '
        'uce_Archiv_bei_Erfolg
        '
        Me.uce_Archiv_bei_Erfolg.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.uce_Archiv_bei_Erfolg.Location = New System.Drawing.Point(11, 23)
        Me.uce_Archiv_bei_Erfolg.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Archiv_bei_Erfolg.Name = "uce_Archiv_bei_Erfolg"
        Me.uce_Archiv_bei_Erfolg.Size = New System.Drawing.Size(230, 16)
        Me.uce_Archiv_bei_Erfolg.TabIndex = 0
        Me.uce_Archiv_bei_Erfolg.Text = "bei Erfolg"
        '
        'uce_Protokoll_per_Email
        '
        Me.uce_Protokoll_per_Email.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2013Button
        Me.uce_Protokoll_per_Email.Enabled = False
        Me.uce_Protokoll_per_Email.Location = New System.Drawing.Point(8, 306)
        Me.uce_Protokoll_per_Email.Margin = New System.Windows.Forms.Padding(2)
        Me.uce_Protokoll_per_Email.Name = "uce_Protokoll_per_Email"
        Me.uce_Protokoll_per_Email.Size = New System.Drawing.Size(230, 16)
        Me.uce_Protokoll_per_Email.TabIndex = 6
        Me.uce_Protokoll_per_Email.Text = "Protokoll per E-Mail"
        Me.uce_Protokoll_per_Email.Visible = False
        '
        'utp_other_configuration
        '
        Me.utp_other_configuration.Controls.Add(Me.ugp_request_interval)
        Me.utp_other_configuration.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_other_configuration.Name = "utp_other_configuration"
        Me.utp_other_configuration.Size = New System.Drawing.Size(980, 291)
        '
        'ugp_request_interval
        '
        Me.ugp_request_interval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugp_request_interval.Controls.Add(Me.ute_Emu_Koordinatenformat_Trennzeichen)
        Me.ugp_request_interval.Controls.Add(Me.lbl_Emu_Koordinatenformat_Trennzeichen)
        Me.ugp_request_interval.Controls.Add(Me.lbl_Emu_Koordinatenformat)
        Me.ugp_request_interval.Controls.Add(Me.uce_Emu_Koordinatenformat)
        Me.ugp_request_interval.Controls.Add(Me.une_statuswatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_DefaultStatusWatcherMin)
        Me.ugp_request_interval.Controls.Add(Me.ul_DefaultStatusWatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_fms_watcher_ms)
        Me.ugp_request_interval.Controls.Add(Me.une_fmswatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_fms_watcher)
        Me.ugp_request_interval.Controls.Add(Me.une_devicewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_devicewatcher_ms)
        Me.ugp_request_interval.Controls.Add(Me.une_statewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_statewatcher_ms)
        Me.ugp_request_interval.Controls.Add(Me.une_positionwatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_positionwatcher_ms)
        Me.ugp_request_interval.Controls.Add(Me.une_filewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_filewatcher_ms)
        Me.ugp_request_interval.Controls.Add(Me.ul_statewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_devicewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_filewatcher)
        Me.ugp_request_interval.Controls.Add(Me.ul_positionwatcher)
        Me.ugp_request_interval.Location = New System.Drawing.Point(7, 7)
        Me.ugp_request_interval.Margin = New System.Windows.Forms.Padding(2)
        Me.ugp_request_interval.Name = "ugp_request_interval"
        Me.ugp_request_interval.Size = New System.Drawing.Size(847, 282)
        Me.ugp_request_interval.TabIndex = 7
        Me.ugp_request_interval.Text = "Abfrageintervall: "
        '
        'ute_Emu_Koordinatenformat_Trennzeichen
        '
        Me.ute_Emu_Koordinatenformat_Trennzeichen.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.ute_Emu_Koordinatenformat_Trennzeichen.Location = New System.Drawing.Point(126, 216)
        Me.ute_Emu_Koordinatenformat_Trennzeichen.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_Emu_Koordinatenformat_Trennzeichen.MaxLength = 1
        Me.ute_Emu_Koordinatenformat_Trennzeichen.Name = "ute_Emu_Koordinatenformat_Trennzeichen"
        Me.ute_Emu_Koordinatenformat_Trennzeichen.Size = New System.Drawing.Size(54, 21)
        Me.ute_Emu_Koordinatenformat_Trennzeichen.TabIndex = 26
        '
        'lbl_Emu_Koordinatenformat_Trennzeichen
        '
        UltraLabel71_appearance.BackColor = System.Drawing.Color.Transparent
        UltraLabel71_appearance.TextHAlignAsString = "Right"
        UltraLabel71_appearance.TextVAlignAsString = "Middle"
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Appearance = UltraLabel71_appearance
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Location = New System.Drawing.Point(3, 216)
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Margin = New System.Windows.Forms.Padding(1)
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Name = "lbl_Emu_Koordinatenformat_Trennzeichen"
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Size = New System.Drawing.Size(121, 21)
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.TabIndex = 25
        Me.lbl_Emu_Koordinatenformat_Trennzeichen.Text = "Koord. Trennzeichen:"
        '
        'lbl_Emu_Koordinatenformat
        '
        UltraLabel72_appearance.BackColor = System.Drawing.Color.Transparent
        UltraLabel72_appearance.TextHAlignAsString = "Right"
        UltraLabel72_appearance.TextVAlignAsString = "Middle"
        Me.lbl_Emu_Koordinatenformat.Appearance = UltraLabel72_appearance
        Me.lbl_Emu_Koordinatenformat.Location = New System.Drawing.Point(22, 194)
        Me.lbl_Emu_Koordinatenformat.Margin = New System.Windows.Forms.Padding(1)
        Me.lbl_Emu_Koordinatenformat.Name = "lbl_Emu_Koordinatenformat"
        Me.lbl_Emu_Koordinatenformat.Size = New System.Drawing.Size(102, 21)
        Me.lbl_Emu_Koordinatenformat.TabIndex = 24
        Me.lbl_Emu_Koordinatenformat.Text = "Koordinatenformat:"
        '
        'uce_Emu_Koordinatenformat
        '
        Me.uce_Emu_Koordinatenformat.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        ValueListItem1.DataValue = "0"
        ValueListItem1.DisplayText = "ohne"
        ValueListItem2.DataValue = "1"
        ValueListItem2.DisplayText = "Dezimalgrad"
        ValueListItem3.DataValue = "2"
        ValueListItem3.DisplayText = "Grad Dezimalminuten"
        ValueListItem4.DataValue = "3"
        ValueListItem4.DisplayText = "Grad Minuten Sekunden"
        Me.uce_Emu_Koordinatenformat.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4})
        Me.uce_Emu_Koordinatenformat.Location = New System.Drawing.Point(126, 194)
        Me.uce_Emu_Koordinatenformat.Name = "uce_Emu_Koordinatenformat"
        Me.uce_Emu_Koordinatenformat.Size = New System.Drawing.Size(144, 21)
        Me.uce_Emu_Koordinatenformat.TabIndex = 23
        '
        'une_statuswatcher
        '
        Me.une_statuswatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_statuswatcher.Location = New System.Drawing.Point(126, 147)
        Me.une_statuswatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_statuswatcher.MaskInput = "nnnnnnnnn"
        Me.une_statuswatcher.Name = "une_statuswatcher"
        Me.une_statuswatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_statuswatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_statuswatcher.TabIndex = 22
        '
        'ul_DefaultStatusWatcherMin
        '
        UltraLabel71_appearance1.TextVAlignAsString = "Middle"
        Me.ul_DefaultStatusWatcherMin.Appearance = UltraLabel71_appearance1
        Me.ul_DefaultStatusWatcherMin.Location = New System.Drawing.Point(228, 147)
        Me.ul_DefaultStatusWatcherMin.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_DefaultStatusWatcherMin.Name = "ul_DefaultStatusWatcherMin"
        Me.ul_DefaultStatusWatcherMin.Size = New System.Drawing.Size(131, 21)
        Me.ul_DefaultStatusWatcherMin.TabIndex = 21
        Me.ul_DefaultStatusWatcherMin.Text = "in Minuten (0 = inaktiv)"
        '
        'ul_DefaultStatusWatcher
        '
        UltraLabel17_appearance.TextHAlignAsString = "Right"
        UltraLabel17_appearance.TextVAlignAsString = "Middle"
        Me.ul_DefaultStatusWatcher.Appearance = UltraLabel17_appearance
        Me.ul_DefaultStatusWatcher.Location = New System.Drawing.Point(4, 147)
        Me.ul_DefaultStatusWatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_DefaultStatusWatcher.Name = "ul_DefaultStatusWatcher"
        Me.ul_DefaultStatusWatcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_DefaultStatusWatcher.TabIndex = 20
        Me.ul_DefaultStatusWatcher.Text = "DefaultStatusWatcher:"
        '
        'ul_fms_watcher_ms
        '
        ul_fms_watcher_ms_appearance.TextVAlignAsString = "Middle"
        Me.ul_fms_watcher_ms.Appearance = ul_fms_watcher_ms_appearance
        Me.ul_fms_watcher_ms.Location = New System.Drawing.Point(228, 109)
        Me.ul_fms_watcher_ms.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_fms_watcher_ms.Name = "ul_fms_watcher_ms"
        Me.ul_fms_watcher_ms.Size = New System.Drawing.Size(190, 21)
        Me.ul_fms_watcher_ms.TabIndex = 19
        Me.ul_fms_watcher_ms.Text = "in Minuten (0 = inaktiv)"
        '
        'une_fmswatcher
        '
        Me.une_fmswatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_fmswatcher.Location = New System.Drawing.Point(126, 109)
        Me.une_fmswatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_fmswatcher.MaskInput = "nnnnnnnnn"
        Me.une_fmswatcher.Name = "une_fmswatcher"
        Me.une_fmswatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_fmswatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_fmswatcher.TabIndex = 18
        '
        'ul_fms_watcher
        '
        UltraLabel69_appearance.TextHAlignAsString = "Right"
        UltraLabel69_appearance.TextVAlignAsString = "Middle"
        Me.ul_fms_watcher.Appearance = UltraLabel69_appearance
        Me.ul_fms_watcher.Location = New System.Drawing.Point(4, 109)
        Me.ul_fms_watcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_fms_watcher.Name = "ul_fms_watcher"
        Me.ul_fms_watcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_fms_watcher.TabIndex = 17
        Me.ul_fms_watcher.Text = "FMSWatcher:"
        '
        'une_devicewatcher
        '
        Me.une_devicewatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_devicewatcher.Location = New System.Drawing.Point(126, 86)
        Me.une_devicewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_devicewatcher.MaskInput = "nnnnnnnnn"
        Me.une_devicewatcher.Name = "une_devicewatcher"
        Me.une_devicewatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_devicewatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_devicewatcher.TabIndex = 16
        '
        'ul_devicewatcher_ms
        '
        ul_devicewatcher_ms_appearance.TextVAlignAsString = "Middle"
        Me.ul_devicewatcher_ms.Appearance = ul_devicewatcher_ms_appearance
        Me.ul_devicewatcher_ms.Location = New System.Drawing.Point(228, 86)
        Me.ul_devicewatcher_ms.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_devicewatcher_ms.Name = "ul_devicewatcher_ms"
        Me.ul_devicewatcher_ms.Size = New System.Drawing.Size(21, 21)
        Me.ul_devicewatcher_ms.TabIndex = 15
        Me.ul_devicewatcher_ms.Text = "ms"
        '
        'une_statewatcher
        '
        Me.une_statewatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_statewatcher.Location = New System.Drawing.Point(126, 63)
        Me.une_statewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_statewatcher.MaskInput = "nnnnnnnnn"
        Me.une_statewatcher.Name = "une_statewatcher"
        Me.une_statewatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_statewatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_statewatcher.TabIndex = 14
        '
        'ul_statewatcher_ms
        '
        ul_statewatcher_ms_appearance.TextVAlignAsString = "Middle"
        Me.ul_statewatcher_ms.Appearance = ul_statewatcher_ms_appearance
        Me.ul_statewatcher_ms.Location = New System.Drawing.Point(228, 63)
        Me.ul_statewatcher_ms.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_statewatcher_ms.Name = "ul_statewatcher_ms"
        Me.ul_statewatcher_ms.Size = New System.Drawing.Size(21, 21)
        Me.ul_statewatcher_ms.TabIndex = 13
        Me.ul_statewatcher_ms.Text = "ms"
        '
        'une_positionwatcher
        '
        Me.une_positionwatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_positionwatcher.Location = New System.Drawing.Point(126, 40)
        Me.une_positionwatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_positionwatcher.MaskInput = "nnnnnnnnn"
        Me.une_positionwatcher.Name = "une_positionwatcher"
        Me.une_positionwatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_positionwatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_positionwatcher.TabIndex = 12
        '
        'ul_positionwatcher_ms
        '
        ul_positionwatcher_ms_appearance.TextVAlignAsString = "Middle"
        Me.ul_positionwatcher_ms.Appearance = ul_positionwatcher_ms_appearance
        Me.ul_positionwatcher_ms.Location = New System.Drawing.Point(228, 40)
        Me.ul_positionwatcher_ms.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_positionwatcher_ms.Name = "ul_positionwatcher_ms"
        Me.ul_positionwatcher_ms.Size = New System.Drawing.Size(21, 21)
        Me.ul_positionwatcher_ms.TabIndex = 11
        Me.ul_positionwatcher_ms.Text = "ms"
        '
        'une_filewatcher
        '
        Me.une_filewatcher.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.une_filewatcher.Location = New System.Drawing.Point(126, 17)
        Me.une_filewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.une_filewatcher.MaskInput = "nnnnnnnnn"
        Me.une_filewatcher.Name = "une_filewatcher"
        Me.une_filewatcher.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.une_filewatcher.Size = New System.Drawing.Size(100, 21)
        Me.une_filewatcher.TabIndex = 10
        '
        'ul_filewatcher_ms
        '
        ul_filewatcher_ms_appearance.TextVAlignAsString = "Middle"
        Me.ul_filewatcher_ms.Appearance = ul_filewatcher_ms_appearance
        Me.ul_filewatcher_ms.Location = New System.Drawing.Point(228, 17)
        Me.ul_filewatcher_ms.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_filewatcher_ms.Name = "ul_filewatcher_ms"
        Me.ul_filewatcher_ms.Size = New System.Drawing.Size(21, 21)
        Me.ul_filewatcher_ms.TabIndex = 9
        Me.ul_filewatcher_ms.Text = "ms"
        '
        'ul_statewatcher
        '
        UltraLabel66_appearance.TextHAlignAsString = "Right"
        UltraLabel66_appearance.TextVAlignAsString = "Middle"
        Me.ul_statewatcher.Appearance = UltraLabel66_appearance
        Me.ul_statewatcher.Location = New System.Drawing.Point(4, 63)
        Me.ul_statewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_statewatcher.Name = "ul_statewatcher"
        Me.ul_statewatcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_statewatcher.TabIndex = 7
        Me.ul_statewatcher.Text = "StateWatcher:"
        '
        'ul_devicewatcher
        '
        UltraLabel67_appearance.TextHAlignAsString = "Right"
        UltraLabel67_appearance.TextVAlignAsString = "Middle"
        Me.ul_devicewatcher.Appearance = UltraLabel67_appearance
        Me.ul_devicewatcher.Location = New System.Drawing.Point(4, 86)
        Me.ul_devicewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_devicewatcher.Name = "ul_devicewatcher"
        Me.ul_devicewatcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_devicewatcher.TabIndex = 8
        Me.ul_devicewatcher.Text = "DeviceWatcher:"
        '
        'ul_filewatcher
        '
        UltraLabel64_appearance.TextHAlignAsString = "Right"
        UltraLabel64_appearance.TextVAlignAsString = "Middle"
        Me.ul_filewatcher.Appearance = UltraLabel64_appearance
        Me.ul_filewatcher.Location = New System.Drawing.Point(4, 17)
        Me.ul_filewatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_filewatcher.Name = "ul_filewatcher"
        Me.ul_filewatcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_filewatcher.TabIndex = 5
        Me.ul_filewatcher.Text = "FileWatcher:"
        '
        'ul_positionwatcher
        '
        UltraLabel65_appearance.TextHAlignAsString = "Right"
        UltraLabel65_appearance.TextVAlignAsString = "Middle"
        Me.ul_positionwatcher.Appearance = UltraLabel65_appearance
        Me.ul_positionwatcher.Location = New System.Drawing.Point(4, 40)
        Me.ul_positionwatcher.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_positionwatcher.Name = "ul_positionwatcher"
        Me.ul_positionwatcher.Size = New System.Drawing.Size(120, 21)
        Me.ul_positionwatcher.TabIndex = 6
        Me.ul_positionwatcher.Text = "PositionWatcher:"
        '
        'utp_data_filelist
        '
        Me.utp_data_filelist.Controls.Add(Me.udg_filelist)
        Me.utp_data_filelist.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_data_filelist.Name = "utp_data_filelist"
        Me.utp_data_filelist.Size = New System.Drawing.Size(980, 291)
        '
        'udg_filelist
        '
        Me.udg_filelist.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_filelist.Location = New System.Drawing.Point(0, 0)
        Me.udg_filelist.Name = "udg_filelist"
        Me.udg_filelist.Size = New System.Drawing.Size(980, 291)
        Me.udg_filelist.TabIndex = 0
        '
        'utp_individual
        '
        Me.utp_individual.Controls.Add(Me.utc_individual)
        Me.utp_individual.Location = New System.Drawing.Point(-10000, -10000)
        Me.utp_individual.Name = "utp_individual"
        Me.utp_individual.Size = New System.Drawing.Size(980, 291)
        '
        'utc_individual
        '
        Me.utc_individual.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_individual.Controls.Add(Me.utp_individual_assign)
        Me.utc_individual.Controls.Add(Me.utp_individual_hidden)
        Me.utc_individual.Controls.Add(Me.utp_individual_config)
        Me.utc_individual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_individual.Location = New System.Drawing.Point(0, 0)
        Me.utc_individual.Name = "utc_individual"
        Me.utc_individual.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_individual.Size = New System.Drawing.Size(980, 291)
        Me.utc_individual.TabIndex = 0
        UltraTab1.TabPage = Me.utp_individual_config
        UltraTab1.Text = "Einstellungen"
        UltraTab2.TabPage = Me.utp_individual_assign
        UltraTab2.Text = "Feldeditor"
        UltraTab3.TabPage = Me.utp_individual_hidden
        UltraTab3.Text = "Hidden"
        UltraTab3.Visible = False
        Me.utc_individual.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        Me.utc_individual.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(978, 268)
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(980, 291)
        '
        'TpcTexte
        '
        Me.TpcTexte.Controls.Add(Me.TcTexte)
        Me.TpcTexte.Location = New System.Drawing.Point(2, 21)
        Me.TpcTexte.Name = "TpcTexte"
        Me.TpcTexte.Size = New System.Drawing.Size(980, 291)
        '
        'TcTexte
        '
        TcTexte_ActiveTabAppearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        TcTexte_ActiveTabAppearance.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TcTexte.ActiveTabAppearance = TcTexte_ActiveTabAppearance
        TcTexte_appearance.BackColor = System.Drawing.Color.White
        TcTexte_appearance.BackColor2 = System.Drawing.Color.White
        Me.TcTexte.Appearance = TcTexte_appearance
        Me.TcTexte.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.TcTexte.Controls.Add(Me.UltraTabPageControl3)
        Me.TcTexte.Controls.Add(Me.UltraTabPageControl4)
        Me.TcTexte.Controls.Add(Me.UltraTabPageControl2)
        Me.TcTexte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TcTexte.Location = New System.Drawing.Point(0, 0)
        Me.TcTexte.Name = "TcTexte"
        Me.TcTexte.SharedControls.AddRange(New System.Windows.Forms.Control() {Me.UltraSplitter5, Me.PanSharedProperties})
        Me.TcTexte.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.TcTexte.Size = New System.Drawing.Size(980, 291)
        Me.TcTexte.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Excel
        TcTexte_TabHeaderAreaAppearance.BackColor = System.Drawing.Color.Silver
        Me.TcTexte.TabHeaderAreaAppearance = TcTexte_TabHeaderAreaAppearance
        Me.TcTexte.TabIndex = 0
        UltraTab4.TabPage = Me.UltraTabPageControl3
        UltraTab4.Text = "Tour"
        UltraTab5.TabPage = Me.UltraTabPageControl2
        UltraTab5.Text = "Station"
        UltraTab6.TabPage = Me.UltraTabPageControl4
        UltraTab6.Text = "Auftrag"
        Me.TcTexte.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab4, UltraTab5, UltraTab6})
        Me.TcTexte.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Controls.Add(Me.UltraSplitter5)
        Me.UltraTabSharedControlsPage2.Controls.Add(Me.PanSharedProperties)
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(976, 268)
        '
        'UltraSplitter5
        '
        Me.UltraSplitter5.BackColor = System.Drawing.Color.White
        Me.UltraSplitter5.Dock = System.Windows.Forms.DockStyle.Right
        Me.UltraSplitter5.Location = New System.Drawing.Point(738, 0)
        Me.UltraSplitter5.Name = "UltraSplitter5"
        Me.UltraSplitter5.RestoreExtent = 200
        Me.UltraSplitter5.Size = New System.Drawing.Size(6, 268)
        Me.UltraSplitter5.TabIndex = 2
        '
        'PanSharedProperties.ClientArea
        '
        Me.PanSharedProperties.ClientArea.Controls.Add(Me.LisSharedProperties)
        Me.PanSharedProperties.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanSharedProperties.Location = New System.Drawing.Point(744, 0)
        Me.PanSharedProperties.Name = "PanSharedProperties"
        Me.PanSharedProperties.Size = New System.Drawing.Size(232, 268)
        Me.PanSharedProperties.TabIndex = 1
        '
        'LisSharedProperties
        '
        Me.LisSharedProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LisSharedProperties.HideSelection = False
        Me.LisSharedProperties.Location = New System.Drawing.Point(0, 0)
        Me.LisSharedProperties.Name = "LisSharedProperties"
        Me.LisSharedProperties.Size = New System.Drawing.Size(232, 268)
        Me.LisSharedProperties.TabIndex = 0
        Me.LisSharedProperties.UseCompatibleStateImageBehavior = False
        Me.LisSharedProperties.View = System.Windows.Forms.View.List
        '
        'utp_Form_Daten
        '
        Me.utp_Form_Daten.Controls.Add(Me.upa_Form_Dock)
        Me.utp_Form_Daten.Controls.Add(Me.upa_Form_Bottom)
        Me.utp_Form_Daten.Controls.Add(Me.upa_Form_Top)
        Me.utp_Form_Daten.Location = New System.Drawing.Point(0, 0)
        Me.utp_Form_Daten.Margin = New System.Windows.Forms.Padding(2)
        Me.utp_Form_Daten.Name = "utp_Form_Daten"
        Me.utp_Form_Daten.Size = New System.Drawing.Size(984, 522)
        '
        'upa_Form_Dock.ClientArea
        '
        Me.upa_Form_Dock.ClientArea.Controls.Add(Me.utc_Daten)
        Me.upa_Form_Dock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upa_Form_Dock.Location = New System.Drawing.Point(0, 176)
        Me.upa_Form_Dock.Margin = New System.Windows.Forms.Padding(0)
        Me.upa_Form_Dock.Name = "upa_Form_Dock"
        Me.upa_Form_Dock.Size = New System.Drawing.Size(984, 314)
        Me.upa_Form_Dock.TabIndex = 5
        '
        'utc_Daten
        '
        utc_Daten_ActiveTabAppearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        utc_Daten_ActiveTabAppearance.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.utc_Daten.ActiveTabAppearance = utc_Daten_ActiveTabAppearance
        utc_Daten_appearance.BackColor = System.Drawing.Color.White
        utc_Daten_appearance.BackColor2 = System.Drawing.Color.White
        Me.utc_Daten.Appearance = utc_Daten_appearance
        Me.utc_Daten.Controls.Add(Me.utp_data_shared)
        Me.utc_Daten.Controls.Add(Me.utp_data_directory)
        Me.utc_Daten.Controls.Add(Me.utp_data_order)
        Me.utc_Daten.Controls.Add(Me.utp_data_tour)
        Me.utc_Daten.Controls.Add(Me.utp_data_datafields)
        Me.utc_Daten.Controls.Add(Me.utp_data_protocol)
        Me.utc_Daten.Controls.Add(Me.utp_data_ftp)
        Me.utc_Daten.Controls.Add(Me.utp_other_configuration)
        Me.utc_Daten.Controls.Add(Me.utp_data_filelist)
        Me.utc_Daten.Controls.Add(Me.utp_individual)
        Me.utc_Daten.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_Daten.Controls.Add(Me.TpcTexte)
        Me.utc_Daten.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_Daten.Location = New System.Drawing.Point(0, 0)
        Me.utc_Daten.Margin = New System.Windows.Forms.Padding(2)
        Me.utc_Daten.Name = "utc_Daten"
        Me.utc_Daten.SharedControlsPage = Me.utp_data_shared
        Me.utc_Daten.Size = New System.Drawing.Size(984, 314)
        Me.utc_Daten.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Excel
        utc_Daten_TabHeaderAreaAppearance.BackColor = System.Drawing.Color.Silver
        Me.utc_Daten.TabHeaderAreaAppearance = utc_Daten_TabHeaderAreaAppearance
        Me.utc_Daten.TabIndex = 0
    End Sub

End Class
