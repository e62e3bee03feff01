' Configures the emulation settings form for the emulation type stored in cls_GPS.User.emulation,
' and fills its combo boxes with fixed code lists or with field names read from a workbook.
' prs_form_design first hides or disables a baseline set of tabs, group boxes and fields, then
' shows the logo whose number matches the emulation, and finally turns on only the controls each
' emulation number needs. The prs_fill_uce_* methods each fill one Infragistics combo with fixed
' key/text pairs; the last one builds FMS lists only for emulation "1". uce_gps is shared:
' prs_fill_uce_gps, prs_fill_uce_gps_fms and prs_fill_uce_emulation all clear it and refill it, so
' whichever runs last sets its contents. Every method catches exceptions and throws them again, so
' errors reach the caller and are not handled here.
Imports GallaFen
Imports LandaNex.Start
Imports Microsoft.Win32
Imports System.IO
Imports System.Management
Imports System.ServiceProcess
Imports System.Drawing
Imports TALNOTIX.SmartCard.NET
Imports TALNOTIX.SmartCard.NET.frm_card_routines
Imports Independentsoft.Office.Spreadsheet
Imports TaltaBex
Imports System.Security.AccessControl
Imports LandaNex.modulSshConnection
Imports TaltaBex.frm_TALNOTIX_Berechtigungen
Imports System.Drawing.Drawing2D
Imports Independentsoft.Office.Spreadsheet.Styles
Imports Independentsoft.Office.Spreadsheet.Formulas
Imports System.Data.SqlClient

Partial Public Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in two passes. First it puts every emulation-dependent control into a baseline state.
    ''' Then the Select Case switches selected controls back on for the current emulation number.
    ''' Any control a case does not touch keeps its baseline value. An emulation number with no
    ''' matching Case therefore shows only the baseline: the directory tab and a visible but
    ''' disabled archive group box.
    ''' </summary>
    Private Sub prs_form_design()
        Try

            '###############################################################################
            '#   Beschreibung :  Formatierung abhängig von verschiedenen Eigenschaften     #
            '#                                                                             #
            '#   Rückgabewert :  /                                                         #
            '#                                                                             #
            '#   Parameter    : /                                                          #
            '#                                                                             #
            '#   Stand        : 05.08.2015                                                 #
            '#                                                                             #
            '#                09.05.2024                                                   #
            '###############################################################################
            uce_Emu_Koordinatenformat.Visible = False
            ' The coordinate format and separator fields, with their labels, stay hidden unless
            ' emulation 10 shows them again.
            ute_Emu_Koordinatenformat_Trennzeichen.Visible = False
            lbl_Emu_Koordinatenformat.Visible = False
            lbl_Emu_Koordinatenformat_Trennzeichen.Visible = False
            ' The FTP version label and field are hidden here. Only emulation 11 shows them, and
            ' it reuses them for another value.
            ul_ftp_version.Visible = False
            ute_ftp_Version.Visible = False

            ' Of the data tabs, only the directory tab starts enabled. The data fields, FTP and
            ' protocol tabs start disabled, and the file list, order and tour tabs are hidden
            ' completely.
            utp_data_directory.Tab.Enabled = True
            utp_data_datafields.Tab.Enabled = False
            utp_data_ftp.Tab.Enabled = False
            utp_data_filelist.Tab.Visible = False
            utp_data_order.Tab.Visible = False
            utp_data_protocol.Tab.Enabled = False

            ugb_emulation_archiv.Visible = True

            TpcTexte.Tab.Visible = False

            utp_data_tour.Tab.Visible = False

            utp_individual.Tab.Visible = False
            ' The database, archive, log, input and output group boxes all start disabled. Each
            ' emulation case enables only the ones it uses.
            ugb_db.Enabled = False

            ugb_emulation_archiv.Enabled = False

            ugb_emulation_log.Enabled = False

            ugb_in.Enabled = False

            ugb_out.Enabled = False

            ute_gps.Visible = False


            uce_Devices.Visible = False

            ' The server label is reset to its default text here because emulation 10 renames it
            ' to "Client:".
            ul_ftp_server.Text = "Server:"

            '##############################################################################################
            '# Logo

            '##############################################################################################
            '# FORMATIERUNG NACH EMULATIONSTYP

            For Each make As Emulationtypelist.Emulationtype In Start.EmulationTypeList
                ' Picks the logo by comparing each entry's number with the user's emulation value.
                ' The loop stops at the first match. If no entry matches, upb_Logo keeps whatever
                ' image it already had.
                If make.number = cls_GPS.User.emulation Then
                    upb_Logo.Image = make.picture

                    Exit For
                End If
            Next

            ' CInt converts the stored emulation value to an integer before the cases are
            ' compared. A value that cannot be converted throws, and the Catch below passes that
            ' exception on. In that case the switch is skipped, so the baseline and the logo are
            ' already applied but no per-emulation controls are.
            Select Case CInt(cls_GPS.User.emulation)

                ' Emulation 1 gets the full table list: devices, tour and station status (keys 0
                ' to 2) and the FMS and driver tables (keys 10 to 14). The keys are not
                ' contiguous, so each item's value is not its position in the list.
                Case 1 'Fleetmanager

                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ' uce_Table items are added without clearing the list first. The list holds
                    ' only one emulation's tables as long as this runs once on an empty combo.
                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.Items.Add(1, "Tourstatus")

                    uce_Table.Items.Add(2, "Stationsstatus")

                    uce_Table.Items.Add(10, "FMSStatus")

                    uce_Table.Items.Add(11, "FMSBereichstatus")

                    uce_Table.Items.Add(12, "Ereignis")

                    uce_Table.Items.Add(13, "FahrerStatusWechsel")

                    uce_Table.Items.Add(14, "Fahrerzeitkonto")

                    ' SelectedIndex 0 selects the first item added, here "Devices" with key 0, no
                    ' matter what key it has.
                    uce_Table.SelectedIndex = 0

                ' Emulation 2 enables the same tabs and group boxes as emulation 1 but offers only
                ' the first three tables, keys 0 to 2.
                Case 2 'TaltaBex

                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.Items.Add(1, "Tourstatus")

                    uce_Table.Items.Add(2, "Stationsstatus")

                    uce_Table.SelectedIndex = 0

                ' Emulation 3 offers a single order-status table with key 3. It swaps the GPS text
                ' field for the uce_gps combo, which the status-code fill methods populate.
                Case 3 'UHL-Telematik

                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ute_gps.Visible = False
                    uce_gps.Visible = True

                    uce_Table.Items.Add(3, "Auftragsstatus")

                    uce_Table.SelectedIndex = 0

                ' Emulation 4 enables the protocol tab and all four group boxes. It adds no table
                ' entries, so uce_Table stays empty and no selection is set.
                Case 4 'LiveGPSmobile

                    utp_data_protocol.Tab.Enabled = True

                    ugb_out.Enabled = True


                    ugb_in.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ugb_emulation_log.Enabled = True

                ' Emulation 5 also enables the type label and type field, and it shows the texts
                ' tab together with a list of placeholder tokens.
                Case 5 'Transline
                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ul_typ.Enabled = True

                    ute_typ.Enabled = True

                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.Items.Add(1, "Tourstatus")

                    uce_Table.Items.Add(2, "Stationsstatus")

                    uce_Table.SelectedIndex = 0


                    TpcTexte.Tab.Visible = True

                    ' The tokens are added in groups: order and address fields, then station
                    ' fields, then extra order and loading-location fields. The Sort call below
                    ' reorders the list alphabetically, so the order of these Add calls has no
                    ' effect on what the user sees.
                    With LisSharedProperties

                        .Items.Add("<Nummer>")
                        .Items.Add("<Datum>")
                        .Items.Add("<Zeit>")
                        .Items.Add("<Fahrzeug_ID>")
                        .Items.Add("<Nachrichten_Nummer>")
                        .Items.Add("<Fahrertext>")
                        .Items.Add("<PosBreite>")
                        .Items.Add("<PosLaenge>")
                        .Items.Add("<AufNr>")
                        .Items.Add("<BelVonDat>")
                        .Items.Add("<BelBisDat>")
                        .Items.Add("<AbgOrt>")
                        .Items.Add("<EmgOrt>")
                        .Items.Add("<TatsGew>")
                        .Items.Add("<Inhalt>")
                        .Items.Add("<KunAbsName1>")
                        .Items.Add("<KunAbsStrasse>")
                        .Items.Add("<AbgLkz>")
                        .Items.Add("<AbgPlz>")
                        .Items.Add("<AbgBreite>")
                        .Items.Add("<AbgLaenge>")
                        .Items.Add("<BelVonZeit>")
                        .Items.Add("<BelBisZeit>")
                        .Items.Add("<KunEmpName1>")
                        .Items.Add("<KunEmpStrasse>")
                        .Items.Add("<EmgLkz>")
                        .Items.Add("<EmgPlz>")
                        .Items.Add("<EmgBreite>")
                        .Items.Add("<EmgLaenge>")
                        .Items.Add("<EntVonDat>")
                        .Items.Add("<EntBisDat>")
                        .Items.Add("<EntVonZeit>")
                        .Items.Add("<EntBisZeit>")
                        .Items.Add("<PALAnz>")
                        .Items.Add("<PAL>")
                        .Items.Add("<TourNr>")
                        .Items.Add("<TourDatum>")
                        .Items.Add("<BelBreite>")
                        .Items.Add("<BelLaenge>")

                        ' Stationsstatus
                        .Items.Add("<StationPosNr>")
                        .Items.Add("<StationArt>")
                        .Items.Add("<StationLStName1>")
                        .Items.Add("<StationLStName2>")
                        .Items.Add("<StationLSTStrasse>")
                        .Items.Add("<StationLkz>")
                        .Items.Add("<StationPlz>")
                        .Items.Add("<StationOrt>")
                        .Items.Add("<StationBreite>")
                        .Items.Add("<StationLaenge>")
                        .Items.Add("<StationVonDat>")
                        .Items.Add("<StationVonZeit>")
                        .Items.Add("<StationBisDat>")
                        .Items.Add("<StationBisZeit>")

                        .Items.Add("<AufInfo>")
                        .Items.Add("<TxtInfo>")
                        .Items.Add("<TxtAnlief>")
                        .Items.Add("<Free1>")

                        .Items.Add("<AufIntNr>")
                        .Items.Add("<AufPosNr>")
                        .Items.Add("<BelNr>")

                        .Items.Add("<BelLkz>")
                        .Items.Add("<BelPlz>")
                        .Items.Add("<BelOrt>")
                        .Items.Add("<KunBelLStName1>")
                        .Items.Add("<KunBelLStName2>")
                        .Items.Add("<KunBelLStStrasse>")
                        .Items.Add("<BelLkzISO>")
                        .Items.Add("<EmgLkzISO>")
                    End With

                    ' The sort runs after the last token is added, so tokens added later in this
                    ' block also end up in alphabetical order.
                    LisSharedProperties.Sort()

                ' Emulation 6 sets Enabled on the tour, data fields and directory pages
                ' themselves, not only on their tabs. The tour tab itself stays hidden from the
                ' baseline. Only the data fields tab is also enabled at tab level.
                Case 6

                    utp_data_tour.Enabled = True
                    utp_data_datafields.Enabled = True
                    utp_data_datafields.Tab.Enabled = True
                    utp_data_directory.Enabled = True

                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ugb_emulation_log.Enabled = True

                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.SelectedIndex = 0


                ' Emulation 7 enables the directory page, the protocol tab and the input, archive
                ' and log group boxes. It adds no table entries.
                Case 7
                    utp_data_directory.Enabled = True

                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ugb_emulation_log.Enabled = True

                ' Emulation 8 enables only the protocol tab, the output group box and the log
                ' group box. The archive and input group boxes stay disabled from the baseline.
                Case 8 'AUT-CTS
                    utp_data_protocol.Tab.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                ' Emulation 9 enables the protocol tab together with the input, log and archive
                ' group boxes, but leaves output disabled.
                Case 9 'TMS
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                ' Emulation 10 replaces the directory workflow with the FTP page. That page is
                ' relabelled as a service tab, and its test button and port field are hidden.
                Case 10 'Astrata

                    uce_Emu_Koordinatenformat.Visible = True
                    ute_Emu_Koordinatenformat_Trennzeichen.Visible = True
                    lbl_Emu_Koordinatenformat.Visible = True
                    lbl_Emu_Koordinatenformat_Trennzeichen.Visible = True
                    uce_Devices.Visible = True
                    ul_ftp_server.Text = "Client:"

                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.SelectedIndex = 0

                    ' All three archive and log flags on the shared _emulation.cls_EMU object are
                    ' switched off. This changes the emulation's settings object directly, not
                    ' only what the form displays.
                    With _emulation.cls_EMU

                        .active_archiv_error_bool = False

                        .active_archiv_success_bool = False
                        .active_log_bool = False

                    End With

                    utp_data_directory.Tab.Visible = False
                    utp_data_protocol.Tab.Enabled = True
                    utp_data_ftp.Tab.Visible = True
                    utp_data_ftp.Tab.Enabled = True
                    upa_ftp.Enabled = True
                    upb_ftp_test.Visible = False
                    ul_ftp_port.Visible = False
                    une_ftp_port.Visible = False

                    utp_data_ftp.Tab.Text = "Astrata Service"
                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ' Hides every watcher interval field with its label and millisecond unit
                    ' label. Emulation 10 has no configurable polling intervals on this form.
                    une_filewatcher.Visible = False
                    une_statewatcher.Visible = False
                    une_devicewatcher.Visible = False
                    une_fmswatcher.Visible = False
                    ul_filewatcher.Visible = False
                    ul_statewatcher.Visible = False
                    ul_devicewatcher.Visible = False
                    ul_fms_watcher.Visible = False
                    ul_DefaultStatusWatcher.Visible = False
                    ul_DefaultStatusWatcherMin.Visible = False
                    une_statuswatcher.Visible = False
                    ul_filewatcher_ms.Visible = False
                    ul_statewatcher_ms.Visible = False
                    ul_devicewatcher_ms.Visible = False
                    ul_fms_watcher_ms.Visible = False

                    utp_data_protocol.Tab.Visible = True
                    ' The archive group box is hidden for this emulation even though
                    ' ugb_emulation_archiv.Enabled was set to True just above.
                    ugb_emulation_archiv.Visible = False
                    utp_data_datafields.Tab.Visible = True
                    utp_data_datafields.Tab.Enabled = True
                    utp_data_datafields.Enabled = True
                    ' Selecting the FTP tab is the last step, so it opens on the service page once
                    ' all the tab visibility changes are done.
                    utp_data_ftp.Tab.Selected = True

                    '######################################################################################
                Case 11
                    ' Emulation 11 shows its own test button in place of the FTP test button, and
                    ' it reuses the version field for a different value.
                    BtnDAKOTest.Visible = True
                    upb_ftp_test.Visible = False
                    ul_ftp_version.Visible = True
                    ute_ftp_Version.Visible = True
                    ' Default server and API version values are written only when the fields are
                    ' empty. Values the user entered, or values loaded before this runs, are kept.
                    ' The port field is used as the API version field, which is why it gets "3.0".
                    If ute_FTP_Server.Text Is Nothing OrElse ute_FTP_Server.Text = "" Then
                        ute_FTP_Server.Text = "https://api.tachoweb.eu/FileExchange.rest/v2"
                    End If
                    If une_ftp_port.Text Is Nothing OrElse une_ftp_port.Text = "" Then
                        une_ftp_port.Text = "3.0"
                    End If


                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.SelectedIndex = 0

                    ' As with emulation 10, the archive and log flags on the shared emulation
                    ' object are turned off.
                    With _emulation.cls_EMU

                        .active_archiv_error_bool = False

                        .active_archiv_success_bool = False
                        .active_log_bool = False

                    End With

                    utp_data_directory.Tab.Visible = True
                    utp_data_protocol.Tab.Enabled = True
                    utp_data_ftp.Tab.Visible = True
                    utp_data_ftp.Tab.Enabled = True
                    upa_ftp.Enabled = True
                    ' The port and version labels get new captions, so the port field holds the
                    ' API version and the version field holds the company identifier.
                    ul_ftp_port.Visible = True
                    ul_ftp_port.Text = "API Version"
                    ul_ftp_version.Text = "CompanyIdent"           '26.06.2024
                    une_ftp_port.Visible = True

                    utp_data_ftp.Tab.Text = "Dako Service"

                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    ' Only the file watcher interval, its label and its millisecond label remain
                    ' visible. The state, device, FMS, status and position watcher controls are
                    ' all hidden.
                    une_filewatcher.Visible = True
                    une_statewatcher.Visible = False
                    une_devicewatcher.Visible = False
                    une_fmswatcher.Visible = False
                    ul_filewatcher.Visible = True
                    ul_statewatcher.Visible = False
                    ul_devicewatcher.Visible = False
                    ul_fms_watcher.Visible = False
                    ul_DefaultStatusWatcher.Visible = False
                    ul_DefaultStatusWatcherMin.Visible = False
                    une_statuswatcher.Visible = False
                    une_positionwatcher.Visible = False
                    ul_positionwatcher.Visible = False
                    ul_positionwatcher_ms.Visible = False
                    ul_filewatcher_ms.Visible = True
                    ul_statewatcher_ms.Visible = False
                    ul_devicewatcher_ms.Visible = False
                    ul_fms_watcher_ms.Visible = False

                    ' The data fields tab is hidden for this emulation. It started disabled, and
                    ' this case never enabled it.
                    utp_data_datafields.Tab.Visible = False


                    '######################################################################################
                Case 12 ' Spediteurservice API 1.04

                    ' Emulation 12 repeats emulation 1's setup: the same tabs and group boxes, and
                    ' the same eight tables with keys 0 to 2 and 10 to 14. It also shows the texts
                    ' tab, but unlike emulation 5 it adds no placeholder tokens.
                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ugb_in.Enabled = True

                    ugb_out.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True

                    uce_Table.Items.Add(0, "Devices")

                    uce_Table.Items.Add(1, "Tourstatus")

                    uce_Table.Items.Add(2, "Stationsstatus")

                    uce_Table.Items.Add(10, "FMSStatus")

                    uce_Table.Items.Add(11, "FMSBereichstatus")

                    uce_Table.Items.Add(12, "Ereignis")

                    uce_Table.Items.Add(13, "FahrerStatusWechsel")

                    uce_Table.Items.Add(14, "Fahrerzeitkonto")


                    uce_Table.SelectedIndex = 0


                    TpcTexte.Tab.Visible = True
                ' Emulation 99 moves the individual tab to the first position and selects it, so
                ' the form opens on that page.
                Case 99
                    '######################################################################################
                    'TaltaBex-Individual
                    With utp_individual.Tab

                        .Visible = True
                        .VisibleIndex = 0
                        .Selected = True


                    End With

                    utp_data_datafields.Tab.Enabled = True
                    utp_data_protocol.Tab.Enabled = True

                    ' The only table entry is "Einheiten" with key 4. The output group box stays
                    ' disabled from the baseline.
                    uce_Table.Items.Add(4, "Einheiten")
                    ugb_in.Enabled = True

                    ugb_emulation_log.Enabled = True

                    ugb_emulation_archiv.Enabled = True


            End Select


        Catch ex As Exception
            ' Rethrows whatever exception was caught, so a failure anywhere in the setup reaches
            ' the caller.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clears uce_gps and refills it with status codes. Each item's key is the number in
    ''' parentheses at the end of its text, so code that reads the value gets the numeric code. For
    ''' example, choosing "Erledigt (5)" yields the value 5.
    ''' </summary>
    Private Sub prs_fill_uce_gps()
        Try

            '###############################################################################
            '#   Beschreibung :                                                            #
            '#                                                                             #
            '#   Rückgabewert :  /                                                         #
            '#                                                                             #
            '#   Parameter    : /                                                          #
            '#                                                                             #
            '#   Stand        : 24.07.2018                                                 #
            '###############################################################################

            uce_gps.Items.Clear()
            ' The negative codes are added from -999 up to -1, then the positive codes from 1 up
            ' to 99. The list holds no code 0 and no codes between 15 and 99.
            uce_gps.Items.Add(-999, "Error (-999)")
            uce_gps.Items.Add(-15, "Automatisch abgelehnt (-15)")
            uce_gps.Items.Add(-10, "Gespeichert (-10)")
            uce_gps.Items.Add(-8, "Vom Fahrer abgebrochen (-8)")
            uce_gps.Items.Add(-7, "Erinnerung ignoriert (-7)")
            uce_gps.Items.Add(-6, "Auf dem Gerät bereinigt (-6)")
            uce_gps.Items.Add(-5, "Abgelehnt (-5)")
            uce_gps.Items.Add(-4, "Unbearbeitet (-4)")
            uce_gps.Items.Add(-3, "Auftrag am Gerät gelöscht (-3)")
            uce_gps.Items.Add(-2, "In Übertragung (-2)")
            uce_gps.Items.Add(-1, "Meldung vom Fahrer (-1)")
            uce_gps.Items.Add(1, "Auftrag gestartet (1)")
            uce_gps.Items.Add(2, "Am Ziel angekommen (2)")
            uce_gps.Items.Add(3, "In Arbeit (3)")
            uce_gps.Items.Add(4, "Abgebrochen (4)")
            uce_gps.Items.Add(5, "Erledigt (5)")
            uce_gps.Items.Add(6, "Angenommen (6)")
            uce_gps.Items.Add(7, "Zwischenziel erreicht (7)")
            uce_gps.Items.Add(10, "Auf dem Gerät angelegt (10)")
            uce_gps.Items.Add(11, "Frei (11)")
            uce_gps.Items.Add(12, "Besetzt (12)")
            uce_gps.Items.Add(15, "Anfahrt (15)")
            uce_gps.Items.Add(99, "Pause (99)")
            ' SelectedIndex 0 makes the first item, the error code -999, the default selection.
            uce_gps.SelectedIndex = 0

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds the unit types with keys 1 to 11, in the same order as the keys. The combo is not
    ''' cleared first and no item is selected, so calling this twice lists every unit twice.
    ''' </summary>
    Private Sub prs_fill_uce_gps_unit()
        Try

            '###############################################################################
            '#   Beschreibung :                                                            #
            '#                                                                             #
            '#   Rückgabewert :  /                                                         #
            '#                                                                             #
            '#   Parameter    : /                                                          #
            '#                                                                             #
            '#   Stand        : 09.04.2019                                                 #
            '###############################################################################

            uce_gps_unit.Items.Add(1, "Stücke")
            uce_gps_unit.Items.Add(2, "Paletten")
            uce_gps_unit.Items.Add(3, "Pakete")
            uce_gps_unit.Items.Add(4, "Körbe")
            uce_gps_unit.Items.Add(5, "Personen")
            uce_gps_unit.Items.Add(6, "Meter")
            uce_gps_unit.Items.Add(7, "Quadratmeter")
            uce_gps_unit.Items.Add(8, "Raummeter")
            uce_gps_unit.Items.Add(9, "Festmeter")
            uce_gps_unit.Items.Add(10, "Kilogramm")
            uce_gps_unit.Items.Add(11, "Tonnen")


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same status list as prs_fill_uce_gps, except that code 15 is not added. With this list
    ''' loaded, choosing 15 is not possible.
    ''' </summary>
    Private Sub prs_fill_uce_gps_fms()
        Try

            '###############################################################################
            '#   Beschreibung :                                                            #
            '#                                                                             #
            '#   Rückgabewert :  /                                                         #
            '#                                                                             #
            '#   Parameter    : /                                                          #
            '#                                                                             #
            '#   Stand        : 24.07.2018                                                 #
            '###############################################################################

            uce_gps.Items.Clear()

            ' The list is cleared first, so this replaces whatever uce_gps held before, including
            ' a list left by prs_fill_uce_gps or prs_fill_uce_emulation.
            uce_gps.Items.Add(-999, "Error (-999)")
            uce_gps.Items.Add(-15, "Automatisch abgelehnt (-15)")

            uce_gps.Items.Add(-10, "Gespeichert (-10)")
            uce_gps.Items.Add(-8, "Vom Fahrer abgebrochen (-8)")
            uce_gps.Items.Add(-7, "Erinnerung ignoriert (-7)")
            uce_gps.Items.Add(-6, "Auf dem Gerät bereinigt (-6)")
            uce_gps.Items.Add(-5, "Abgelehnt (-5)")
            uce_gps.Items.Add(-4, "Unbearbeitet (-4)")
            uce_gps.Items.Add(-3, "Auftrag am Gerät gelöscht (-3)")
            uce_gps.Items.Add(-2, "In Übertragung (-2)")
            uce_gps.Items.Add(-1, "Meldung vom Fahrer (-1)")
            uce_gps.Items.Add(1, "Auftrag gestartet (1)")
            uce_gps.Items.Add(2, "Am Ziel angekommen (2)")
            uce_gps.Items.Add(3, "In Arbeit (3)")
            uce_gps.Items.Add(4, "Abgebrochen (4)")
            uce_gps.Items.Add(5, "Erledigt (5)")
            uce_gps.Items.Add(6, "Angenommen (6)")
            uce_gps.Items.Add(7, "Zwischenziel erreicht (7)")

            uce_gps.Items.Add(10, "Auf dem Gerät angelegt (10)")
            uce_gps.Items.Add(11, "Frei (11)")
            uce_gps.Items.Add(12, "Besetzt (12)")
            uce_gps.Items.Add(99, "Pause (99)")

            ' As in prs_fill_uce_gps, the first item, -999, becomes the default selection.
            uce_gps.SelectedIndex = 0

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Does something only when the user's emulation value is "1" and _data is "FMSStatus". For any
    ''' other pair, both combos keep their current items. The string comparison expects the
    ''' emulation value to be exactly "1".
    ''' </summary>
    Private Sub prs_fill_uce_emulation(ByVal _data As String)
        Try

            '###############################################################################
            '#   Beschreibung :                                                            #
            '#                                                                             #
            '#   Rückgabewert :  /                                                         #
            '#                                                                             #
            '#   Parameter    : /                                                          #
            '#                                                                             #
            '#   Stand        : 11.04.2019                                                 #
            '###############################################################################

            If cls_GPS.User.emulation = "1" Then

                If _data = "FMSStatus" Then

                    ' Kommandos über TCP/IP - FMSStatus
                    With uce_emulation

                        ' The command list for FMS status is fixed. Its keys 1 to 9 follow the
                        ' order in which the items are added.
                        .Items.Clear()

                        .Items.Add(1, "FuelLevelInPercent")
                        .Items.Add(2, "VehicleDistanceInKM")
                        .Items.Add(3, "OperatingHours")
                        .Items.Add(4, "FuelUsedInLiter")
                        .Items.Add(5, "ServiceDistanceInKM")
                        .Items.Add(6, "CoolingWaterTemperatureInDegreeCelsius")
                        .Items.Add(7, "EngineRPM")
                        .Items.Add(8, "EngineTorqueInPercent")
                        .Items.Add(9, "StateFaultyBulbCount")


                        .SelectedIndex = 0

                        ' Auto-complete lets the user type part of a command name, and ascending
                        ' sort orders the list by display text.
                        .AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
                        .SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

                    End With

                    ' uce_gps is reused here for FMS field names instead of status codes. It is
                    ' cleared before the workbook check, so a missing file leaves it empty.
                    With uce_gps

                        .Items.Clear()

                        Dim Workbook_Intern As New Independentsoft.Office.Spreadsheet.Workbook()

                        ' Field names come from FMS_Fields_TaltaBex.xlsx in the user's config
                        ' directory.
                        If Not File.Exists(Path.Combine(cls_GPS.User.dir_config, "FMS_Fields_TaltaBex.xlsx")) Then
                            ' If the workbook is missing, the method exits without error.
                            ' uce_emulation is already filled, uce_gps stays empty, and no
                            ' selection is set on uce_gps.
                            Exit Sub
                        End If

                        ' The same path is built twice, once for the existence check and once for
                        ' opening the file. The two must match.
                        Workbook_Intern.Open(Path.Combine(cls_GPS.User.dir_config, "FMS_Fields_TaltaBex.xlsx"))

                        Dim Worksheet_Intern As New Independentsoft.Office.Spreadsheet.Worksheet()
                        ' Only the first worksheet is read, replacing the empty Worksheet object
                        ' created on the line above.
                        Worksheet_Intern = Workbook_Intern.Sheets.Item(0)

                        ' Reads column 0 of every row. Rows the sheet does not contain come back
                        ' as Nothing and are skipped, so gaps in the sheet leave no blank items.
                        For R As Integer = 0 To Worksheet_Intern.Rows.Count - 1

                            If Worksheet_Intern.Rows.Item(R) IsNot Nothing Then

                                ' Items are added with the cell value only and no separate display
                                ' key, so each FMS field is shown as the text in its first column.
                                .Items.Add(Worksheet_Intern.Rows.Item(R).Cells.Item(0).Value)
                            End If

                        Next

                        ' Selects the first field added. Sorting is switched on after the
                        ' selection, so the selection is made against the order of the sheet's
                        ' rows.
                        .SelectedIndex = 0

                        .AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
                        .SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

                    End With


                End If
            End If

        Catch ex As Exception
            ' Rethrows the error, so a workbook that cannot be opened or read is reported to the
            ' caller.
            Throw ex
        End Try
    End Sub

End Class
