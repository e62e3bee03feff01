Imports System.IO
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.Xml
Imports GallaFen.TaltaBex_API
Imports System.Text.RegularExpressions
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Connects a folder of pipe-separated record files with a remote gateway. prs_Add_Files lists
''' dir_to_gps, prs_read parses each file into cls_Export.List, and the first record's Nummer picks
''' a handler that sends a message, a GPX tour or a cancellation; the file is then deleted or handed
''' to puss_fail_file. Long-running loops fetch positions, received messages and job status changes,
''' fill the one shared cls_Import and call prs_save, which writes it as a record file into
''' dir_to_emu. puf_Load_EmulationConfig has to run before these loops, since they read the cls_EMU
''' and dir_debug it sets.
''' </summary>
<Serializable()>
Public Class Winsped
    ''' <summary>
    ''' IEmulation for the "|"-separated file interface. Files from dir_to_gps are read and sent to
    ''' the gateway. Positions, messages, statuses, signatures and photos are written as files into
    ''' dir_to_emu.
    ''' </summary>
    <Serializable()>
    Public Class cls_Winsped
        Implements IEmulation

        ''' <summary>
        ''' Records of the file being handled. prs_read replaces them for each file.
        ''' </summary>
        Public cls_Export As New Export
        ''' <summary>
        ''' The record prs_save writes. It is shared by all polling methods of this instance.
        ''' </summary>
        Public cls_Import As New Import

        ''' <summary>
        ''' Full path of the debug log, set by puf_Load_EmulationConfig.
        ''' </summary>
        Private dir_debug As String = Nothing
        ''' <summary>
        ''' Placeholders for the device texts, sorted in the constructor.
        ''' </summary>
        Public LstProperties As New List(Of String)
        ''' <summary>
        ''' Sets the file names this emulation loads and writes, and the placeholder list for device
        ''' texts. Errors here are only written to the debug output.
        ''' </summary>
        Public Sub New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal applianceList As List(Of Appliance))
            ' The Try covers the whole setup and its Catch only writes to the debug output, so the
            ' constructor never throws; any step after a failing one is skipped, which would leave
            ' later file names unset and the placeholder list incomplete.
            Try
                ' pus_New runs first, so user, the exception list and the appliance list are in
                ' place before any later step reads them.
                pus_New(user, fileexceptions, applianceList)
                ' These names are handed, together with user, to the GlobalFunctions loaders in
                ' puf_Load_VehicleList, puf_Load_StationStateList, puf_Load_TourStateList and
                ' puf_Load_EmulationConfig; they choose which file is read, not the folder it is
                ' read from.
                filename_vehicle = "TALNOTIX_EMU_Winsped_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_Winsped_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_Winsped_Tourstatus.xml"
                filename_emulation = "TALNOTIX_EMU_Winsped.xml"
                ' filename_orderstate stays Nothing; puf_Load_OrderStateList does not read it and
                ' simply returns True.
                filename_orderstate = Nothing
                ' filename_debug becomes the last part of dir_debug in puf_Load_EmulationConfig,
                ' where it is joined to cls_EMU.dir_log.
                filename_debug = "TALNOTIX_EMU_Winsped_Debug.txt"
                name = "Winsped"
                ' Each entry must be written with both angle brackets and must match a branch in
                ' both passes of TexteErsetzen.
                With LstProperties
                    ' The list names 91 placeholders, one for every property of e except UPDATE,
                    ' DELETE, SIGNFILE, SIGNTXT and FOTOFILE, so those five values cannot be put
                    ' into a device text.
                    .Add("<Nummer>")
                    .Add("<Datum>")
                    .Add("<Zeit>")
                    .Add("<Fahrzeug_ID>")
                    .Add("<Nachrichten_Nummer>")
                    .Add("<Fahrertext>")
                    .Add("<PosBreite>")
                    .Add("<PosLaenge>")
                    .Add("<AufNr>")
                    .Add("<BelVonDat>")
                    .Add("<BelBisDat>")
                    .Add("<AbgOrt>")
                    .Add("<EmgOrt>")
                    .Add("<TatsGew>")
                    .Add("<Inhalt>")
                    .Add("<KunAbsName1>")
                    .Add("<KunAbsStrasse>")
                    .Add("<AbgLkz>")
                    .Add("<AbgPlz>")
                    .Add("<AbgBreite>")
                    .Add("<AbgLaenge>")
                    .Add("<BelVonZeit>")
                    .Add("<BelBisZeit>")
                    .Add("<KunEmpName1>")
                    .Add("<KunEmpStrasse>")
                    .Add("<EmgLkz>")
                    .Add("<EmgPlz>")
                    .Add("<EmgBreite>")
                    .Add("<EmgLaenge>")
                    .Add("<EntVonDat>")
                    .Add("<EntBisDat>")
                    .Add("<EntVonZeit>")
                    .Add("<EntBisZeit>")
                    .Add("<PALAnz>")
                    .Add("<PAL>")
                    .Add("<TourNr>")
                    .Add("<TourDatum>")
                    .Add("<BelBreite>")
                    .Add("<BelLaenge>")
                    .Add("<StationPosNr>")
                    .Add("<StationArt>")
                    .Add("<StationLStName1>")
                    .Add("<StationLStName2>")
                    ' This placeholder has a capital T in "LST", unlike the station placeholders
                    ' around it. VB's Replace compares case-sensitively by default, so a template
                    ' must use exactly this spelling.
                    .Add("<StationLSTStrasse>")
                    .Add("<StationLStStrasseName>")
                    .Add("<StationLStStrasseNummer>")
                    .Add("<StationLkz>")
                    .Add("<StationPlz>")
                    .Add("<StationOrt>")
                    .Add("<StationBreite>")
                    .Add("<StationLaenge>")
                    .Add("<StationVonDat>")
                    .Add("<StationVonZeit>")
                    .Add("<StationBisDat>")
                    .Add("<StationBisZeit>")
                    .Add("<AufInfo>")
                    .Add("<TxtInfo>")
                    .Add("<TxtAnlief>")
                    .Add("<Free1>")
                    .Add("<AufIntNr>")
                    .Add("<AufPosNr>")
                    .Add("<BelNr>")
                    .Add("<BelLkz>")
                    .Add("<BelPlz>")
                    .Add("<BelOrt>")
                    .Add("<KunBelLStName1>")
                    .Add("<KunBelLStName2>")
                    .Add("<KunBelLStStrasse>")
                    .Add("<BelLkzISO>")
                    .Add("<EmgLkzISO>")
                    .Add("<VPE>")
                    .Add("<VPEAnz>")
                    .Add("<KunUrAbsName1>")
                    .Add("<KunUrAbsStrasse>")
                    .Add("<KunUrAbsLkz>")
                    .Add("<KunUrAbsPlz>")
                    .Add("<KunUrAbsOrt>")
                    .Add("<KunEndEmpName1>")
                    .Add("<KunEndEmpStrasse>")
                    .Add("<KunEndEmpLkz>")
                    .Add("<KunEndEmpPlz>")
                    .Add("<KunEndEmpOrt>")
                    .Add("<KunEmpLStName1>")
                    .Add("<KunEmpLStName2>")
                    .Add("<KunEmpLStStrasseName>")
                    .Add("<KunEmpLStStrasseNummer>")
                    .Add("<KunBelLStStrasseName>")
                    .Add("<KunBelLStStrasseNummer>")
                    .Add("<RefNr>")
                    .Add("<LiefNr>")
                    .Add("<KommNr>")
                End With
                ' Sorting sets the order in which TexteErsetzen works through the placeholders.
                LstProperties.Sort()
            Catch ex As Exception
                ' Debug.Write is only compiled into builds that define the DEBUG symbol, so in
                ' other builds a failure in the constructor leaves no trace at all.
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine &
                            "Stacktrace: " &
                            vbNewLine & ex.StackTrace)
            End Try
        End Sub
        Public Sub pus_Status() Implements IEmulation.pus_Status
        End Sub
        ''' <summary>
        ''' Returns True without loading anything, so a caller that checks this result always sees
        ''' success for this emulation.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function
        ''' <summary>
        ''' The three arguments are stored as references, not copies. pus_Position walks
        ''' Appliancelist on every round, so appliances the caller adds to that same list are picked
        ''' up without a restart.
        ''' </summary>
        Public Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Me.user = user
            fileexception = fileexceptions
            Me.Appliancelist = ApplianceList
        End Sub
        ''' <summary>
        ''' Scans dir_to_gps forever, every Filewatcher_interval ms. On Error Resume Next keeps the
        ''' loop running past any error.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            ' prs_Add_Files catches its own exceptions, so Resume Next here mainly keeps the loop
            ' alive when reading cls_EMU or sleeping fails.
            On Error Resume Next
            Do

                ' cls_EMU.dir_to_gps is read anew on each pass, so a settings object replaced in
                ' the meantime takes effect with the next pass.
                prs_Add_Files(cls_EMU.dir_to_gps)
                ' The sleep only starts after the whole pass, including the per-file waits inside
                ' it, so the time between the starts of two passes is the interval plus the length
                ' of the pass.
                Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            Loop
        End Sub
        ''' <summary>
        ''' Asks for received messages in consecutive time windows. The first call covers the empty
        ''' span from Now to Now. Each later call covers the span since the end of the previous one,
        ''' with at most 1000 messages per call; a full call is followed by one for the next 1000 of
        ''' the same window, and a failed call is asked again as part of the next window.
        ''' </summary>
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
            Dim _from As Date = Now
            Dim _to As Date = Now
            ' One request object serves the whole loop. Its cSend keeps msgOffset from call to
            ' call, which is what lets the paging below continue a window across several calls.
            Dim _receivedMessages As New TaltaBex_API.MessagesDataoverip.ReceivedMessages
            Do
                Try

                    With _receivedMessages.cSend
                        .from = _from
                        .to = _to
                        ' This 1000 and the 1000 compared below belong together: a result of
                        ' exactly this size is taken as a full page. If only one of them changes,
                        ' the loop either skips the rest of a window or asks for pages that do not
                        ' exist.
                        .limit = 1000
                    End With
                    ' cResult is replaced with each call. If the call throws, the old result stays
                    ' in place but is not used, because the Catch runs instead of the lines below.
                    _receivedMessages.cResult = GlobalFunctions.ReceivedMessagesGet(user, _receivedMessages.cSend, cls_EMU, dir_debug)

                    ' A Nothing result makes Count throw, which goes to the Catch and is then
                    ' handled like a failed call.
                    If _receivedMessages.cResult.Count > 0 Then
                        ' MessageFromDevice catches its own exceptions, so a message whose file
                        ' could not be written does not make the window count as failed; the
                        ' window moves on all the same.
                        MessageFromDevice(_receivedMessages)
                    Else
                        ' An empty window is only logged, not flagged as an error.
                        GlobalFunctions.puss_log_data(cls_EMU, "Keine Textnachrichten vorhanden.", dir_debug,
                                                      False)
                    End If
                    ' Example: a window with 2500 messages returns 1000, 1000 and 500. The offset
                    ' goes 0, 1000, 2000 and back to 0, and only after the third call does Finally
                    ' move the window. A window with exactly 1000 messages needs one more call,
                    ' which returns none and resets the offset.
                    _receivedMessages.cSend.msgOffset = If(_receivedMessages.cResult.Count = 1000, _receivedMessages.cSend.msgOffset + 1000, 0)

                Catch ex As Exception
                    GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                    ' When paging had already begun, the offset is not 0, so _to is kept and
                    ' Finally does not move the window either: the same page of the same window is
                    ' asked for again after the sleep.
                    If _receivedMessages.cSend.msgOffset = 0 Then _to = _from
                Finally
                    ' The sleep sits in Finally, so it also runs after failures, and a failing
                    ' gateway is asked at most once per Devicewatcher_interval.
                    Threading.Thread.Sleep(cls_EMU.Devicewatcher_interval)
                    ' The window moves on in Finally unless the next 1000 messages of the same
                    ' window are asked for. After an exception it starts at the failed window's
                    ' start.
                    If _receivedMessages.cSend.msgOffset = 0 Then
                        _from = _to
                        ' Now is read after the sleep, so each window is roughly one interval plus
                        ' the call time long, and it starts exactly where the previous one ended.
                        _to = Now
                    End If
                End Try
            Loop
        End Sub
        ''' <summary>
        ''' Polls every appliance in Appliancelist one after the other through
        ''' prs_message_from_device, with mode "0" and that method's defaults for the other
        ''' arguments, then sleeps for Devicewatcher_interval. On Error Resume Next keeps the loop
        ''' running. This method does not implement any IEmulation member.
        ''' </summary>
        Public Sub OLD_pus_From_Device()
            On Error Resume Next
            Do
                For i As Integer = 0 To Appliancelist.Count - 1
                    ' Each appliance gets its own request. One that fails is logged inside
                    ' prs_message_from_device, and the others in the same round still run.
                    prs_message_from_device(Appliancelist.Item(i).id, "0")
                Next
                Threading.Thread.Sleep(cls_EMU.Devicewatcher_interval)
            Loop
        End Sub
        ''' <summary>
        ''' Every Statewatcher_interval ms, asks for status changes in mode "new", starting at
        ''' midnight one month back.
        ''' </summary>
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
            On Error Resume Next
            Do
                ' The mode and the start date are rebuilt on every pass, so consecutive requests
                ' are the same except for the date, which moves on when the day changes.
                Dim _mode = "new"
                Dim _from As Date = Now
                _from = _from.Date
                ' AddMonths keeps the day of the month when it exists in the earlier month and
                ' otherwise takes that month's last day, so the 31st gives the 30th, or the end of
                ' February.
                _from = _from.AddMonths(-1)
                ' The date goes out as "yyyy-MM-dd". The skipped arguments leave jobid, device and
                ' format at their defaults.
                prs_get_orderstate(_mode, , , , _from.ToString("yyyy-MM-dd"))
                ' Each pass asks again from one month back; the start is not moved up to the
                ' previous request. Which changes come back a second time therefore depends on how
                ' the gateway treats changes that prs_get_orderstate has marked read.
                Threading.Thread.Sleep(cls_EMU.Statewatcher_interval)
            Loop
        End Sub
        ''' <summary>
        ''' Every Positionwatcher_interval ms, writes one position record per appliance.
        ''' </summary>
        Public Sub pus_Position() Implements IEmulation.pus_Position
            On Error Resume Next
            Do
                ' prs_get_position catches its own exceptions, so an appliance whose position
                ' cannot be read does not stop the others in the same round.
                For i As Integer = 0 To Appliancelist.Count - 1
                    prs_get_position(Appliancelist.Item(i).id)
                Next
                ' All appliances are queried back to back; the sleep only separates complete
                ' rounds.
                Threading.Thread.Sleep(cls_EMU.Positionwatcher_interval)
            Loop
        End Sub
        ''' <summary>
        ''' dir_debug is set here. Anything logged before this call gets a dir_debug of Nothing.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            ' The loaded object replaces the cls_EMU created by the property initializer, so
            ' folder or interval values set on the old object before this call are gone
            ' afterwards.
            Try
                cls_EMU = GlobalFunctions.pusf_get_EmulationConfig(user, filename_emulation)
                ' Without its own log folder, the account's debug folder is used.
                If cls_EMU.dir_log Is Nothing Then
                    ' This writes into the loaded settings object itself, so
                    ' puf_Load_EmulationDirectory then creates this folder as well, since it
                    ' checks dir_log like the other folders.
                    cls_EMU.dir_log = user.dir_debug
                End If
                ' Path.Combine throws when dir_log is still Nothing, which happens when
                ' user.dir_debug is Nothing as well. dir_debug then stays Nothing, and the Catch
                ' logs with it.
                dir_debug = Path.Combine(cls_EMU.dir_log, filename_debug)
                ' The empty last argument leaves the optional fourth parameter of puss_log_data at
                ' its default; other calls in this class pass True or False there explicitly.
                GlobalFunctions.puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, )
                Return True
            Catch ex As Exception
                ' Depending on where the failure happened, cls_EMU here is either the freshly
                ' loaded object or the initial one from the property initializer.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                ' Creates every configured folder that is missing and skips settings that are
                ' Nothing. CreateDirectory also creates missing parent folders. The success
                ' archive must exist before prs_Add_Files copies into it.
                With Me.cls_EMU
                    If .art_to_gps IsNot Nothing AndAlso Not Directory.Exists(.art_to_gps) Then
                        Directory.CreateDirectory(.art_to_gps)
                    End If
                    ' dir_to_gps has to exist before pus_Filewatcher starts, because GetFiles in
                    ' prs_Add_Files throws on a missing folder and every pass would then end in
                    ' its Catch.
                    If .dir_to_gps IsNot Nothing AndAlso Not Directory.Exists(.dir_to_gps) Then
                        Directory.CreateDirectory(.dir_to_gps)
                    End If
                    ' dir_to_emu receives every record file written by prs_save. The PIX subfolder
                    ' for images is not created here but later, on first use, in
                    ' prs_get_orderstate.
                    If .dir_to_emu IsNot Nothing AndAlso Not Directory.Exists(.dir_to_emu) Then
                        Directory.CreateDirectory(.dir_to_emu)
                    End If
                    If .dir_db IsNot Nothing AndAlso Not Directory.Exists(.dir_db) Then
                        Directory.CreateDirectory(.dir_db)
                    End If
                    If .dir_log IsNot Nothing AndAlso Not Directory.Exists(.dir_log) Then
                        Directory.CreateDirectory(.dir_log)
                    End If
                    If .dir_archiv_success IsNot Nothing AndAlso Not Directory.Exists(.dir_archiv_success) Then
                        Directory.CreateDirectory(.dir_archiv_success)
                    End If
                    If .dir_archiv_error IsNot Nothing AndAlso Not Directory.Exists(.dir_archiv_error) Then
                        Directory.CreateDirectory(.dir_archiv_error)
                    End If

                End With
                GlobalFunctions.puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, )
                Return True
            Catch ex As Exception
                ' All folders share this one Try, so creation stops at the first folder that
                ' fails. The folders created before it remain, and False is returned.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList
            Return True
        End Function
        Public Function puf_Load_StationStateList() As Boolean Implements IEmulation.puf_Load_StationStateList
            Try
                ' The station list read here is what pusf_Translate_StationID_GPS_to_EMU uses in
                ' prs_get_orderstate to turn a gateway status name into the number of a station
                ' status record.
                cls_Stationlist = GlobalFunctions.pusf_get_StationStateList(user, filename_stationstate)
                GlobalFunctions.puss_log_data(cls_EMU, "Stationsliste geladen.", dir_debug, )
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_TourStateList() As Boolean Implements IEmulation.puf_Load_TourStateList
            Try
                ' The tour list feeds pusf_Translate_TourID_GPS_to_EMU, which turns a gateway
                ' status name into the number of a tour status record.
                cls_Tourlist = GlobalFunctions.pusf_get_TourStateList(user, filename_tourstate)
                GlobalFunctions.puss_log_data(cls_EMU, "Tourliste geladen.", dir_debug, )
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Return True
        End Function
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            ' With an interval of 0 the thread returns at once; otherwise it only sleeps.
            If cls_EMU.Fmswatcher_interval = 0 Then
                Exit Sub
            End If
            Do
                Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval)
            Loop
        End Sub
        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Try
                ' cls_Vehiclelist.List is read by every vehicle ID translation in this class, in
                ' both directions, both when sending from files and when writing records back.
                cls_Vehiclelist = GlobalFunctions.pusf_get_VehicleList(user, filename_vehicle)
                GlobalFunctions.puss_log_data(cls_EMU, "Fahrzeugliste geladen.", dir_debug, )
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True
        End Function
        ''' <summary>
        ''' One pass over the top level of the folder; subfolders are not searched. Each file is
        ''' read, its first record chooses the handler, and the file is then deleted on success
        ''' (after an optional archive copy) or handed to puss_fail_file.
        ''' </summary>
        Private Sub prs_Add_Files(ByVal _dir As String)
            ' One Try covers the whole pass: an exception from FileCopy, Kill or anything else
            ' outside the handlers ends the pass, and the remaining files wait for the next pass
            ' of pus_Filewatcher.
            Try
                ' File names are collected once at the start of the pass. Files that arrive while
                ' the pass runs are picked up by the next pass.
                Dim fileDict = New Dictionary(Of String, String)

                ' GetFiles returns full paths. It throws for a missing folder, which the Catch
                ' logs, so that pass then handles no file.
                For Each NewFile In My.Computer.FileSystem.GetFiles(_dir, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim _file As IO.FileInfo = New IO.FileInfo(NewFile)
                    ' Full names are unique within one folder, so Add never meets a duplicate key.
                    fileDict.Add(_file.FullName, _file.Extension)
                Next
                For Each ktvp As KeyValuePair(Of String, String) In fileDict
                    ' Thread.Sleep takes milliseconds, so each file waits user.waitingTime ms
                    ' before it is read. A pass over n files takes at least n times that.
                    Threading.Thread.Sleep(user.waitingTime)
                    ' A new FileInfo is built for each file after its wait, so it describes the
                    ' file as it is at that moment rather than as it was when the folder was
                    ' listed.
                    Dim _fin As FileInfo = New FileInfo(ktvp.Key)
                    ' pusf_replace_invalid_data gets the file before it is read. prs_read then
                    ' opens it by path, so it reads whatever that call left on disk.
                    GlobalFunctions.pusf_replace_invalid_data(_fin)

                    prs_read(_fin.FullName)
                    Dim _lastTourNr As String = Nothing
                    Dim _FirstOfTour As Boolean = False
                    Dim _messageCreated As Boolean

                    ' Export creates its list together with the object, and prs_read never sets it
                    ' to Nothing, so this check only matters if other code replaces the list
                    ' through the public setter.
                    If cls_Export.List IsNot Nothing Then

                        ' Only the record at index 0 is dispatched. The handlers read the rest of
                        ' the file themselves through cls_Export.List.
                        For i As Integer = 0 To cls_Export.List.Count - 1
                            'Vorbereiten für Massenverarbeitung
                            'Erster Datensatzpaar erkannt

                            If i = 0 Then
                                _lastTourNr = cls_Export.List.Item(i).TourNr
                                _FirstOfTour = True
                            Else
                                _lastTourNr = cls_Export.List.Item(i).TourNr
                                _FirstOfTour = False

                            End If

                            If _FirstOfTour Then
                                ' A non-numeric Nummer becomes -1 and takes the Case Else below,
                                ' so the file goes the failure way and the pass goes on.
                                Dim autdialNr As Integer
                                If Not Integer.TryParse(cls_Export.List.Item(i).Nummer, autdialNr) Then autdialNr = -1
                                Select Case autdialNr
                                    Case 20
                                        ' prf_message_to_device sends only record 0; further
                                        ' records in a type 20 file are not looked at.
                                        _messageCreated = prf_message_to_device(i, _fin)
                                    ' A file that starts with a 40–59 record counts as done and is
                                    ' deleted without anything being sent.
                                    Case 40 To 49
                                        ' Wird nicht verarbeitet
                                        _messageCreated = True
                                    Case 50 To 59 'StationPositionsarten
                                        ' Wird nicht verarbeitet
                                        _messageCreated = True
                                    ' The whole 60–69 range goes to the same builder; the exact
                                    ' number within the range does not change the GPX it produces.
                                    Case 60 To 69
                                        _messageCreated = prf_Create_Tour_Order(i, _fin)
                                    ' 205 and 305 are cancellations. Their DELETE field names the
                                    ' tour.
                                    Case 205, 305
                                        ' DELETE is filled by prs_read from a "DELETE=" part. A
                                        ' 205 or 305 line without such a part hands Nothing to
                                        ' pusf_get_JobID.
                                        _messageCreated = prf_Job_Storno(i)
                                    Case Else
                                        ' Any other number is logged as an error and the file goes
                                        ' the failure way.
                                        GlobalFunctions.puss_log_data(cls_EMU, "Die Nummer der Datei konnte nicht verarbeitet werden.", dir_debug, True)
                                        _messageCreated = False
                                End Select
                            Else

                            End If
                        Next


                        ' An empty file adds no record, so _messageCreated keeps its default False
                        ' and the file goes to puss_fail_file.
                        If _messageCreated Then
                            ' File.Exists keeps the delete from throwing when the file has
                            ' vanished since it was read. In that case nothing is archived or
                            ' deleted, and the pass goes on.
                            If File.Exists(_fin.FullName) Then
                                ' Archiving is on only for the exact string "1". The copy comes
                                ' before Kill, so if the copy throws, the delete is skipped and
                                ' the file stays in the folder.
                                If cls_EMU.active_archiv_success = "1" Then
                                    FileCopy(_fin.FullName, pusf_archive_success_path(cls_EMU, _fin.Name))
                                End If
                                ' Deleting the source is what keeps the next pass from sending the
                                ' same file again. If Kill throws, for example because the file is
                                ' still open elsewhere, the pass ends and the file is read and
                                ' sent once more later.
                                Kill(_fin.FullName)
                            End If
                        Else
                            If File.Exists(_fin.FullName) Then
                                ' This loop keeps no list of failed files, so unless
                                ' puss_fail_file moves or removes the file, the next pass reads
                                ' and sends it again.
                                GlobalFunctions.puss_fail_file(_fin, user, cls_EMU)
                            End If
                        End If
                    End If

                Next
            Catch ex As Exception
                ' After this the method returns, and pus_Filewatcher sleeps and then starts a
                ' fresh pass with a new folder listing.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Cancels the job belonging to the tour number in the DELETE field. Returns True only when
        ''' the gateway answers return = -1.
        ''' </summary>
        Private Function prf_Job_Storno(index As Integer) As Boolean
            Try
                ' DELETE is taken from the record as it is. Nothing trims it, so spaces around the
                ' tour number reach pusf_get_JobID unchanged.
                GlobalFunctions.puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.List.Item(index).DELETE & " im Fileverzeichnis erkannt.", dir_debug, )
                ' If pusf_get_JobID itself returns Nothing, reading jobid below throws, and the
                ' Catch returns False.
                Dim _send = GlobalFunctions.pusf_get_JobID(cls_Export.List.Item(index).DELETE, user)
                Dim _return = False
                Dim objSend As Send = Nothing
                ' If no job id is found, nothing is sent and objSend stays Nothing. The file is
                ' then treated as failed without a log line of its own.
                If _send.jobid IsNot Nothing Then
                    ' pusf_Job_delete returns a Send whose return and reason fields carry the
                    ' gateway's answer. A Nothing result is treated below like a missing job id.
                    objSend = GlobalFunctions.pusf_Job_delete(_send.jobid, user)
                End If

                If objSend IsNot Nothing Then
                    ' As in the other send paths of this class, only -1 counts as success. Any
                    ' other value is logged together with the gateway's reason, and the file goes
                    ' the failure way.
                    If objSend.return = -1 Then
                        GlobalFunctions.puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.List.Item(index).DELETE & " erfolgreich ausgeführt.", dir_debug, )
                        _return = True
                    Else
                        GlobalFunctions.puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.List.Item(index).DELETE & " konnte nicht ausgeführt werden. Grund: " & objSend.reason, dir_debug, True)
                        _return = False
                    End If
                Else
                    _return = False
                End If
                Return _return
            Catch ex As Exception
                ' Any exception is logged and turned into False, so the caller hands the file to
                ' puss_fail_file.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Builds one GPX tour from the file. The record at index is the tour head. Each following
        ''' 40–49 record becomes one route point. The 50–59 records right after a station only add
        ''' text to the route comment. Returns False when the send fails or anything throws.
        ''' </summary>
        Private Function prf_Create_Tour_Order(ByVal index As Integer, ByVal _pfad As FileInfo) As Boolean
            ' The value returned on success or failure is set in the two send branches below; an
            ' exception skips them, and the Catch returns False.
            Dim _rtn As Boolean = True
            Try
                Dim tourHead As String = Nothing
                Dim tourRoute As String = Nothing
                Dim tourExtension As String = Nothing
                Dim tourFoot As String = Nothing
                ' "998" is written into the Typ extension of every route point this builder
                ' produces.
                Dim NewTypeOrderFrom As String = "998"
                Dim NewTypeOrderTo As String = "999"
                Dim pickup As String = "pickup"
                Dim deliver As String = "deliver"
                Dim pos As Integer = 1

                ' The head record's TourNr names the GPX and the route, and fills the head's
                ' TourID and the TourID of every route point, so all of them carry the same tour
                ' number.
                Dim _TourNumber As String = cls_Export.List.Item(index).TourNr
                Dim _TourDate As String = cls_Export.List.Item(index).TourDatum
                ' _applianceID is only used after a successful send, to fetch the vehicle's
                ' current position.
                Dim _applianceID As String = cls_Export.List.Item(index).Fahrzeug_ID
                Dim i_Next As Integer = index + 1
                ' The device texts are templates from cls_EMU that TexteErsetzen fills:
                ' Device_text_tour for the head, Device_text_tour_station for each station and
                ' Device_text_station_pickup for each 50–59 record, all appended to the route
                ' comment in file order.
                Dim AnliefText As String = cls_EMU.Device_text_tour
                Dim AbholText As String = cls_EMU.Device_text_station_pickup
                Dim LieferText As String = cls_EMU.Device_text_station_pickup
                Dim LeertransportText As String = cls_EMU.Device_text_station_deliver
                GlobalFunctions.puss_log_data(cls_EMU, "Tour(Auftrag) mit der Nummer " & _TourNumber & " im Fileverzeichnis erkannt.", dir_debug, )
                ' The cmt element is left open here. All texts are appended to tourHead until
                ' tourExtension closes it.
                tourHead = "<gpx><name>" & _TourNumber & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@taltabex.example</email><link>www.taltabex.example</link></author><copyright>TaltaBex GmbH</copyright><extensions><TourID>" & _TourNumber & "</TourID><ReferenzId>" & cls_Export.List.Item(index).Nachrichten_Nummer & "</ReferenzId></extensions><rte><name>" & _TourNumber & "</name><cmt>"

                ' _Tmp ends up pointing at the list item itself, not at a copy, since e is a
                ' class; the New e from the Dim is discarded at once.
                Dim _Tmp As New e
                ' The head text is filled from record 0, the file's first record. The caller
                ' always passes index 0, so this is the same record as the one at index.
                _Tmp = cls_Export.List.Item(0)
                tourHead &= TexteErsetzen(AnliefText, _Tmp)

                ' The For reuses i_Next as its counter, so it starts at index + 1, the value
                ' i_Next was declared with.
                For i_Next = i_Next To cls_Export.List.Count - 1
                    Dim _TourMessage As New e
                    Dim TourMessageList = New List(Of e)
                    Dim TextTmp As String
                    ' Only 40–49 records start a route point. Any other record adds nothing,
                    ' including a second 60–69 record, so one file gives exactly one tour.
                    If CInt(cls_Export.List.Item(i_Next).Nummer) >= 40 AndAlso CInt(cls_Export.List.Item(i_Next).Nummer) < 50 Then
                        TextTmp = cls_EMU.Device_text_tour_station
                        ' Each station's data is read from the list item itself; _TourMessage is
                        ' only a reference to it.
                        _TourMessage = cls_Export.List.Item(i_Next)

                        ' Each station's filled text follows the head text in the route comment,
                        ' in the order the stations appear in the file.
                        tourHead &= TexteErsetzen(TextTmp, _TourMessage)

                        tourRoute &= "<rtept>"

                        ' StationArt "10" becomes pickup and "20" becomes deliver. Any other value
                        ' leaves the route point without a type element.
                        If _TourMessage.StationArt = "10" Then
                            tourRoute &= "<type>" & pickup & "</type>"
                        ElseIf _TourMessage.StationArt = "20" Then
                            tourRoute &= "<type>" & deliver & "</type>"
                        End If

                        ' The description is laid out as name, " / ", street, a space, house
                        ' number, ", ", Plz, a space and town. Since prs_read puts a space before
                        ' every house number, street and number end up two spaces apart in the
                        ' result.
                        tourRoute &= "<description>" & pusf_xml_cdata(_TourMessage.StationLStName1) & " / " & pusf_xml_cdata(_TourMessage.StationLStStrasseName) & " " & pusf_xml_cdata(_TourMessage.StationLStStrasseNummer) & ", " & pusf_xml_cdata(_TourMessage.StationPlz) & " " & pusf_xml_cdata(_TourMessage.StationOrt) & "</description><extensions><street>" & _
                                     pusf_xml_cdata(_TourMessage.StationLStStrasseName) & " " & pusf_xml_cdata(_TourMessage.StationLStStrasseNummer) & "</street> <code>" & pusf_xml_cdata(_TourMessage.StationPlz) & "</code> <city>" & _
                                     pusf_xml_cdata(_TourMessage.StationOrt) & "</city> <country>" & pusf_xml_cdata(GlobalFunctions.pusf_check_country(_TourMessage.StationLkz)) & "</country>"

                        ' StationID is wrapped but TourID and DeviceID are not, and DeviceID
                        ' carries the file's own Fahrzeug_ID, not the gateway device id that
                        ' prf_Tour_Send puts into the request.
                        tourRoute &= "<TourID>" & _TourNumber & "</TourID><StationID>" &
                        pusf_xml_cdata(_TourMessage.Nachrichten_Nummer) & "</StationID><pos>" & pos.ToString & "</pos><DeviceID>" & _TourMessage.Fahrzeug_ID & "</DeviceID><Nummer>" & _TourMessage.Nummer & "</Nummer><Typ>" & NewTypeOrderFrom & "</Typ></extensions></rtept>"

                        ' A non-numeric Nummer in a following record throws in CInt inside this
                        ' Try and is swallowed, which ends the station's 50–59 run; the outer loop
                        ' then meets that same record, throws at its own CInt and fails the tour.
                        Try
                            ' The run of 50–59 records directly after a station belongs to that
                            ' station. The first record outside 50–59 ends the run.
                            For i_Next2 As Integer = i_Next + 1 To cls_Export.List.Count - 1
                                If CInt(cls_Export.List.Item(i_Next2).Nummer) >= 50 AndAlso CInt(cls_Export.List.Item(i_Next2).Nummer) < 60 Then
                                    Dim _tmpTourMessage = New e
                                    _tmpTourMessage = cls_Export.List.Item(i_Next2)
                                    TourMessageList.Add(_tmpTourMessage)
                                    ' AbholText is reloaded from cls_EMU for every record of the
                                    ' run, so each 50–59 record gets the same template, filled
                                    ' with its own values.
                                    AbholText = cls_EMU.Device_text_station_pickup
                                    tourHead &= TexteErsetzen(AbholText, _tmpTourMessage)
                                    ' In VB, changing the For counter inside the loop changes the
                                    ' iteration, so the outer loop does not look at the 50–59
                                    ' records consumed here.
                                    i_Next += 1
                                Else
                                    Exit For
                                End If
                            Next
                        Catch ex2 As Exception
                            'Kein weiterer Übergabeort vorhanden
                        End Try
                    End If
                Next

                ' Closes the cmt opened in the head, so every text must be added to tourHead
                ' before this.
                tourExtension = "</cmt><src>" & user.account & "</src><number>1</number><type>tour</type>"
                ' tourFoot closes both the route and the document, so nothing may be appended to
                ' tourHead after it.
                tourFoot = "</rte></gpx>"

                i_Next = index + 1
                ' The order is fixed: comment text, then src/number/type, then the route points,
                ' then the closing tags.
                tourHead &= tourExtension & tourRoute & tourFoot

                ' A bare "&" is not well-formed XML and would make XmlDocument.Load in
                ' prf_Tour_Send fail. Every "&" in names, texts and addresses therefore becomes "
                ' und ", so "A & B" is sent as "A  und  B". Station fields with "<" or ">" are
                ' put into CDATA by pusf_xml_cdata.
                tourHead = Regex.Replace(tourHead, "&", " und ")

                ' If prf_Tour_Send returns Nothing (XML load or send error), reading .return
                ' throws, and the Catch below returns False, so the file counts as failed.
                Dim _objsend = prf_Tour_Send(tourHead, index)
                If _objsend.return = -1 Then
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Auftrag) mit der Nummer " & _TourNumber & " wurde erfolgreich an das Gateway gesendet.", dir_debug, )
                    Dim sendPosition As Send = GlobalFunctions.pusf_get_position(_applianceID, user, False)
                    cls_Import = New Import

                    Dim _PosBreite = prf_Winsped_Convert_Position(sendPosition.lat, "N")
                    Dim _PosLaenge = prf_Winsped_Convert_Position(sendPosition.lon, "E")
                    With cls_Import
                        cls_Import = New Import

                        .Nummer = "115"
                        .Nachrichten_Nummer = cls_Export.List.Item(index).Nachrichten_Nummer
                        .Fahrzeug_ID = cls_Export.List.Item(index).Fahrzeug_ID
                        .Datum = Date.Now.ToString("yyyyMMdd")
                        .Zeit = Date.Now.ToString("HHmm")
                    End With

                    _rtn = True

                Else
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Auftrag) mit der Nummer " & _TourNumber & " konnte nicht an das Gateway gesendet werden. Grund: " & _objsend.reason, dir_debug, True)
                    _rtn = False
                End If
                Return _rtn

            Catch ex As Exception
                ' Errors from CInt, TexteErsetzen's callers, the position lookup or the result
                ' reading all end here, are logged, and make the file count as failed.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fills a device text template. Every placeholder from LstProperties, written with its
        ''' angle brackets such as "&lt;TourNr&gt;", is replaced with the record's value.
        ''' Placeholders still left after that are removed.
        ''' </summary>
        Private Function TexteErsetzen(_Text As String, TmpWinSped As e) As String
            ' msg carries the text from field to field, so every replacement works on the result
            ' of the ones before it. Example: "Tour <TourNr> / <PAL> Paletten" with TourNr "T7"
            ' and PAL "3" becomes "Tour T7 / 3 Paletten".
            Dim msg As String = _Text
            ' Each placeholder includes both brackets, so no placeholder contains another ("<PAL>"
            ' and "<PALAnz>" stay distinct). The order of LstProperties matters only when a
            ' substituted value itself contains placeholder text, which a later field then
            ' replaces.
            For Each _field As String In LstProperties
                ' Each field runs in its own Try. If one replacement throws, msg stays as it was
                ' for that field and the loop goes on.
                Try
                    Dim newmsg As String = msg
                    If _field = "<Nummer>" Then
                        ' VB's Replace compares case-sensitively unless told otherwise, so
                        ' "<nummer>" written in lower case in a template is neither filled here
                        ' nor removed by the second pass.
                        newmsg = Replace(msg, "<Nummer>", TmpWinSped.Nummer)
                    End If
                    If _field = "<Datum>" Then
                        ' Replace changes every occurrence, so a placeholder used twice in one
                        ' template is filled in both places.
                        newmsg = Replace(msg, "<Datum>", TmpWinSped.Datum)
                    End If
                    If _field = "<Zeit>" Then
                        ' The value goes in exactly as the file gave it; dates, times and
                        ' coordinates are not reformatted here.
                        newmsg = Replace(msg, "<Zeit>", TmpWinSped.Zeit)
                    End If
                    If _field = "<Fahrzeug_ID>" Then
                        newmsg = Replace(msg, "<Fahrzeug_ID>", TmpWinSped.Fahrzeug_ID)
                    End If
                    If _field = "<Nachrichten_Nummer>" Then
                        newmsg = Replace(msg, "<Nachrichten_Nummer>", TmpWinSped.Nachrichten_Nummer)
                    End If
                    If _field = "<Fahrertext>" Then
                        newmsg = Replace(msg, "<Fahrertext>", TmpWinSped.Fahrertext)
                    End If

                    If _field = "<PosBreite>" Then
                        ' For incoming records PosBreite is the raw text from the "PosBreite="
                        ' part, not the seven-digit form that prf_Winsped_Convert_Position
                        ' produces for outgoing records.
                        newmsg = Replace(msg, "<PosBreite>", TmpWinSped.PosBreite)
                    End If
                    If _field = "<PosLaenge>" Then
                        newmsg = Replace(msg, "<PosLaenge>", TmpWinSped.PosLaenge)
                    End If
                    If _field = "<AufNr>" Then
                        newmsg = Replace(msg, "<AufNr>", TmpWinSped.AufNr)
                    End If
                    If _field = "<BelVonDat>" Then
                        newmsg = Replace(msg, "<BelVonDat>", TmpWinSped.BelVonDat)
                    End If
                    If _field = "<BelBisDat>" Then
                        newmsg = Replace(msg, "<BelBisDat>", TmpWinSped.BelBisDat)
                    End If
                    If _field = "<AbgOrt>" Then
                        newmsg = Replace(msg, "<AbgOrt>", TmpWinSped.AbgOrt)
                    End If
                    If _field = "<EmgOrt>" Then
                        newmsg = Replace(msg, "<EmgOrt>", TmpWinSped.EmgOrt)
                    End If
                    If _field = "<TatsGew>" Then
                        newmsg = Replace(msg, "<TatsGew>", TmpWinSped.TatsGew)
                    End If
                    If _field = "<Inhalt>" Then
                        newmsg = Replace(msg, "<Inhalt>", TmpWinSped.Inhalt)
                    End If
                    If _field = "<KunAbsName1>" Then
                        newmsg = Replace(msg, "<KunAbsName1>", TmpWinSped.KunAbsName1)
                    End If
                    If _field = "<KunAbsStrasse>" Then
                        newmsg = Replace(msg, "<KunAbsStrasse>", TmpWinSped.KunAbsStrasse)
                    End If
                    If _field = "<AbgLkz>" Then
                        newmsg = Replace(msg, "<AbgLkz>", TmpWinSped.AbgLkz)
                    End If
                    If _field = "<AbgPlz>" Then
                        newmsg = Replace(msg, "<AbgPlz>", TmpWinSped.AbgPlz)
                    End If
                    If _field = "<AbgBreite>" Then
                        newmsg = Replace(msg, "<AbgBreite>", TmpWinSped.AbgBreite)
                    End If
                    If _field = "<AbgLaenge>" Then
                        newmsg = Replace(msg, "<AbgLaenge>", TmpWinSped.AbgLaenge)
                    End If
                    If _field = "<BelVonZeit>" Then
                        newmsg = Replace(msg, "<BelVonZeit>", TmpWinSped.BelVonZeit)
                    End If
                    If _field = "<BelBisZeit>" Then
                        newmsg = Replace(msg, "<BelBisZeit>", TmpWinSped.BelBisZeit)
                    End If
                    If _field = "<KunEmpName1>" Then
                        newmsg = Replace(msg, "<KunEmpName1>", TmpWinSped.KunEmpName1)
                    End If
                    If _field = "<KunEmpStrasse>" Then
                        newmsg = Replace(msg, "<KunEmpStrasse>", TmpWinSped.KunEmpStrasse)
                    End If
                    If _field = "<EmgLkz>" Then
                        newmsg = Replace(msg, "<EmgLkz>", TmpWinSped.EmgLkz)
                    End If
                    If _field = "<EmgPlz>" Then
                        newmsg = Replace(msg, "<EmgPlz>", TmpWinSped.EmgPlz)
                    End If
                    If _field = "<EmgBreite>" Then
                        newmsg = Replace(msg, "<EmgBreite>", TmpWinSped.EmgBreite)
                    End If
                    If _field = "<EmgLaenge>" Then
                        newmsg = Replace(msg, "<EmgLaenge>", TmpWinSped.EmgLaenge)
                    End If
                    If _field = "<EntVonDat>" Then
                        newmsg = Replace(msg, "<EntVonDat>", TmpWinSped.EntVonDat)
                    End If
                    If _field = "<EntBisDat>" Then
                        newmsg = Replace(msg, "<EntBisDat>", TmpWinSped.EntBisDat)
                    End If
                    If _field = "<EntVonZeit>" Then
                        newmsg = Replace(msg, "<EntVonZeit>", TmpWinSped.EntVonZeit)
                    End If
                    If _field = "<EntBisZeit>" Then
                        newmsg = Replace(msg, "<EntBisZeit>", TmpWinSped.EntBisZeit)
                    End If
                    If _field = "<PALAnz>" Then
                        newmsg = Replace(msg, "<PALAnz>", TmpWinSped.PALAnz)
                    End If
                    If _field = "<PAL>" Then
                        newmsg = Replace(msg, "<PAL>", TmpWinSped.PAL)
                    End If
                    If _field = "<TourNr>" Then
                        ' In a station text this is the station record's own TourNr, which can
                        ' differ from the head's, since each call gets only the one record it
                        ' fills from.
                        newmsg = Replace(msg, "<TourNr>", TmpWinSped.TourNr)
                    End If
                    If _field = "<TourDatum>" Then
                        newmsg = Replace(msg, "<TourDatum>", TmpWinSped.TourDatum)
                    End If
                    If _field = "<BelBreite>" Then
                        newmsg = Replace(msg, "<BelBreite>", TmpWinSped.BelBreite)
                    End If
                    If _field = "<BelLaenge>" Then
                        newmsg = Replace(msg, "<BelLaenge>", TmpWinSped.BelLaenge)
                    End If
                    If _field = "<AufInfo>" Then
                        newmsg = Replace(msg, "<AufInfo>", TmpWinSped.AufInfo)
                    End If
                    If _field = "<TxtInfo>" Then
                        newmsg = Replace(msg, "<TxtInfo>", TmpWinSped.TxtInfo)
                    End If
                    If _field = "<TxtAnlief>" Then
                        newmsg = Replace(msg, "<TxtAnlief>", TmpWinSped.TxtAnlief)
                    End If
                    If _field = "<Free1>" Then
                        newmsg = Replace(msg, "<Free1>", TmpWinSped.Free1)
                    End If
                    If _field = "<AufIntNr>" Then
                        newmsg = Replace(msg, "<AufIntNr>", TmpWinSped.AufIntNr)
                    End If
                    If _field = "<AufPosNr>" Then
                        newmsg = Replace(msg, "<AufPosNr>", TmpWinSped.AufPosNr)
                    End If
                    If _field = "<BelNr>" Then
                        newmsg = Replace(msg, "<BelNr>", TmpWinSped.BelNr)
                    End If
                    If _field = "<BelLkz>" Then
                        newmsg = Replace(msg, "<BelLkz>", TmpWinSped.BelLkz)
                    End If
                    If _field = "<BelPlz>" Then
                        newmsg = Replace(msg, "<BelPlz>", TmpWinSped.BelPlz)
                    End If
                    If _field = "<BelOrt>" Then
                        newmsg = Replace(msg, "<BelOrt>", TmpWinSped.BelOrt)
                    End If
                    If _field = "<KunBelLStName1>" Then
                        newmsg = Replace(msg, "<KunBelLStName1>", TmpWinSped.KunBelLStName1)
                    End If
                    If _field = "<KunBelLStName2>" Then
                        newmsg = Replace(msg, "<KunBelLStName2>", TmpWinSped.KunBelLStName2)
                    End If
                    If _field = "<KunBelLStStrasse>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasse>", TmpWinSped.KunBelLStStrasse)
                    End If
                    If _field = "<BelLkzISO>" Then
                        newmsg = Replace(msg, "<BelLkzISO>", TmpWinSped.BelLkzISO)
                    End If
                    If _field = "<EmgLkzISO>" Then
                        newmsg = Replace(msg, "<EmgLkzISO>", TmpWinSped.EmgLkzISO)
                    End If
                    If _field = "<VPE>" Then
                        newmsg = Replace(msg, "<VPE>", TmpWinSped.VPE)
                    End If
                    If _field = "<VPEAnz>" Then
                        newmsg = Replace(msg, "<VPEAnz>", TmpWinSped.VPEAnz)
                    End If
                    If _field = "<KunUrAbsName1>" Then
                        ' The placeholder is written "<KunUrAbsName1>" while the property is
                        ' KunUrAbsNAme1; templates go by the placeholder spelling only.
                        newmsg = Replace(msg, "<KunUrAbsName1>", TmpWinSped.KunUrAbsNAme1)
                    End If
                    If _field = "<KunUrAbsStrasse>" Then
                        newmsg = Replace(msg, "<KunUrAbsStrasse>", TmpWinSped.KunUrAbsStrasse)
                    End If
                    If _field = "<KunUrAbsLkz>" Then
                        newmsg = Replace(msg, "<KunUrAbsLkz>", TmpWinSped.KunUrAbsLkz)
                    End If
                    If _field = "<KunUrAbsPlz>" Then
                        newmsg = Replace(msg, "<KunUrAbsPlz>", TmpWinSped.KunUrAbsPlz)
                    End If
                    If _field = "<KunUrAbsOrt>" Then
                        newmsg = Replace(msg, "<KunUrAbsOrt>", TmpWinSped.KunUrAbsOrt)
                    End If
                    If _field = "<KunEndEmpName1>" Then
                        newmsg = Replace(msg, "<KunEndEmpName1>", TmpWinSped.KunEndEmpName1)
                    End If
                    If _field = "<KunEndEmpStrasse>" Then
                        newmsg = Replace(msg, "<KunEndEmpStrasse>", TmpWinSped.KunEndEmpStrasse)
                    End If
                    If _field = "<KunEndEmpLkz>" Then
                        newmsg = Replace(msg, "<KunEndEmpLkz>", TmpWinSped.KunEndEmpLkz)
                    End If
                    If _field = "<KunEndEmpPlz>" Then
                        newmsg = Replace(msg, "<KunEndEmpPlz>", TmpWinSped.KunEndEmpPlz)
                    End If
                    If _field = "<KunEndEmpOrt>" Then
                        newmsg = Replace(msg, "<KunEndEmpOrt>", TmpWinSped.KunEndEmpOrt)
                    End If
                    If _field = "<KunEmpLStName1>" Then
                        newmsg = Replace(msg, "<KunEmpLStName1>", TmpWinSped.KunEmpLStName1)
                    End If
                    If _field = "<KunEmpLStName2>" Then
                        newmsg = Replace(msg, "<KunEmpLStName2>", TmpWinSped.KunEmpLStName2)
                    End If
                    If _field = "<KunEmpLStStrasseName>" Then
                        newmsg = Replace(msg, "<KunEmpLStStrasseName>", TmpWinSped.KunEmpLStStrasseName)
                    End If
                    If _field = "<KunEmpLStStrasseNummer>" Then
                        newmsg = Replace(msg, "<KunEmpLStStrasseNummer>", TmpWinSped.KunEmpLStStrasseNummer)
                    End If
                    If _field = "<KunBelLStStrasseName>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasseName>", TmpWinSped.KunBelLStStrasseName)
                    End If
                    If _field = "<KunBelLStStrasseNummer>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasseNummer>", TmpWinSped.KunBelLStStrasseNummer)
                    End If
                    If _field = "<RefNr>" Then
                        newmsg = Replace(msg, "<RefNr>", TmpWinSped.RefNr)
                    End If
                    If _field = "<LiefNr>" Then
                        newmsg = Replace(msg, "<LiefNr>", TmpWinSped.LiefNr)
                    End If
                    If _field = "<KommNr>" Then
                        newmsg = Replace(msg, "<KommNr>", TmpWinSped.KommNr)
                    End If

                    ' Only "10" and "20" are translated. With any other StationArt the placeholder
                    ' stays, and the second pass removes it.
                    If _field = "<StationArt>" Then
                        If TmpWinSped.StationArt = "10" Then
                            ' "Ladeort" for "10" and "Entladeort" for "20" go with the pickup and
                            ' deliver types that prf_Create_Tour_Order gives route points with the
                            ' same codes.
                            newmsg = Replace(msg, "<StationArt>", "Ladeort")
                        ElseIf TmpWinSped.StationArt = "20" Then
                            newmsg = Replace(msg, "<StationArt>", "Entladeort")
                        End If
                    End If
                    If _field = "<StationPosNr>" Then
                        newmsg = Replace(msg, "<StationPosNr>", TmpWinSped.StationPosNr)
                    End If
                    If _field = "<StationLStName1>" Then
                        newmsg = Replace(msg, "<StationLStName1>", TmpWinSped.StationLStName1)
                    End If
                    If _field = "<StationLStName2>" Then
                        newmsg = Replace(msg, "<StationLStName2>", TmpWinSped.StationLStName2)
                    End If
                    If _field = "<StationLSTStrasse>" Then
                        ' prs_read fills StationLStStrasse from a "StationLSTStrasse=" part, the
                        ' same spelling as this placeholder.
                        newmsg = Replace(msg, "<StationLSTStrasse>", TmpWinSped.StationLStStrasse)
                    End If
                    If _field = "<StationLStStrasseName>" Then
                        newmsg = Replace(msg, "<StationLStStrasseName>", TmpWinSped.StationLStStrasseName)
                    End If
                    If _field = "<StationLStStrasseNummer>" Then
                        ' The house number keeps the leading space prs_read adds, so a template
                        ' with "<StationLStStrasseName> <StationLStStrasseNummer>" gets two spaces
                        ' between street and number.
                        newmsg = Replace(msg, "<StationLStStrasseNummer>", TmpWinSped.StationLStStrasseNummer)
                    End If
                    If _field = "<StationLkz>" Then
                        newmsg = Replace(msg, "<StationLkz>", TmpWinSped.StationLkz)
                    End If
                    If _field = "<StationPlz>" Then
                        newmsg = Replace(msg, "<StationPlz>", TmpWinSped.StationPlz)
                    End If
                    If _field = "<StationOrt>" Then
                        newmsg = Replace(msg, "<StationOrt>", TmpWinSped.StationOrt)
                    End If
                    If _field = "<StationBreite>" Then
                        newmsg = Replace(msg, "<StationBreite>", TmpWinSped.StationBreite)
                    End If
                    If _field = "<StationLaenge>" Then
                        newmsg = Replace(msg, "<StationLaenge>", TmpWinSped.StationLaenge)
                    End If
                    If _field = "<StationVonDat>" Then
                        newmsg = Replace(msg, "<StationVonDat>", TmpWinSped.StationVonDat)
                    End If
                    If _field = "<StationVonZeit>" Then
                        newmsg = Replace(msg, "<StationVonZeit>", TmpWinSped.StationVonZeit)
                    End If
                    If _field = "<StationBisDat>" Then
                        newmsg = Replace(msg, "<StationBisDat>", TmpWinSped.StationBisDat)
                    End If
                    If _field = "<StationBisZeit>" Then
                        newmsg = Replace(msg, "<StationBisZeit>", TmpWinSped.StationBisZeit)
                    End If

                    ' At most one branch matches per field, since all field names are distinct, so
                    ' newmsg holds a single field's change when it is taken over here.
                    msg = newmsg
                Catch ex As Exception

                End Try
            Next

            ' Second pass: removes every placeholder the first pass left, such as "<StationArt>"
            ' with an unknown code. A name added to LstProperties without a branch in both passes
            ' is neither filled nor removed.
            For Each _field As String In LstProperties
                Try
                    ' newmsg starts as msg, so a field without a matching branch here passes the
                    ' text on unchanged.
                    Dim newmsg As String = msg
                    If _field = "<Nummer>" Then
                        ' This pass cannot tell template text from inserted values: if a record
                        ' value itself contains a placeholder such as "<TourNr>", it is removed
                        ' here along with any leftover from the template.
                        newmsg = Replace(msg, "<Nummer>", "")
                    End If
                    If _field = "<Datum>" Then
                        newmsg = Replace(msg, "<Datum>", "")
                    End If
                    If _field = "<Zeit>" Then
                        newmsg = Replace(msg, "<Zeit>", "")
                    End If
                    If _field = "<Fahrzeug_ID>" Then
                        newmsg = Replace(msg, "<Fahrzeug_ID>", "")
                    End If
                    If _field = "<Nachrichten_Nummer>" Then
                        newmsg = Replace(msg, "<Nachrichten_Nummer>", "")
                    End If
                    If _field = "<Fahrertext>" Then
                        newmsg = Replace(msg, "<Fahrertext>", "")
                    End If

                    If _field = "<PosBreite>" Then
                        newmsg = Replace(msg, "<PosBreite>", "")
                    End If
                    If _field = "<PosLaenge>" Then
                        newmsg = Replace(msg, "<PosLaenge>", "")
                    End If
                    If _field = "<AufNr>" Then
                        newmsg = Replace(msg, "<AufNr>", "")
                    End If
                    If _field = "<BelVonDat>" Then
                        newmsg = Replace(msg, "<BelVonDat>", "")
                    End If
                    If _field = "<BelBisDat>" Then
                        newmsg = Replace(msg, "<BelBisDat>", "")
                    End If
                    If _field = "<AbgOrt>" Then
                        newmsg = Replace(msg, "<AbgOrt>", "")
                    End If
                    If _field = "<EmgOrt>" Then
                        newmsg = Replace(msg, "<EmgOrt>", "")
                    End If
                    If _field = "<TatsGew>" Then
                        newmsg = Replace(msg, "<TatsGew>", "")
                    End If
                    If _field = "<Inhalt>" Then
                        newmsg = Replace(msg, "<Inhalt>", "")
                    End If
                    If _field = "<KunAbsName1>" Then
                        newmsg = Replace(msg, "<KunAbsName1>", "")
                    End If
                    If _field = "<KunAbsStrasse>" Then
                        newmsg = Replace(msg, "<KunAbsStrasse>", "")
                    End If
                    If _field = "<AbgLkz>" Then
                        newmsg = Replace(msg, "<AbgLkz>", "")
                    End If
                    If _field = "<AbgPlz>" Then
                        newmsg = Replace(msg, "<AbgPlz>", "")
                    End If
                    If _field = "<AbgBreite>" Then
                        newmsg = Replace(msg, "<AbgBreite>", "")
                    End If
                    If _field = "<AbgLaenge>" Then
                        newmsg = Replace(msg, "<AbgLaenge>", "")
                    End If
                    If _field = "<BelVonZeit>" Then
                        newmsg = Replace(msg, "<BelVonZeit>", "")
                    End If
                    If _field = "<BelBisZeit>" Then
                        newmsg = Replace(msg, "<BelBisZeit>", "")
                    End If
                    If _field = "<KunEmpName1>" Then
                        newmsg = Replace(msg, "<KunEmpName1>", "")
                    End If
                    If _field = "<KunEmpStrasse>" Then
                        newmsg = Replace(msg, "<KunEmpStrasse>", "")
                    End If
                    If _field = "<EmgLkz>" Then
                        newmsg = Replace(msg, "<EmgLkz>", "")
                    End If
                    If _field = "<EmgPlz>" Then
                        newmsg = Replace(msg, "<EmgPlz>", "")
                    End If
                    If _field = "<EmgBreite>" Then
                        newmsg = Replace(msg, "<EmgBreite>", "")
                    End If
                    If _field = "<EmgLaenge>" Then
                        newmsg = Replace(msg, "<EmgLaenge>", "")
                    End If
                    If _field = "<EntVonDat>" Then
                        newmsg = Replace(msg, "<EntVonDat>", "")
                    End If
                    If _field = "<EntBisDat>" Then
                        newmsg = Replace(msg, "<EntBisDat>", "")
                    End If
                    If _field = "<EntVonZeit>" Then
                        newmsg = Replace(msg, "<EntVonZeit>", "")
                    End If
                    If _field = "<EntBisZeit>" Then
                        newmsg = Replace(msg, "<EntBisZeit>", "")
                    End If
                    If _field = "<PALAnz>" Then
                        newmsg = Replace(msg, "<PALAnz>", "")
                    End If
                    If _field = "<PAL>" Then
                        ' Removing "<PAL>" leaves "<PALAnz>" untouched, since the closing bracket
                        ' makes them different strings; "<PALAnz>" has its own branch above.
                        newmsg = Replace(msg, "<PAL>", "")
                    End If
                    If _field = "<TourNr>" Then
                        newmsg = Replace(msg, "<TourNr>", "")
                    End If
                    If _field = "<TourDatum>" Then
                        newmsg = Replace(msg, "<TourDatum>", "")
                    End If
                    If _field = "<BelBreite>" Then
                        newmsg = Replace(msg, "<BelBreite>", "")
                    End If
                    If _field = "<BelLaenge>" Then
                        newmsg = Replace(msg, "<BelLaenge>", "")
                    End If
                    If _field = "<AufInfo>" Then
                        newmsg = Replace(msg, "<AufInfo>", "")
                    End If
                    If _field = "<TxtInfo>" Then
                        newmsg = Replace(msg, "<TxtInfo>", "")
                    End If
                    If _field = "<TxtAnlief>" Then
                        newmsg = Replace(msg, "<TxtAnlief>", "")
                    End If
                    If _field = "<Free1>" Then
                        newmsg = Replace(msg, "<Free1>", "")
                    End If
                    If _field = "<AufIntNr>" Then
                        newmsg = Replace(msg, "<AufIntNr>", "")
                    End If
                    If _field = "<AufPosNr>" Then
                        newmsg = Replace(msg, "<AufPosNr>", "")
                    End If
                    If _field = "<BelNr>" Then
                        newmsg = Replace(msg, "<BelNr>", "")
                    End If
                    If _field = "<BelLkz>" Then
                        newmsg = Replace(msg, "<BelLkz>", "")
                    End If
                    If _field = "<BelPlz>" Then
                        newmsg = Replace(msg, "<BelPlz>", "")
                    End If
                    If _field = "<BelOrt>" Then
                        newmsg = Replace(msg, "<BelOrt>", "")
                    End If
                    If _field = "<KunBelLStName1>" Then
                        newmsg = Replace(msg, "<KunBelLStName1>", "")
                    End If
                    If _field = "<KunBelLStName2>" Then
                        newmsg = Replace(msg, "<KunBelLStName2>", "")
                    End If
                    If _field = "<KunBelLStStrasse>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasse>", "")
                    End If
                    If _field = "<BelLkzISO>" Then
                        newmsg = Replace(msg, "<BelLkzISO>", "")
                    End If
                    If _field = "<EmgLkzISO>" Then
                        newmsg = Replace(msg, "<EmgLkzISO>", "")
                    End If
                    If _field = "<VPE>" Then
                        newmsg = Replace(msg, "<VPE>", "")
                    End If
                    If _field = "<VPEAnz>" Then
                        newmsg = Replace(msg, "<VPEAnz>", "")
                    End If
                    If _field = "<KunUrAbsName1>" Then
                        newmsg = Replace(msg, "<KunUrAbsName1>", "")
                    End If
                    If _field = "<KunUrAbsStrasse>" Then
                        newmsg = Replace(msg, "<KunUrAbsStrasse>", "")
                    End If
                    If _field = "<KunUrAbsLkz>" Then
                        newmsg = Replace(msg, "<KunUrAbsLkz>", "")
                    End If
                    If _field = "<KunUrAbsPlz>" Then
                        newmsg = Replace(msg, "<KunUrAbsPlz>", "")
                    End If
                    If _field = "<KunUrAbsOrt>" Then
                        newmsg = Replace(msg, "<KunUrAbsOrt>", "")
                    End If
                    If _field = "<KunEndEmpName1>" Then
                        newmsg = Replace(msg, "<KunEndEmpName1>", "")
                    End If
                    If _field = "<KunEndEmpStrasse>" Then
                        newmsg = Replace(msg, "<KunEndEmpStrasse>", "")
                    End If
                    If _field = "<KunEndEmpLkz>" Then
                        newmsg = Replace(msg, "<KunEndEmpLkz>", "")
                    End If
                    If _field = "<KunEndEmpPlz>" Then
                        newmsg = Replace(msg, "<KunEndEmpPlz>", "")
                    End If
                    If _field = "<KunEndEmpOrt>" Then
                        newmsg = Replace(msg, "<KunEndEmpOrt>", "")
                    End If
                    If _field = "<KunEmpLStName1>" Then
                        newmsg = Replace(msg, "<KunEmpLStName1>", "")
                    End If
                    If _field = "<KunEmpLStName2>" Then
                        newmsg = Replace(msg, "<KunEmpLStName2>", "")
                    End If
                    If _field = "<KunEmpLStStrasseName>" Then
                        newmsg = Replace(msg, "<KunEmpLStStrasseName>", "")
                    End If
                    If _field = "<KunEmpLStStrasseNummer>" Then
                        newmsg = Replace(msg, "<KunEmpLStStrasseNummer>", "")
                    End If
                    If _field = "<KunBelLStStrasseName>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasseName>", "")
                    End If
                    If _field = "<KunBelLStStrasseNummer>" Then
                        newmsg = Replace(msg, "<KunBelLStStrasseNummer>", "")
                    End If
                    If _field = "<RefNr>" Then
                        newmsg = Replace(msg, "<RefNr>", "")
                    End If
                    If _field = "<LiefNr>" Then
                        newmsg = Replace(msg, "<LiefNr>", "")
                    End If
                    If _field = "<KommNr>" Then
                        newmsg = Replace(msg, "<KommNr>", "")
                    End If

                    If _field = "<StationPosNr>" Then
                        newmsg = Replace(msg, "<StationPosNr>", "")
                    End If
                    If _field = "<StationArt>" Then
                        newmsg = Replace(msg, "<StationArt>", "")
                    End If
                    If _field = "<StationLStName1>" Then
                        newmsg = Replace(msg, "<StationLStName1>", "")
                    End If
                    If _field = "<StationLStName2>" Then
                        newmsg = Replace(msg, "<StationLStName2>", "")
                    End If
                    If _field = "<StationLSTStrasse>" Then
                        newmsg = Replace(msg, "<StationLSTStrasse>", "")
                    End If
                    If _field = "<StationLStStrasseName>" Then
                        newmsg = Replace(msg, "<StationLStStrasseName>", "")
                    End If
                    If _field = "<StationLStStrasseNummer>" Then
                        newmsg = Replace(msg, "<StationLStStrasseNummer>", "")
                    End If
                    If _field = "<StationLkz>" Then
                        newmsg = Replace(msg, "<StationLkz>", "")
                    End If
                    If _field = "<StationPlz>" Then
                        newmsg = Replace(msg, "<StationPlz>", "")
                    End If
                    If _field = "<StationOrt>" Then
                        newmsg = Replace(msg, "<StationOrt>", "")
                    End If
                    If _field = "<StationBreite>" Then
                        newmsg = Replace(msg, "<StationBreite>", "")
                    End If
                    If _field = "<StationLaenge>" Then
                        newmsg = Replace(msg, "<StationLaenge>", "")
                    End If
                    If _field = "<StationVonDat>" Then
                        newmsg = Replace(msg, "<StationVonDat>", "")
                    End If
                    If _field = "<StationVonZeit>" Then
                        newmsg = Replace(msg, "<StationVonZeit>", "")
                    End If
                    If _field = "<StationBisDat>" Then
                        newmsg = Replace(msg, "<StationBisDat>", "")
                    End If
                    If _field = "<StationBisZeit>" Then
                        newmsg = Replace(msg, "<StationBisZeit>", "")
                    End If

                    msg = newmsg
                Catch ex As Exception

                End Try
            Next
            For Each _field As String In LstProperties
                Try
                    Dim newmsg As String = msg
                    If _field = "<" Then
                        newmsg = Replace(msg, "<", "")
                    End If
                    If _field = ">" Then
                        newmsg = Replace(msg, ">", "")
                    End If
                    msg = newmsg
                Catch ex As Exception

                End Try
            Next
            Return msg
        End Function
        Private Function SetDeviceText(_Text As String) As String

        End Function
        ''' <summary>
        ''' Builds a GPX tour in which every 50–59 record after the head yields two route points: a
        ''' pickup from the sender fields with Typ "998" and a delivery from the receiver fields
        ''' with Typ "999". The route comment is written inline instead of through TexteErsetzen;
        ''' sending and result handling follow prf_Create_Tour_Order.
        ''' </summary>
        Private Function prf_Create_Tour_Order_ALT(ByVal index As Integer, ByVal _pfad As FileInfo) As Boolean
            Dim _rtn As Boolean = True
            Try
                Dim tourHead As String = Nothing
                Dim tourRoute As String = Nothing
                Dim tourExtension As String = Nothing
                Dim tourFoot As String = Nothing
                Dim NewTypeOrderFrom As String = "998"
                Dim NewTypeOrderTo As String = "999"
                Dim pickup As String = "pickup"
                Dim deliver As String = "deliver"
                Dim pos As Integer = 1

                Dim _TourNumber As String = cls_Export.List.Item(index).TourNr
                Dim _TourDate As String = cls_Export.List.Item(index).TourDatum
                Dim _applianceID As String = cls_Export.List.Item(index).Fahrzeug_ID

                GlobalFunctions.puss_log_data(cls_EMU, "Tour(Auftrag) mit der Nummer " & _TourNumber & " im Fileverzeichnis erkannt.", dir_debug, )

                ' The comment opens with fixed lines for tour number, tour date and the head's
                ' Fahrertext, separated by vbCr; after the first line a vbLf comes before the
                ' vbCr.
                tourHead = "<gpx><name>" & _TourNumber & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@taltabex.example</email><link>www.taltabex.example</link></author><copyright>TaltaBex GmbH</copyright><extensions><TourID>" & _
                           _TourNumber & "</TourID><ReferenzId>" & cls_Export.List.Item(index).Nachrichten_Nummer & "</ReferenzId></extensions><rte><name>" & _TourNumber & "</name><cmt>===Neue Tour mit der Nummer: " & _TourNumber & vbLf & vbCr & "Tournummer: " & cls_Export.List.Item(index).TourNr & vbCr & _
                           "Tourdatum: " & cls_Export.List.Item(index).TourDatum & vbCr & cls_Export.List.Item(index).Fahrertext & vbCr & vbCr & "=======================" & vbCr


                tourExtension = "</cmt><src>" & user.account & "</src><number>1</number><type>tour</type>"

                tourFoot = "</rte></gpx>"

                Dim i_Next As Integer = index + 1

                ' The For reuses i_Next, declared just above with index + 1 as its start.
                For i_Next = i_Next To cls_Export.List.Count - 1

                    ' The route ends at the first record outside 50–59, so nothing after it is
                    ' read, not even further 50–59 records.
                    If CInt(cls_Export.List.Item(i_Next).Nummer) < 50 OrElse CInt(cls_Export.List.Item(i_Next).Nummer) > 59 Then
                        Exit For
                    End If

                    Dim _TourMessage As e = cls_Export.List.Item(i_Next)
                    ' Pickup point: the description joins KunAbsName1, KunAbsStrasse, AbgPlz and
                    ' AbgOrt, and the extensions repeat street, Plz and town, plus the country
                    ' from AbgLkz through pusf_check_country.
                    tourRoute &= "<rtept><type>" & pickup & "</type><description>" & _TourMessage.KunAbsName1 & " / " & _TourMessage.KunAbsStrasse & " " & _TourMessage.AbgPlz & " " & _TourMessage.AbgOrt & "</description><extensions><street>" & _
                                 _TourMessage.KunAbsStrasse & "</street> <code>" & _TourMessage.AbgPlz & "</code> <city>" & _TourMessage.AbgOrt & "</city> <country>" & GlobalFunctions.pusf_check_country(_TourMessage.AbgLkz) & "</country>"
                    tourRoute &= "<TourID>" & _TourNumber & "</TourID><StationID>" &
                    _TourMessage.Nachrichten_Nummer & "</StationID><pos>" & pos.ToString & "</pos><DeviceID>" & _TourMessage.Fahrzeug_ID & "</DeviceID><Nummer>" & _TourMessage.Nummer & "</Nummer><Typ>" & NewTypeOrderFrom & "</Typ></extensions></rtept>"

                    ' For each record the comment gets a pickup block with the sender's name,
                    ' street and a "Lkz Plz Ort" line, followed by a blank line.
                    tourHead &= "Abholadresse: " & vbCr &
                                _TourMessage.KunAbsName1 & vbCr &
                                _TourMessage.KunAbsStrasse & vbCr &
                               _TourMessage.AbgLkz & " " & _TourMessage.AbgPlz & " " & _TourMessage.AbgOrt & vbCr & vbCr

                    ' pos numbers the points: the n-th 50–59 record gives its pickup pos 2n-1 and
                    ' its delivery pos 2n. Example: two records give pos 1, 2, 3 and 4.
                    pos += 1


                    ' Delivery point built from KunEmpName1, KunEmpStrasse, EmgPlz and EmgOrt; its
                    ' Typ "999" follows in the extensions.
                    tourRoute &= "<rtept><type>" & deliver & "</type><description>" & _TourMessage.KunEmpName1 & " / " & _TourMessage.KunEmpStrasse & " " & _TourMessage.EmgPlz & " " & _TourMessage.EmgOrt & "</description><extensions><street>" & _
                                 _TourMessage.KunEmpStrasse & "</street> <code>" & _TourMessage.EmgPlz & "</code> <city>" & _TourMessage.EmgOrt & "</city> <country>" & GlobalFunctions.pusf_check_country(_TourMessage.AbgLkz) & "</country>"
                    tourRoute &= "<TourID>" & _TourNumber & "</TourID><StationID>" &
                    _TourMessage.Nachrichten_Nummer & "</StationID><pos>" & pos.ToString & "</pos><DeviceID>" & _TourMessage.Fahrzeug_ID & "</DeviceID><Nummer>" & _TourMessage.Nummer & "</Nummer><Typ>" & NewTypeOrderTo & "</Typ></extensions></rtept>"

                    ' The delivery block ends with a dashed line, which separates one record's
                    ' pair of addresses from the next in the comment.
                    tourHead &= "Lieferadresse: " & vbCr &
                                _TourMessage.KunEmpName1 & vbCr &
                                _TourMessage.KunEmpStrasse & vbCr &
                                _TourMessage.EmgLkz & " " & _TourMessage.EmgPlz & " " & _TourMessage.EmgOrt & vbCr & vbCr &
                                "-------------------------------------" & vbCr & vbCr

                    pos += 1

                    _TourMessage = Nothing
                Next

                ' The same order as in prf_Create_Tour_Order: comment text, src, number and type,
                ' route points, closing tags.
                tourHead &= tourExtension & tourRoute & tourFoot

                tourHead = Regex.Replace(tourHead, "&", " und ")

                ' A Nothing result from prf_Tour_Send makes reading .return throw, so the Catch
                ' below returns False.
                Dim _objsend = prf_Tour_Send(tourHead, index)
                If _objsend.return = -1 Then
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Auftrag) mit der Nummer " & _TourNumber & " wurde erfolgreich an das Gateway gesendet.", dir_debug, )
                    Dim sendPosition As Send = GlobalFunctions.pusf_get_position(_applianceID, user, False)
                    cls_Import = New Import
                    Dim _PosBreite = prf_Winsped_Convert_Position(sendPosition.lat, "N")
                    Dim _PosLaenge = prf_Winsped_Convert_Position(sendPosition.lon, "E")
                    With cls_Import
                        cls_Import = New Import
                        .Nummer = "115"
                        .Nachrichten_Nummer = cls_Export.List.Item(index).Nachrichten_Nummer
                        .Fahrzeug_ID = cls_Export.List.Item(index).Fahrzeug_ID
                        .Datum = Date.Now.ToString("yyyyMMdd")
                        .Zeit = Date.Now.ToString("HHmm")
                    End With
                    _rtn = True

                Else
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Auftrag) mit der Nummer " & _TourNumber & " konnte nicht an das Gateway gesendet werden. Grund: " & _objsend.reason, dir_debug, True)
                    _rtn = False
                End If
                Return _rtn

            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Builds a GPX tour named by the head's Nachrichten_Nummer instead of its TourNr. A file
        ''' with one record yields two points with coordinates from the sender and receiver fields;
        ''' a longer file turns every record after the head into one station point; an empty list
        ''' throws. On success it fetches the vehicle's position and calls prs_save with a
        ''' timestamped path in dir_to_emu.
        ''' </summary>
        Private Function prf_Create_Tour_Station(ByVal index As Integer) As Boolean
            Dim _rtn As Boolean = True
            Try
                Dim tourHead As String = Nothing
                Dim tourRoute As String = Nothing
                Dim tourExtension As String = Nothing
                Dim tourFoot As String = Nothing

                Dim _TourNumber As String = cls_Export.List.Item(index).Nachrichten_Nummer
                ' _vehID is translated once and then used in every DeviceID element, in the foot
                ' and for the position lookup after a successful send.
                Dim _vehID As String = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.List.Item(index).Fahrzeug_ID, cls_Vehiclelist.List)
                GlobalFunctions.puss_log_data(cls_EMU, "Tour(Station) mit der Nummer " & _TourNumber & " im Fileverzeichnis erkannt.", dir_debug, )
                cls_Import = New Import

                tourHead = "<gpx><name>" & _TourNumber & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@taltabex.example</email><link>www.taltabex.example</link></author><copyright>TaltaBex GmbH</copyright><rte><name>" & _
                           _TourNumber & "</name><extensions><TourID>" & _
                           _TourNumber & "</TourID></extensions><cmt>===Neue Tour mit der Nummer: " & _TourNumber & vbLf & vbCr & "Tournummer: " & cls_Export.List.Item(index).TourNr & vbCr & _
                           "Tourdatum: " & cls_Export.List.Item(index).TourDatum & vbCr & "=======================" & vbCr

                tourExtension = "</cmt><src>" & user.account & "</src><number>1</number><type>tour</type>"
                Dim objSend As Send
                ' The branch depends on the number of records in the whole list, not on the number
                ' after index.
                If cls_Export.List.Count = 1 Then

                    Dim _TourMessage As e = cls_Export.List.Item(index)
                    ' Each coordinate goes through prf_position_translate_to_gps. A value it
                    ' cannot read gives Nothing, which the concatenation turns into an empty
                    ' attribute such as lat="".
                    tourRoute &= "<rtept lat=""" & prf_position_translate_to_gps(_TourMessage.AbgBreite) & """ lon=""" & prf_position_translate_to_gps(_TourMessage.AbgLaenge) & """>" &
                        "<description>" & _TourMessage.KunAbsName1 & " / " & _TourMessage.KunAbsStrasse & " " & _TourMessage.AbgPlz & " " & _TourMessage.AbgOrt & "</description>" &
                        "<extensions><DeviceID>" & _vehID & "</DeviceID><TourID>" & _TourMessage.Nachrichten_Nummer & "</TourID></extensions></rtept>"

                    tourRoute &= "<rtept lat=""" & prf_position_translate_to_gps(_TourMessage.EmgBreite) & """ lon=""" & prf_position_translate_to_gps(_TourMessage.EmgLaenge) & """>" &
                        "<description>" & _TourMessage.KunEmpName1 & " / " & _TourMessage.KunEmpStrasse & " " & _TourMessage.EmgPlz & " " & _TourMessage.EmgOrt & "</description>" &
                        "<extensions><DeviceID>" & _vehID & "</DeviceID><TourID>" & _TourMessage.Nachrichten_Nummer & "</TourID></extensions></rtept>"

                    _TourMessage = Nothing
                ElseIf cls_Export.List.Count > 1 Then

                    ' Every record after the head becomes a point, whatever its Nummer. pos is
                    ' taken from StationPosNr and Typ from StationArt as given, without any
                    ' translation of "10" or "20".
                    For i As Integer = index + 1 To cls_Export.List.Count - 1
                        Dim _TourMessage As e = cls_Export.List.Item(i)
                        tourRoute &= "<rtept>" &
                            "<description>" & _TourMessage.StationLStName1 & " " & _TourMessage.StationLStName2 & " / " & _TourMessage.StationLStStrasseName & " " & _TourMessage.StationPlz & " " & _TourMessage.StationOrt & "</description>" &
                            "<extensions>" &
                            "<TourID>" & _TourNumber & "</TourID>" &
                            "<pos>" & _TourMessage.StationPosNr & "</pos>" &
                            "<country>" & GlobalFunctions.pusf_check_country(_TourMessage.StationLkz) & "</country>" &
                            "<code>" & _TourMessage.StationPlz & "</code>" &
                            "<town>" & _TourMessage.StationOrt & "</town>" &
                            "<street>" & _TourMessage.StationLStStrasseName & "</street>" &
                            "<StationID>" & _TourMessage.Nachrichten_Nummer & "</StationID>" &
                            "<DeviceID>" & _vehID & "</DeviceID>" &
                            "<Typ>" & _TourMessage.StationArt & "</Typ>" &
                        "</extensions>" &
                        "</rtept>"

                        ' Each station adds an address block and its TxtAnlief under "Info:" to
                        ' the comment, closed by a dashed line.
                        tourHead &= "Kundenanschrift: " & vbCr &
                                _TourMessage.StationLStName1 & " " & _TourMessage.StationLStName2 & vbCr &
                                _TourMessage.StationLStStrasseName & vbCr &
                               _TourMessage.StationLkz & " " & _TourMessage.StationPlz & " " & _TourMessage.StationOrt & vbCr & vbCr &
                                 "Info: " & vbCr &
                        _TourMessage.TxtAnlief & vbCr & vbCr &
                             "-------------------------------------" & vbCr & vbCr

                        _TourMessage = Nothing
                    Next

                Else
                    ' Only reached when the list is empty; the Catch logs this message and returns
                    ' False.
                    Throw New Exception("Die Datei enthält keinen Datensatz.")
                End If

                ' Unlike the other builders, this foot places DeviceID and TourID extensions at
                ' document level, after the route.
                tourFoot = "</rte><extensions><DeviceID>" & _vehID & "</DeviceID><TourID>" & _TourNumber & "</TourID></extensions></gpx>"

                tourHead &= tourExtension & tourRoute & tourFoot

                tourHead = Regex.Replace(tourHead, "&", " und ")

                objSend = prf_Tour_Send(tourHead, index)
                If objSend.return = -1 Then
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Station) mit der Nummer " & _TourNumber & " wurde erfolgreich an das Gateway gesendet.", dir_debug, )
                    Dim sendPosition As Send = GlobalFunctions.pusf_get_position(_vehID, user, False)

                    cls_Import = New Import


                    Dim _PosBreite = prf_Winsped_Convert_Position(sendPosition.lat, "N")
                    Dim _PosLaenge = prf_Winsped_Convert_Position(sendPosition.lon, "E")
                    With cls_Import
                        cls_Import = New Import
                        .Nummer = "115"
                        .Nachrichten_Nummer = cls_Export.List.Item(index).Nachrichten_Nummer
                        .Fahrzeug_ID = cls_Export.List.Item(index).Fahrzeug_ID
                        .Datum = Date.Now.ToString("yyyyMMdd")
                        .Zeit = Date.Now.ToString("HHmm")
                    End With
                    ' The name has second resolution, so two successful sends within one second
                    ' share one path.
                    Dim neupfad As String = Path.Combine(cls_EMU.dir_to_emu, "Auftrag_zu_GPS_" & DateTime.Now.ToString("ddMMyy") & "_" & DateTime.Now.ToString("HHmmss") & ".txt")
                    prs_save(neupfad)
                    _rtn = True
                Else
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour(Station) mit der Nummer " & _TourNumber & " konnte nicht an das Gateway gesendet werden. Grund: " & objSend.reason, dir_debug, True)
                    _rtn = False
                End If
                Return _rtn

            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Wraps the GPX text in a tour send request for the vehicle of the record at index, and
        ''' parses the gateway's answer. Returns Nothing when the XML cannot be loaded or anything
        ''' else throws.
        ''' </summary>
        Private Function prf_Tour_Send(ByVal _xmlText As String, ByVal index As Integer) As Send
            Try
                ' _ret is both request and result: the fields set below are sent, and the answer's
                ' return, reason and job id are then written into the same object.
                Dim _ret As New Send
                Dim xmldoc = New XmlDocument()
                ' Loading checks that the text is well-formed XML before it is sent. OuterXml
                ' below then sends the document as XmlDocument writes it out again.
                xmldoc.Load(New StringReader(_xmlText))
                With _ret
                    .module = "tour"
                    .action = "send"
                    .mode = "manual"
                    .user = user.account
                    .pwd = user.key
                    ' The request's deviceid is the gateway id translated from the head record's
                    ' Fahrzeug_ID through the vehicle list.
                    .deviceid = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.List.Item(index).Fahrzeug_ID, cls_Vehiclelist.List)
                    ' The head record's Nachrichten_Nummer serves both as uniqueid and as the job
                    ' name.
                    .uniqueid = cls_Export.List.Item(index).Nachrichten_Nummer
                    .name = cls_Export.List.Item(index).Nachrichten_Nummer
                    ' duetime is set only when both EntBisDat and EntBisZeit are present. They are
                    ' joined with a single space.
                    If cls_Export.List.Item(index).EntBisDat IsNot Nothing AndAlso cls_Export.List.Item(index).EntBisZeit IsNot Nothing Then
                        .duetime = cls_Export.List.Item(index).EntBisDat & " " & cls_Export.List.Item(index).EntBisZeit
                    End If
                    ' XmlDocument.Load leaves PreserveWhitespace False, so whitespace-only text
                    ' between elements, such as the space between "</street>" and "<code>" in the
                    ' route points, is not part of OuterXml.
                    .gpxpackage = xmldoc.OuterXml
                    ' nozlib takes the account's zip setting as it is.
                    .nozlib = user.zip
                End With

                ' pusf_send sends the request to the account's url_www and returns the answer as
                ' one string, which is split below.
                Dim _objSend = GlobalFunctions.pusf_send(user.url_www, _ret)
                ' The answer is a list of "key:=value" pairs separated by ";". Only return, reason
                ' and jobid1 are taken, and jobid1 is stored in job1. Callers treat only return =
                ' -1 as success.
                Dim _SendList As String() = _objSend.Split(";")

                ' Example: the answer "return:=-1;reason:=ok;jobid1:=77" sets return to -1, reason
                ' to "ok" and job1 to "77". Parts with any other key are ignored.
                For i As Integer = 0 To _SendList.Count - 1

                    ' A part without ":=" gives a one-element array. It is skipped unless its
                    ' whole text equals one of the keys, in which case reading _send(1) throws and
                    ' the method returns Nothing.
                    Dim _send As String() = Split(_SendList(i), ":=")

                    If _send(0) = "return" Then
                        _ret.return = _send(1)
                    End If
                    If _send(0) = "reason" Then
                        _ret.reason = _send(1)
                    End If
                    If _send(0) = "jobid1" Then
                        _ret.job1 = _send(1)
                    End If

                Next
                Return _ret

            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                ' Returning Nothing makes each caller's read of .return throw, so every caller
                ' ends in its own Catch with False.
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Nothing and the empty string both return Nothing, since VB compares a string with
        ''' Nothing as if it were empty. A value shorter than six characters makes Substring throw;
        ''' that is logged and Nothing is returned.
        ''' </summary>
        Private Function prf_position_translate_to_gps(ByVal pos As String) As String
            Try
                If pos <> Nothing Then
                    Dim verorte As String = pos.Substring(0, 3)
                    Dim nachorte As String = pos.Substring(2, 4)
                    Dim _pos As String = verorte & "." & nachorte
                    ' TrimStart("0") only strips zeros at the very start of the joined text; the
                    ' dot and every digit after it stay.
                    _pos = _pos.TrimStart("0")
                    Return _pos
                End If
                Return Nothing
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Sends the Fahrertext of a type 20 record as a message to the translated vehicle. Returns
        ''' True only when the gateway answers return = -1, and then writes a 115 record.
        ''' </summary>
        Public Function prf_message_to_device(ByVal index As Integer, ByVal _pfad As FileInfo) As Boolean
            Dim _rtn As Boolean = True
            Try
                Dim _rDoc As New Send

                Dim _datetime As String = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString

                With _rDoc
                    .module = "message"
                    .action = "send"
                    .user = user.account
                    .pwd = user.key
                    ' The device id is looked up from the record's Fahrzeug_ID in the vehicle list
                    ' loaded by puf_Load_VehicleList.
                    .deviceid = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.List.Item(index).Fahrzeug_ID, cls_Vehiclelist.List)
                    ' The text arrives already cut by prs_read: a part "Fahrertext=Ankunft=10 Uhr"
                    ' reaches this line as "Ankunft", and a "|" inside the text would have started
                    ' a new part.
                    .data = cls_Export.List.Item(index).Fahrertext
                    ' The text is sent both as is and as UTF-8 Base64. A record without Fahrertext
                    ' makes GetBytes throw before anything is sent, so the file counts as failed.
                    .data64 = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_Export.List.Item(index).Fahrertext))
                    ' nozlib takes the account's zip setting as it is, as in the other requests of
                    ' this class.
                    .nozlib = user.zip
                End With

                Dim _objSend = GlobalFunctions.pusf_send(user.url_www, _rDoc)
                ' An empty answer also fails this test. return then stays unset, and the failure
                ' branch below is taken.
                If _objSend <> Nothing Then
                    ' RemoveEmptyEntries drops the empty part that a trailing ";" would leave.
                    Dim _SendList As String() = _objSend.Split(";".ToCharArray(0, 1), StringSplitOptions.RemoveEmptyEntries)
                    For i As Integer = 0 To _SendList.Count - 1
                        ' Example: "reason:=Gerät offline" gives two elements and sets reason to
                        ' "Gerät offline"; "reason:=a:=b" gives three elements, and only "a" is
                        ' taken.
                        Dim _send As String() = Split(_SendList(i), ":=")
                        For j As Integer = 0 To _send.Count - 1
                            If _send(0) = "return" Then
                                _rDoc.return = _send(1)
                            End If
                            If _send(0) = "reason" Then
                                _rDoc.reason = _send(1)
                            End If
                            If _send(0) = "anzahl" Then
                                _rDoc.anzahl = _send(1)
                            End If
                            If _send(0) = "template" Then
                                _rDoc.template = _send(1)
                            End If
                            If _send(0) = "job1" Then
                                _rDoc.job1 = _send(1)
                            End If
                        Next
                    Next
                End If
                If _rDoc.return = -1 Then
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " & cls_Export.List.Item(index).Nachrichten_Nummer & " wurde erfolgreich versendet.", dir_debug, )
                    cls_Import = New Import
                    With cls_Import
                        ' The 115 record echoes the incoming Nachrichten_Nummer and Fahrzeug_ID,
                        ' so it refers back to the file's own IDs rather than the gateway's.
                        .Nummer = "115"
                        .Nachrichten_Nummer = cls_Export.List.Item(index).Nachrichten_Nummer
                        .Fahrzeug_ID = cls_Export.List.Item(index).Fahrzeug_ID
                        .Datum = Date.Now.ToString("yyyyMMdd")
                        .Zeit = Date.Now.ToString("HHmm")
                    End With
                    ' Two successful sends within the same second get the same name, and the
                    ' StreamWriter in prs_save then replaces the first file with the second.
                    Dim neupfad As String = Path.Combine(cls_EMU.dir_to_emu, "Message_Send_" & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt")

                    prs_save(neupfad)
                Else
                    ' This failure is logged with False as last argument, while the send failures
                    ' of the tour and cancellation paths pass True.
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " & cls_Export.List.Item(index).Nachrichten_Nummer & " konnte nicht versendet werden. Grund: " & _rDoc.reason, dir_debug, False)
                    _rtn = False

                End If
                Return _rtn

            Catch ex As Exception
                ' Any exception, including the one from a missing Fahrertext, is logged here and
                ' makes the file count as failed.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                _rtn = False
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes cls_Import as one line of parts separated by "|": Nummer, Datum, Zeit,
        ''' Fahrzeug_ID, Nachrichten_Nummer, then "Key=value" parts depending on the type, each part
        ''' closed by "|". Nothing is written when Nummer is Nothing or is not one of the cases
        ''' below. prs_save always writes whatever cls_Import holds at the time of the call.
        ''' </summary>
        Private Sub prs_save(ByVal filePath As String)
            Try
                ' A Nummer of Nothing means no record was filled since the last New Import, so
                ' nothing is written and nothing is logged.
                If cls_Import.Nummer IsNot Nothing Then
                    Dim str As String = Nothing
                    Dim msg As StreamWriter
                    ' _write turns False only in Case Else, so an unknown Nummer also writes
                    ' nothing and logs nothing.
                    Dim _write As Boolean = True
                    With cls_Import
                        ' Select Case compares the exact text, so "015" or " 15" does not match
                        ' "15" and falls through to Case Else.
                        Select Case .Nummer
                            Case "15"
                                ' A position record with the example values from
                                ' prf_Winsped_Convert_Position ends in
                                ' "|0|PosBreite=0485083N|PosLaenge=...|".
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|PosBreite=" & .PosBreite & "|PosLaenge=" & .PosLaenge & "|"
                            Case "25"
                                ' A Fahrertext of Nothing throws here. The Catch logs it and no
                                ' file is written. Line breaks and "|" inside the text become " / ",
                                ' so the record stays one line of fields.
                                .Fahrertext = System.Text.RegularExpressions.Regex.Replace(.Fahrertext.Trim(vbCrLf), "\r\n|[\r\n|]", " / ")
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|PosBreite=" & .PosBreite & "|PosLaenge=" & .PosLaenge & "|Fahrertext=" & .Fahrertext & "|"
                            Case "110", "115", "120", "125"
                                ' Example: Nummer "115", Datum D, Zeit Z, Fahrzeug_ID "LKW1" and
                                ' Nachrichten_Nummer "4711" give the line "115|D|Z|LKW1|4711|".
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|"
                            ' These 20 numbers are the status records written with a position
                            ' pair. A number from the tour or station translation that appears in
                            ' no Case here is dropped by Case Else, and no file is written for
                            ' that change.
                            Case "210", "215", "220", "225", "230", "235", "240", "245", "250", "255", "260", "265", "270", "275", "310", "315", "330", "335", "350", "355"
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|PosBreite=" & .PosBreite & "|PosLaenge=" & .PosLaenge & "|"

                            Case "715"
                                ' Only the file name is kept, behind "PIX\". The image is written
                                ' to the PIX folder under dir_to_emu, so this path is relative to
                                ' the folder that holds the record file.
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|SIGNFILE=PIX\" & Path.GetFileName(.SIGNFILE) & "|SIGNTXT=" & .SIGNTXT & "|"
                            Case "1000"
                                ' FOTOFILE is a full path in cls_Import and is cut down to its
                                ' file name here, the same way as SIGNFILE.
                                str = str & .Nummer & "|" & .Datum & "|" & .Zeit & "|" & .Fahrzeug_ID & "|" & .Nachrichten_Nummer & "|FOTOFILE=PIX\" & Path.GetFileName(.FOTOFILE) & "|"
                            Case Else
                                _write = False
                        End Select
                    End With

                    If _write Then
                        ' WriteLine adds a second line break after the one added here, so each
                        ' file ends with an empty line. StreamWriter(filePath) replaces any file
                        ' that already has that name.
                        str = str & vbNewLine
                        ' StreamWriter(path) writes UTF-8 without a byte order mark and needs the
                        ' folder to exist; puf_Load_EmulationDirectory creates dir_to_emu when it
                        ' is configured.
                        msg = New StreamWriter(filePath)
                        msg.WriteLine(str)
                        msg.Close()
                    End If
                End If

            Catch ex As Exception
                ' Any failure here, such as a missing folder, is only logged. prs_save is a Sub,
                ' so its callers cannot tell whether a file was written.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub


        ''' <summary>
        ''' Parses one exchange file into cls_Export.List, with one record for each non-empty line.
        ''' The list is shared: it is cleared here, and every handler reads its records from it by
        ''' index afterwards. It must not be filled again before the current file is done.
        ''' </summary>
        Public Sub prs_read(ByVal path As String)
            Try
                ' If the file no longer exists, the list is not cleared and still holds the
                ' records of the previous file.
                If File.Exists(path) Then
                    Dim msg As StreamReader
                    Dim content As String
                    ' StreamReader(path) reads UTF-8 unless the file begins with a byte order mark
                    ' of another Unicode encoding.
                    msg = New StreamReader(path)
                    content = msg.ReadToEnd
                    msg.Close()
                    ' All line feeds are dropped first, so only the carriage return ends a record.
                    ' A file with bare line feeds is read as one single line.
                    content = content.Replace(vbLf, "")
                    Dim lines() As String = content.Split(vbCrLf)
                    ' Clear comes only after the file has been read, so a read failure leaves the
                    ' previous file's records in the list.
                    cls_Export.List.Clear()
                    ' i is local to this call and starts at 0 each time, matching the list that
                    ' was just cleared.
                    Dim i As Integer
                    For _message = 0 To lines.Count - 1
                        ' Empty entries are skipped, such as the one after the final line break. i
                        ' counts only the records actually added, so List(i) is always the record
                        ' added just above.
                        If lines(_message) <> "" AndAlso lines(_message) IsNot Nothing Then
                            ' "|" always separates fields. A value that contains "|" is cut there,
                            ' and the rest becomes a part of its own.
                            Dim _field As String() = lines(_message).Split("|")
                            cls_Export.List.Add(New e)
                            ' The first five parts are positional: Nummer, Datum, Zeit,
                            ' Fahrzeug_ID, Nachrichten_Nummer. A line with fewer than five parts
                            ' throws into the outer Catch, which stops reading the rest of the
                            ' file. The record just added stays in the list with only the fields
                            ' set so far.
                            cls_Export.List(i).Nummer = Replace(_field(0), vbLf, "")
                            cls_Export.List(i).Datum = _field(1)
                            cls_Export.List(i).Zeit = _field(2)
                            cls_Export.List(i).Fahrzeug_ID = _field(3)
                            cls_Export.List(i).Nachrichten_Nummer = _field(4)
                            ' From the sixth part on, each part is a "Key=value" pair, in any
                            ' order. IndexOf searches the whole part, value included, and the
                            ' first branch whose key text occurs anywhere in it wins. A part with
                            ' no known key is ignored.
                            For _Field_Counter = 5 To _field.Count - 1

                                Try
                                    With cls_Export.List(i)
                                        'Bei Gleichbenamigen Feldern ist die Reihenfolge zu beachten!!!
                                        'Die kürzere Zeichenkette ist zuerst zu prüfen

                                        If _field(_Field_Counter).IndexOf("Fahrertext=") > -1 Then
                                            ' Split("=")(1) keeps only the text between the first
                                            ' and the second "=", so a value that itself contains
                                            ' "=" is cut at that sign.
                                            .Fahrertext = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("PosBreite=") > -1 Then
                                            ' Example: the part "Inhalt=siehe PosBreite=" contains
                                            ' "PosBreite=", which is tried before "Inhalt=", so it
                                            ' sets PosBreite to "siehe PosBreite" and Inhalt stays
                                            ' unset.
                                            .PosBreite = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("PosLaenge=") > -1 Then
                                            .PosLaenge = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AufNr=") > -1 Then
                                            .AufNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelVonDat=") > -1 Then
                                            .BelVonDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelBisDat=") > -1 Then
                                            .BelBisDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgOrt=") > -1 Then
                                            .AbgOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgOrt=") > -1 Then
                                            .EmgOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("TatsGew=") > -1 Then
                                            .TatsGew = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("Inhalt=") > -1 Then
                                            .Inhalt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("UPDATE=") > -1 Then
                                            .UPDATE = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("DELETE=") > -1 Then
                                            .DELETE = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AufNr=") > -1 Then
                                            .AufNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunAbsName1=") > -1 Then
                                            .KunAbsName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunAbsStrasse=") > -1 Then
                                            .KunAbsStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgLkz=") > -1 Then
                                            .AbgLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgPlz=") > -1 Then
                                            .AbgPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgOrt=") > -1 Then
                                            .AbgOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgBreite=") > -1 Then
                                            .AbgBreite = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AbgLaenge=") > -1 Then
                                            .AbgLaenge = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelVonDat=") > -1 Then
                                            .BelVonDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelVonZeit=") > -1 Then
                                            .BelVonZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelBisZeit=") > -1 Then
                                            .BelBisZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpName1=") > -1 Then
                                            .KunEmpName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpStrasse") > -1 Then
                                            .KunEmpStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgLkz=") > -1 Then
                                            .EmgLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgPlz=") > -1 Then
                                            .EmgPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgOrt=") > -1 Then
                                            .EmgOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgBreite=") > -1 Then
                                            .EmgBreite = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgLaenge=") > -1 Then
                                            .EmgLaenge = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EntVonDat=") > -1 Then
                                            .EntVonDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EntBisDat=") > -1 Then
                                            .EntBisDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EntVonZeit=") > -1 Then
                                            .EntVonZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EntBisZeit=") > -1 Then
                                            .EntBisZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("Inhalt=") > -1 Then
                                            .Inhalt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("PALAnz=") > -1 Then
                                            .PALAnz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("PAL=") > -1 Then
                                            ' "PAL=" does not occur inside "PALAnz=", so these two
                                            ' keys cannot be confused, whichever is tested first.
                                            .PAL = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("TourNr=") > -1 Then
                                            ' Neither "TourNr=" nor "TourDatum=" contains the
                                            ' other, so their order here does not matter.
                                            .TourNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("TourDatum=") > -1 Then
                                            .TourDatum = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelBreite=") > -1 Then
                                            .BelBreite = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelLaenge=") > -1 Then
                                            .BelLaenge = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationPosNr=") > -1 Then
                                            .StationPosNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationArt=") > -1 Then
                                            ' The value is kept as text. "10" and "20" are the
                                            ' codes that prf_Create_Tour_Order and TexteErsetzen
                                            ' translate; other codes reach them unchanged.
                                            .StationArt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLStName1=") > -1 Then
                                            .StationLStName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLStName2=") > -1 Then
                                            .StationLStName2 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLStStrasseName=") > -1 Then
                                            .StationLStStrasseName = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLStStrasseNummer=") > -1 Then
                                            ' This field is appended with a leading space instead
                                            ' of being assigned. "StationLStStrasseNummer=12"
                                            ' gives " 12", and a second such key on the same line
                                            ' gives " 12 14".
                                            .StationLStStrasseNummer &= " " & _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLSTStrasse=") > -1 Then
                                            .StationLStStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLkz=") > -1 Then
                                            .StationLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLkzISO=") > -1 Then
                                            ' A "StationLkzISO=" part fills StationLkz, the same
                                            ' property as "StationLkz=", so whichever of the two
                                            ' comes later on the line wins.
                                            .StationLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationPlz=") > -1 Then
                                            .StationPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationOrt=") > -1 Then
                                            .StationOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationBreite=") > -1 Then
                                            .StationBreite = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationLaenge=") > -1 Then
                                            .StationLaenge = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationVonDat=") > -1 Then
                                            .StationVonDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationVonZeit=") > -1 Then
                                            .StationVonZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationBisDat=") > -1 Then
                                            .StationBisDat = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("StationBisZeit=") > -1 Then
                                            .StationBisZeit = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AufInfo=") > -1 Then
                                            .AufInfo = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("TxtInfo=") > -1 Then
                                            .TxtInfo = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("TxtAnlief=") > -1 Then
                                            .TxtAnlief = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("Free1=") > -1 Then
                                            .Free1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AufIntNr=") > -1 Then
                                            .AufIntNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("AufPosNr=") > -1 Then
                                            .AufPosNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStName1=") > -1 Then
                                            .KunEmpName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStStrasse=") > -1 Then
                                            .KunEmpStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelNr=") > -1 Then
                                            .BelNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunBelLStName1=") > -1 Then
                                            .KunBelLStName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunBelLStName2=") > -1 Then
                                            .KunBelLStName2 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunBelLStStrasse=") > -1 Then
                                            .KunBelLStStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelLkzISO=") > -1 Then
                                            .BelLkzISO = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("EmgLkzISO=") > -1 Then
                                            .EmgLkzISO = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelPlz=") > -1 Then
                                            .BelPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelOrt=") > -1 Then
                                            .BelOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("BelLkz=") > -1 Then
                                            ' "BelLkz=" occurs neither in "BelLkzISO=" nor in
                                            ' "BelPlz=", so testing it after them changes nothing.
                                            .BelLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("VPE=") > -1 Then
                                            ' "VPE=" does not occur inside "VPEAnz=", so a
                                            ' "VPEAnz=" part still reaches its own branch below.
                                            .VPE = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("VPEAnz=") > -1 Then
                                            .VPEAnz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunUrAbsName1=") > -1 Then
                                            ' The property is spelled KunUrAbsNAme1, while the key
                                            ' in the file is "KunUrAbsName1=".
                                            .KunUrAbsNAme1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunUrAbsStrasse=") > -1 Then
                                            .KunUrAbsStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunUrAbsLkz=") > -1 Then
                                            .KunUrAbsLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunUrAbsPlz=") > -1 Then
                                            .KunUrAbsPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunUrAbsOrt=") > -1 Then
                                            .KunUrAbsOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEndEmpName1=") > -1 Then
                                            .KunEndEmpName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEndEmpStrasse=") > -1 Then
                                            .KunEndEmpStrasse = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEndEmpLkz=") > -1 Then
                                            .KunEndEmpLkz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEndEmpPlz=") > -1 Then
                                            .KunEndEmpPlz = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEndEmpOrt=") > -1 Then
                                            .KunEndEmpOrt = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStName1=") > -1 Then
                                            .KunEmpLStName1 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStName2=") > -1 Then
                                            .KunEmpLStName2 = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStStrasseName=") > -1 Then
                                            .KunEmpLStStrasseName = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunEmpLStStrasseNummer=") > -1 Then
                                            .KunEmpLStStrasseNummer = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunBelLStStrasseName=") > -1 Then
                                            .KunBelLStStrasseName = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KunBelLStStrasseNummer=") > -1 Then
                                            .KunBelLStStrasseNummer = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("RefNr=") > -1 Then
                                            .RefNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("LiefNr=") > -1 Then
                                            .LiefNr = _field(_Field_Counter).Split("=")(1)
                                        ElseIf _field(_Field_Counter).IndexOf("KommNr=") > -1 Then
                                            .KommNr = _field(_Field_Counter).Split("=")(1)
                                        End If
                                    End With
                                Catch ex As Exception
                                    ' A part that throws is logged and skipped. The other parts of
                                    ' the same line are still read.
                                    GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                                End Try

                            Next
                            i += 1
                        End If
                    Next
                End If
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub
        ''' <summary>
        ''' Fetches the messages of one appliance through pusf_Message_From_Device, writes a 25
        ''' record for each with the appliance's current position, and calls pusf_message_set_read
        ''' for each after prs_save. _NewOnly and _MaxCount go to pusf_Message_From_Device as
        ''' strings, "1" and "1000" by default.
        ''' </summary>
        Private Sub prs_message_from_device(ByVal _appliance As String, _Mode As String, Optional _NewOnly As String = "1", Optional _MaxCount As String = "1000")
            Try
                Dim _messages As List(Of Send) = GlobalFunctions.pusf_Message_From_Device(user, _appliance, _Mode, _NewOnly, _MaxCount)
                Dim objSend As New Send
                If _messages IsNot Nothing Then
                    If _messages.Count > 0 Then

                        For Each sd In _messages
                            cls_Import = New Import
                            ' The position is fetched again for every message, so the messages of
                            ' one appliance written in one call can carry slightly different
                            ' positions.
                            objSend = GlobalFunctions.pusf_get_position(_appliance, user, False)

                            Dim _PosBreite = prf_Winsped_Convert_Position(objSend.lat, "N")
                            Dim _PosLaenge = prf_Winsped_Convert_Position(objSend.lon, "E")

                            With cls_Import
                                .Nummer = "25"
                                .Nachrichten_Nummer = "0"
                                .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(_appliance, cls_Vehiclelist.List)
                                .PosBreite = _PosBreite
                                .PosLaenge = _PosLaenge
                                ' Line breaks are flattened in three steps: CR LF pairs are
                                ' removed, lone CRs become " / ", and lone LFs are removed.
                                ' Example: "A", CR LF, "B", CR, "C", LF, "D" becomes "AB / CD".
                                sd.data = sd.data.Replace(vbNewLine, "")
                                sd.data = sd.data.Replace(vbCr, " / ").Replace(vbLf, "")
                                sd.data = sd.data.Replace("@@4@@", (":"))
                                .Fahrertext = sd.data
                                .Datum = Date.Now.ToString("yyyyMMdd")
                                .Zeit = Date.Now.ToString("HHmm")
                            End With
                            GlobalFunctions.puss_log_data(cls_EMU, "Nachricht vom Gerät (" & _appliance & " / " & cls_Import.Fahrzeug_ID & ") empfangen.", dir_debug, )
                            Dim neupfad As String = Path.Combine(cls_EMU.dir_to_emu, "Message_" & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt")
                            prs_save(neupfad)
                            GlobalFunctions.pusf_message_set_read(sd.messageid, user)
                        Next

                    End If
                End If
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub
        ''' <summary>
        ''' Writes one type 25 record per received message. The position in it is the one asked from
        ''' the gateway at the time of writing.
        ''' </summary>
        Private Sub MessageFromDevice(_ReceivedMessages As TaltaBex_API.MessagesDataoverip.ReceivedMessages)
            Try
                Dim objSend As New Send
                For Each _result In _ReceivedMessages.cResult
                    cls_Import = New Import
                    ' _result.Device is the gateway's device id. It is used as it is for the
                    ' position and translated through the vehicle list for Fahrzeug_ID.
                    objSend = GlobalFunctions.pusf_get_position(_result.Device, user, False)

                    Dim _PosBreite = prf_Winsped_Convert_Position(objSend.lat, "N")
                    Dim _PosLaenge = prf_Winsped_Convert_Position(objSend.lon, "E")

                    ' Records that come from the vehicle carry Nachrichten_Nummer "0", as position
                    ' records do.
                    With cls_Import
                        .Nummer = "25"
                        .Nachrichten_Nummer = "0"
                        .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(_result.Device, cls_Vehiclelist.List)
                        .PosBreite = _PosBreite
                        .PosLaenge = _PosLaenge
                        ' Messagetext goes in unchanged; prs_save then replaces its line breaks
                        ' and "|" with " / " and stores the result back in Fahrertext before
                        ' writing.
                        .Fahrertext = _result.Messagetext
                        .Datum = Date.Now.ToString("yyyyMMdd")
                        .Zeit = Date.Now.ToString("HHmm")
                    End With
                    GlobalFunctions.puss_log_data(cls_EMU, "Nachricht " & _result.Message_id.ToString & " vom Gerät (" & _result.Device & " / " & cls_Import.Fahrzeug_ID & ") empfangen.", dir_debug, )
                    ' The message id in the file name keeps apart the files of messages handled
                    ' within the same second.
                    Dim neupfad As String = Path.Combine(cls_EMU.dir_to_emu, "Message_" & _result.Message_id.ToString & "_" & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt")
                    ' prs_save catches its own errors, so a message whose file fails is only
                    ' logged, and the loop goes on with the next message.
                    prs_save(neupfad)
                Next
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the value as degrees times 100 plus minutes and turns it into seven digits of
        ''' decimal degrees followed by the given letter: three digits of whole degrees, then four
        ''' decimal places. Example: "4830.5" is 48 degrees and 30.5 minutes, 30.5 / 60 = 0.50833
        ''' degrees, so the result is "0485083" followed by "N". Any value that cannot be parsed
        ''' gives "0000000" followed by the letter.
        ''' </summary>
        Private Function prf_Winsped_Convert_Position(ByVal LatLonValue As String, LatOrLon As String) As String
            ' Every call in this class passes "N" for lat and "E" for lon, so both coordinates use
            ' the same layout and differ only in the final letter.
            Try
                Dim _Value As String = Nothing
                ' The dot is turned into a comma before CDec, which parses with the current
                ' culture, so this step expects a culture whose decimal separator is the comma.
                ' Fix truncates toward zero, so 4830.5 / 100 = 48.305 gives 48 whole degrees.
                Dim _premark As Integer = Fix(CDec(LatLonValue.Replace(".", ",")) / 100)
                ' (48.305 - 48) is the minutes divided by 100, here 0.305. Dividing by 60 and
                ' multiplying by 100 gives the minutes as a fraction of a degree: 0.305 / 60 * 100
                ' = 0.508333.
                Dim _postmark As Decimal = ((((CDec(LatLonValue.Replace(".", ",")) / 100) - _premark) / 60) * 100)
                ' Adding 1000 or 10000 and keeping the right 3 or 4 characters pads with leading
                ' zeros. 1000 + 48 = "1048" gives "048". 0.508333 * 10000 rounds to 5083, 10000 +
                ' 5083 = "15083" gives "5083". Minutes stay below 60, so the fraction stays below
                ' 1 and the rounded part always fits in four digits.
                _Value = Right((1000 + _premark).ToString, 3) & Right((10000 + (Fix(Math.Round(_postmark * 10000, 0)))).ToString, 4) & LatOrLon
                Return _Value
            Catch ex As Exception
                ' The letter is kept on failure too, so the record still gets a value of the same
                ' width when no position can be read.
                Return "0000000" & LatOrLon
            End Try
        End Function
        ''' <summary>
        ''' Writes one type 15 record with the vehicle's current position.
        ''' </summary>
        Private Sub prs_get_position(ByVal applianceId As String)
            Try
                ' If pusf_get_position returns Nothing, reading lat throws and no file is written
                ' for this appliance in this round.
                Dim objSend As Send = GlobalFunctions.pusf_get_position(applianceId, user, False)
                cls_Import = New Import
                Dim _PosBreite = prf_Winsped_Convert_Position(objSend.lat, "N")
                Dim _PosLaenge = prf_Winsped_Convert_Position(objSend.lon, "E")
                With cls_Import
                    .Nummer = "15"
                    .Nachrichten_Nummer = "0"
                    ' Fahrzeug_ID is the file-side ID from the vehicle list, the reverse of the
                    ' translation used when sending.
                    .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(applianceId, cls_Vehiclelist.List)
                    .PosBreite = _PosBreite
                    .PosLaenge = _PosLaenge
                    .Datum = Date.Now.ToString("yyyyMMdd")
                    ' This record carries seconds in Zeit (HHmmss). The other records written here
                    ' use HHmm.
                    .Zeit = Date.Now.ToString("HHmmss")
                End With

                Dim neupfad As String = Path.Combine(cls_EMU.dir_to_emu, "GeoPos_" & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt")
                ' pus_Position handles appliances back to back, so the plain timestamp name can
                ' repeat within one second; the appliance id is passed to
                ' pusf_path_with_id_if_taken together with the name.
                prs_save(GlobalFunctions.pusf_path_with_id_if_taken(neupfad, applianceId))
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub
        ''' <summary>
        ''' Fetches job status changes from the gateway and writes them as files. Signatures and
        ''' photos become 715 and 1000 records, each with a PNG. Other changes become tour or
        ''' station status records. Each change is marked read only after its files have been
        ''' written.
        ''' </summary>
        Private Sub prs_get_orderstate(ByVal _mode As String, Optional ByVal _jobId As String = Nothing, Optional ByVal _device_id As String = Nothing, Optional ByVal _format As String = Nothing, Optional ByVal _from As String = Nothing)
            Try
                Dim objSend As New Send
                Dim dateFormate = "yyyy-MM-dd HH:mm:ss"
                Dim fo_dateTime As Date = Nothing
                Dim fo_return As String = Nothing
                Dim neupfad As String = Nothing
                Dim fo_Action As String

#Region "OrderState via GetStatus abgleichen"

                With objSend
                    .module = "job"
                    .action = "getstatus"
                    .user = user.account
                    .pwd = user.key
                    .nozlib = user.zip
                    ' mode is sent exactly as given; the only call in this class passes "new".
                    .mode = _mode

                    ' json is the default and is replaced only when _format is passed.
                    .format = "json"
                    If _jobId IsNot Nothing Then
                        .jobid = _jobId
                    End If
                    If _device_id IsNot Nothing Then
                        .device = _device_id
                    End If
                    If _format IsNot Nothing Then
                        .format = _format
                    End If

                    If _from IsNot Nothing Then
                        ' _from arrives as a "yyyy-MM-dd" string from pus_Order_State and is
                        ' passed on unchanged.
                        .from = _from
                    End If
                End With

                Dim retStat As String = GlobalFunctions.pusf_send(user.url_www, objSend)
                Dim returnObject As JsonGpsReturnClass.JSON_Return = New JsonGpsReturnClass.JSON_Return()
                ' JSONDeserialisieren gets an empty object as template and returns the parsed one,
                ' which replaces it. A Nothing result skips all handling below.
                returnObject = GlobalFunctions.JSONDeserialisieren(retStat, returnObject)

                If returnObject IsNot Nothing Then
                    Dim count As Integer = 0
                    ' First pass: completes each change with its job's extensions and converts its
                    ' time. A change that throws here keeps whatever it had and still goes through
                    ' the second pass.
                    For Each status As JsonGpsReturnClass.JSON_Return.cls_statuschanges In returnObject.statuschanges
                        count += 1
                        Try
                            Dim ExtensionJsonString As String = Nothing
                            Dim Extension As Object = Nothing
                            If status.jobid IsNot Nothing And status.jobid IsNot "" Then
                                ' pusf_get_order_extensions returns an object whose ToString text
                                ' is parsed as JSON below.
                                Extension = GlobalFunctions.pusf_get_order_extensions(status.jobid, user)
                            End If

                            If Extension IsNot Nothing Then
                                ExtensionJsonString = Extension.ToString()
                            End If
                            If Extension IsNot Nothing Then
                                ExtensionJsonString = Extension.ToString()
                            Else
                                ExtensionJsonString = Nothing
                            End If

                            If ExtensionJsonString IsNot Nothing Then

                                Dim JsonObject As JsonGpsReturnClass.JSON_Return.JSON_Extension = New JsonGpsReturnClass.JSON_Return.JSON_Extension()
                                ' Same template pattern as above: the empty JSON_Extension only
                                ' tells JSONDeserialisieren which type to build.
                                JsonObject = GlobalFunctions.JSONDeserialisieren(ExtensionJsonString, JsonObject)
                                If JsonObject IsNot Nothing AndAlso JsonObject.extensions IsNot Nothing Then
                                    ' tourID and pos come from the job's extensions, where the GPX
                                    ' builders write TourID and pos elements. When a change has no
                                    ' StationID, tourID decides below between a tour status and no
                                    ' file at all.
                                    status.tourID = JsonObject.extensions.TourID
                                    status.extensions.pos = JsonObject.extensions.pos
                                    ' ReferenzId is the element the tour head fills from the head
                                    ' record's Nachrichten_Nummer. Keeping it in Typ lets the
                                    ' status records below carry that number as their
                                    ' Nachrichten_Nummer.
                                    status.extensions.Typ = JsonObject.extensions.ReferenzId
                                    Try
                                        ' In VB, comparing a string with Nothing treats the empty
                                        ' string as Nothing. An empty StationID from the
                                        ' extensions therefore does not overwrite the value the
                                        ' change already has.
                                        If JsonObject.extensions.StationID <> Nothing Then
                                            status.extensions.StationID = JsonObject.extensions.StationID
                                        End If
                                    Catch ex As Exception
                                        status.extensions.StationID = Nothing
                                    End Try
                                End If
                            End If


                            If status.time IsNot Nothing Then
                                ' Only changes with a time get a datetime. The others keep theirs.
                                status.datetime = GlobalFunctions.pusf_Date_to_UTC(CDate(status.time))
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                    ' List.Sort without a comparer uses the element type's own ordering. If
                    ' cls_statuschanges cannot be compared, Sort throws, and the outer Catch ends
                    ' the pass before any file is written.
                    returnObject.statuschanges.Sort()

                    ' Second pass: each change runs in its own Try, so one failing change does not
                    ' stop the rest. A change that fails is not marked read.
                    For Each status As JsonGpsReturnClass.JSON_Return.cls_statuschanges In returnObject.statuschanges
                        Dim _statusfilename As String = Nothing
                        Try


                            fo_Action = ""

                            ' Status "60" with desc "Anhang" or "Attachment" carries a signature
                            ' or a picture as Base64 in extensions.data. Attachments of any other
                            ' type are neither written nor marked read.
                            If status.name = "60" And (status.desc = "Anhang" Or status.desc = "Attachment") Then
                                Try
                                    Dim _tour As New JsonGpsReturnClass.JSON_Return
                                    GlobalFunctions.pusf_get_gpx_from_tour(user, status.jobid)
                                    _tour = GlobalFunctions.pusf_get_orderstate("new", user, cls_EMU, dir_debug, status.jobid)
                                    cls_Import = New Import
                                    ' Each attachment adds at least one second to the pass.
                                    System.Threading.Thread.Sleep(1000)
                                    ' An empty data string counts as missing, like Nothing, so no
                                    ' file is written and the change is not marked read.
                                    If status.extensions.type = "signature" And status.extensions.data <> Nothing Then
                                        Dim _name As String = ""
                                        ' The signer's name becomes "last, first". If only one of
                                        ' the two is given, that one is used alone. If both are
                                        ' blank, it is "keine Angabe".
                                        If String.IsNullOrWhiteSpace(status.extensions.lastName) Then
                                            If String.IsNullOrWhiteSpace(status.extensions.firstName) Then
                                                _name = "keine Angabe"
                                            Else
                                                _name = status.extensions.firstName
                                            End If
                                        Else
                                            _name = status.extensions.lastName
                                            If Not String.IsNullOrWhiteSpace(status.extensions.firstName) Then
                                                ' Example: lastName "L" and firstName "F" give "L,
                                                ' F"; a blank lastName with firstName "F" gives "F".
                                                _name &= ", " & status.extensions.firstName
                                            End If

                                        End If
                                        'Unterschrift
                                        With cls_Import
                                            .Nummer = "715"
                                            .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(status.deviceid, cls_Vehiclelist.List)
                                            ' The image goes to the PIX folder under dir_to_emu.
                                            ' The folder is created below on first use.
                                            .SIGNFILE = Path.Combine(cls_EMU.dir_to_emu, "PIX", "Sign_" & status.jobid & "_" & GlobalFunctions.GetDateTimeLongAsStringWithoutCharacter(GlobalFunctions.DateOrTime.DateTime) & ".png")
                                            .SIGNTXT = _name
                                            .Datum = Date.Now.ToString("yyyyMMdd")
                                            .Zeit = Date.Now.ToString("HHmm")
                                            ' Nachrichten_Nummer is the change's StationID,
                                            ' possibly taken over from the job's extensions in the
                                            ' first pass.
                                            .Nachrichten_Nummer = status.extensions.StationID
                                        End With
                                        ' Data that is not valid Base64 throws FormatException
                                        ' into the empty Catch below. The change is then not
                                        ' marked read.
                                        Dim imageBytes As Byte() = Convert.FromBase64String(status.extensions.data)
                                        If File.Exists(_statusfilename) Then
                                            File.Delete(_statusfilename)
                                        End If
                                        If Not Directory.Exists(Path.GetDirectoryName(cls_Import.SIGNFILE)) Then
                                            Directory.CreateDirectory(Path.GetDirectoryName(cls_Import.SIGNFILE))
                                        End If
                                        ' WriteAllBytes replaces a file of the same name. The job
                                        ' id and timestamp in the name keep images apart.
                                        File.WriteAllBytes(cls_Import.SIGNFILE, imageBytes)

                                        ' Sicherung des cls_Import in das Verzeichnis
                                        prs_save(Path.Combine(cls_EMU.dir_to_emu, "Sign_" & status.jobid & "_" & GlobalFunctions.GetDateTimeLongAsStringWithoutCharacter(GlobalFunctions.DateOrTime.DateTime) & ".txt"))

                                        ' Marking read comes last, after both the image and the
                                        ' record file exist.
                                        GlobalFunctions.pusf_mark_order_as_read(status.extensions.jobstatusid, user)
                                    ElseIf status.extensions.type = "picture" And status.extensions.data <> Nothing Then
                                        Dim _name As String = ""
                                        If String.IsNullOrWhiteSpace(status.extensions.lastName) Then
                                            If String.IsNullOrWhiteSpace(status.extensions.firstName) Then
                                                _name = "keine Angabe"
                                            Else
                                                _name = status.extensions.firstName
                                            End If
                                        Else
                                            _name = status.extensions.lastName
                                            If Not String.IsNullOrWhiteSpace(status.extensions.firstName) Then
                                                _name &= ", " & status.extensions.firstName
                                            End If

                                        End If
                                        ' Besides the common fields, the photo record carries only
                                        ' FOTOFILE; prs_save writes it as a 1000 line with
                                        ' "FOTOFILE=PIX\" and the file name.
                                        With cls_Import
                                            .Nummer = "1000"
                                            .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(status.deviceid, cls_Vehiclelist.List)
                                            .FOTOFILE = Path.Combine(cls_EMU.dir_to_emu, "PIX", "Foto_" & status.jobid & "_" & GlobalFunctions.GetDateTimeLongAsStringWithoutCharacter(GlobalFunctions.DateOrTime.DateTime) & ".png")
                                            .Datum = Date.Now.ToString("yyyyMMdd")
                                            .Zeit = Date.Now.ToString("HHmm")
                                            .Nachrichten_Nummer = status.extensions.StationID
                                        End With
                                        Dim imageBytes As Byte() = Convert.FromBase64String(status.extensions.data)
                                        If File.Exists(_statusfilename) Then
                                            File.Delete(_statusfilename)
                                        End If
                                        If Not Directory.Exists(Path.GetDirectoryName(cls_Import.FOTOFILE)) Then
                                            Directory.CreateDirectory(Path.GetDirectoryName(cls_Import.FOTOFILE))
                                        End If
                                        ' As with signatures, WriteAllBytes replaces an image of
                                        ' the same name; the PIX folder was created just above if
                                        ' it was missing.
                                        File.WriteAllBytes(cls_Import.FOTOFILE, imageBytes)
                                        ' Sicherung des cls_Import in das Verzeichnis
                                        prs_save(Path.Combine(cls_EMU.dir_to_emu, "Foto_" & status.jobid & "_" & GlobalFunctions.GetDateTimeLongAsStringWithoutCharacter(GlobalFunctions.DateOrTime.DateTime) & ".txt"))

                                        GlobalFunctions.pusf_mark_order_as_read(status.extensions.jobstatusid, user)
                                    End If

                                Catch ex As Exception

                                End Try
                            Else
                                ' A change with neither StationID nor tourID produces no file: it
                                ' is marked read and skipped. If both are set, StationID wins and
                                ' the change is written as a station status.
                                If status.extensions.StationID Is Nothing Then
                                    If status.tourID Is Nothing Then
                                        GlobalFunctions.pusf_mark_order_as_read(status.extensions.jobstatusid, user)
                                        Continue For
                                    Else
                                        fo_Action = "Tourstatus"
                                    End If
                                Else
                                    fo_Action = "Stationsstatus"
                                End If

                                ' CDate parses with the current culture. A time it cannot parse
                                ' throws into the Catch, and the change stays unread.
                                fo_dateTime = CDate(GlobalFunctions.pusf_Date_to_UTC(CDate(status.time)))
                                fo_return = fo_dateTime.ToString(dateFormate)
                                ' order holds the device's position at the time of this pass, not
                                ' at the time of the status change.
                                Dim order = GlobalFunctions.pusf_get_position(status.deviceid, user, False)
                                cls_Import = New Import
                                Dim _PosBreite = prf_Winsped_Convert_Position(order.lat, "N")
                                Dim _PosLaenge = prf_Winsped_Convert_Position(order.lon, "E")
                                cls_Import = New Import
                                ' Tour and station status files are named by the tour id. Slash,
                                ' dot, comma, "!", "?", ";" and ":" in it become "#", and the
                                ' timestamp follows without a separator. The tour id "T/12.3"
                                ' gives a file named "T#12#3" plus ddMMyy_HHmmss and ".txt".
                                neupfad = System.Text.RegularExpressions.Regex.Replace(If(status.tourID, ""), "[\/.,!?;:]", "#")
                                If fo_Action = "Tourstatus" Then
                                    cls_Import = New Import
                                    With cls_Import
                                        ' The gateway status name is translated into the record
                                        ' number through the tour list.
                                        .Nummer = GlobalFunctions.pusf_Translate_TourID_GPS_to_EMU(status.name, cls_Tourlist.List)
                                        .Nachrichten_Nummer = status.extensions.Typ
                                        .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(status.deviceid, cls_Vehiclelist.List)
                                        .PosLaenge = _PosLaenge
                                        .PosBreite = _PosBreite
                                        .Datum = Date.Now.ToString("yyyyMMdd")
                                        .Zeit = Date.Now.ToString("HHmm")
                                    End With
                                    GlobalFunctions.puss_log_data(cls_EMU, "Tourstatus für die Tour " & cls_Import.Nachrichten_Nummer & " erhalten. Status = " & status.name & " / " & cls_Import.Nummer, dir_debug, )
                                    ' The jobstatusid is passed to pusf_path_with_id_if_taken
                                    ' along with the timestamped name, since several changes can
                                    ' be written within the same second.
                                    prs_save(GlobalFunctions.pusf_path_with_id_if_taken(Path.Combine(cls_EMU.dir_to_emu, neupfad & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt"), status.extensions.jobstatusid))
                                    GlobalFunctions.pusf_mark_order_as_read(status.extensions.jobstatusid, user)
                                ElseIf fo_Action = "Stationsstatus" Then
                                    With cls_Import
                                        ' For stations, the translation also gets extensions.Typ
                                        ' besides the status name.
                                        .Nummer = GlobalFunctions.pusf_Translate_StationID_GPS_to_EMU(status.name, cls_Stationlist.List, status.extensions.Typ)

                                        Try
                                            .Nachrichten_Nummer = status.extensions.Typ
                                        Catch ex As Exception
                                            .Nachrichten_Nummer = status.tourID
                                        End Try

                                        .Fahrzeug_ID = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(status.deviceid, cls_Vehiclelist.List)
                                        .PosLaenge = _PosLaenge
                                        .PosBreite = _PosBreite
                                        .Datum = Date.Now.ToString("yyyyMMdd")
                                        .Zeit = Date.Now.ToString("HHmm")

                                    End With
                                    ' The log line uses status.extensions.TourID, while the file
                                    ' name above is built from status.tourID, set in the first
                                    ' pass.
                                    GlobalFunctions.puss_log_data(cls_EMU, "Stationsstatus für die Station " & cls_Import.Nachrichten_Nummer & " mit der Tournummer (" & status.extensions.TourID & ") erhalten. Status = " & status.name & " / " & cls_Import.Nummer, dir_debug, )
                                    prs_save(GlobalFunctions.pusf_path_with_id_if_taken(Path.Combine(cls_EMU.dir_to_emu, neupfad & DateTime.Now.ToString("ddMMyy_HHmmss") & ".txt"), status.extensions.jobstatusid))
                                    GlobalFunctions.pusf_mark_order_as_read(status.extensions.jobstatusid, user)
                                End If
                            End If


                        Catch ex As Exception

                        End Try

                    Next
                End If
#End Region

            Catch ex As Exception
                ' Errors outside the per-change Try, such as the request, the parsing or the sort,
                ' end the pass here; pus_Order_State then tries again after its interval.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' GDI+ needs the source stream for the whole life of an Image, so the MemoryStream is not
        ''' disposed here. Returns Nothing for data that is not an image.
        ''' </summary>
        Public Function ImageDeserialize(ByVal data As Byte()) As Image
            Try
                ' Image.FromStream throws ArgumentException for bytes that are not an image, which
                ' the Catch turns into Nothing.
                Dim img As Image = Image.FromStream(New IO.MemoryStream(data))
                Return img
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Always writes BMP, whatever the source format was. Returns Nothing on any failure,
        ''' including Nothing input.
        ''' </summary>
        Public Function ImageSerialize(ByVal data As Image) As Byte()
            Try
                Dim mstream As New System.IO.MemoryStream()
                ' The array holds a complete BMP file, header included, so it can be written to
                ' disk as it is.
                data.Save(mstream, System.Drawing.Imaging.ImageFormat.Bmp)
                mstream.Flush()
                Dim arr As Byte() = mstream.ToArray()
                Return arr
            Catch ex As Exception
                Return Nothing
            End Try

        End Function
        Public Function ImageResize()
        End Function
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Public Property filename_status As String Implements IEmulation.filename_status
        ''' <summary>
        ''' The list pus_Position walks each round; pus_New sets it from the constructor argument.
        ''' </summary>
        Public Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
        ''' <summary>
        ''' Starts as a new Emulation and is replaced by puf_Load_EmulationConfig. Every loop reads
        ''' its folders and intervals from this object on each pass, so the loops see whatever it
        ''' holds at that moment.
        ''' </summary>
        Public Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Public Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
        ''' <summary>
        ''' Filled by puf_Load_StationStateList and read when a station status number is looked up.
        ''' </summary>
        Public Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        ''' <summary>
        ''' Filled by puf_Load_TourStateList and read when a tour status number is looked up.
        ''' </summary>
        Public Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        ''' <summary>
        ''' Filled by puf_Load_VehicleList; every vehicle ID translation in this class reads its
        ''' List.
        ''' </summary>
        Public Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Public Property delayTime As Integer Implements IEmulation.delayTime
        Public Property fileexception As New FileExceptionList Implements IEmulation.fileexception
        Public Property filename_emulation As String Implements IEmulation.filename_emulation
        Public Property filename_orderstate As String Implements IEmulation.filename_orderstate
        Public Property filename_stationstate As String Implements IEmulation.filename_stationstate
        Public Property filename_tourstate As String Implements IEmulation.filename_tourstate
        Public Property filename_vehicle As String Implements IEmulation.filename_vehicle
        Public Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
        Public Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Public Property filename_ereignis As String Implements IEmulation.filename_ereignis
        Public Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
        Public Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
        Public Property name As String Implements IEmulation.name
        ''' <summary>
        ''' The account supplies the gateway credentials account and key, url_www, the zip setting
        ''' sent as nozlib, waitingTime for prs_Add_Files and dir_debug as the fallback log folder.
        ''' </summary>
        Public Property user As New Account Implements IEmulation.user
        Public Property filename_debug As String Implements IEmulation.filename_debug
        Public Property cls_FileEnableList As New FileEnable Implements IEmulation.cls_FileEnableList
        Public Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        Public Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Public Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
        Public Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Public Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Public Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask
        Public Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
        Public Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
        Public Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist
        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter
        Public Property FTP_Server As String Implements IEmulation.FTP_Server
        Public Property FTP_User As String Implements IEmulation.FTP_User
        Public Property FTP_Password As String Implements IEmulation.FTP_Password
        Public Property FTP_Port As String Implements IEmulation.FTP_Port
        Public Property FTP_Version As String Implements IEmulation.FTP_Version
    End Class

    ''' <summary>
    ''' One record of the file interface, with one property per key. All values are kept as strings
    ''' without conversion. SIGNFILE, SIGNTXT and FOTOFILE are set only on outgoing 715 and 1000
    ''' records.
    ''' </summary>
    <Serializable()>
    Public Class e
        Private _datum_date As Date
        ''' <summary>
        ''' The record type as text: prs_save compares it as text, while prs_Add_Files and the tour
        ''' builders parse it as a number.
        ''' </summary>
        Public Property Nummer As String
        Public Property Datum As String
        Public Property Zeit As String
        ''' <summary>
        ''' The file-side vehicle ID; requests to the gateway use the device id translated from it
        ''' through cls_Vehiclelist.
        ''' </summary>
        Public Property Fahrzeug_ID As String
        ''' <summary>
        ''' Echoed into outgoing 115 records; status records carry the job's ReferenzId or StationID
        ''' here instead.
        ''' </summary>
        Public Property Nachrichten_Nummer As String
        Public Property Fahrertext As String
        ''' <summary>
        ''' In outgoing records it holds seven digits and a letter from
        ''' prf_Winsped_Convert_Position; in incoming ones, the raw text from the file.
        ''' </summary>
        Public Property PosBreite As String
        Public Property PosLaenge As String
        Public Property AufNr As String
        Public Property BelVonDat As String
        Public Property BelBisDat As String
        Public Property AbgOrt As String
        Public Property EmgOrt As String
        Public Property TatsGew As String
        Public Property Inhalt As String
        Public Property UPDATE As String
        ''' <summary>
        ''' Holds the tour number to cancel in a 205 or 305 record.
        ''' </summary>
        Public Property DELETE As String
        Public Property KunAbsName1 As String
        Public Property KunAbsStrasse As String
        Public Property AbgLkz As String
        Public Property AbgPlz As String
        Public Property AbgBreite As String
        Public Property AbgLaenge As String
        Public Property BelVonZeit As String
        Public Property BelBisZeit As String
        Public Property KunEmpName1 As String
        Public Property KunEmpStrasse As String
        Public Property EmgLkz As String
        Public Property EmgPlz As String
        Public Property EmgBreite As String
        Public Property EmgLaenge As String
        Public Property EntVonDat As String
        Public Property EntBisDat As String
        Public Property EntVonZeit As String
        Public Property EntBisZeit As String
        Public Property PALAnz As String
        Public Property PAL As String
        Public Property TourNr As String
        Public Property TourDatum As String
        Public Property BelBreite As String
        Public Property BelLaenge As String
        Public Property StationPosNr As String
        ''' <summary>
        ''' "10" and "20" are the codes that the tour builder and TexteErsetzen translate; other
        ''' values either pass through unchanged or are left out.
        ''' </summary>
        Public Property StationArt As String
        Public Property StationLStName1 As String
        Public Property StationLStName2 As String
        Public Property StationLStStrasse As String
        Public Property StationLStStrasseName As String
        ''' <summary>
        ''' Built by appending in prs_read, so it carries a leading space whenever it was set from a
        ''' file.
        ''' </summary>
        Public Property StationLStStrasseNummer As String
        Public Property StationLkz As String
        Public Property StationPlz As String
        Public Property StationOrt As String
        Public Property StationBreite As String
        Public Property StationLaenge As String
        Public Property StationVonDat As String
        Public Property StationVonZeit As String
        Public Property StationBisDat As String
        Public Property StationBisZeit As String
        Public Property AufInfo As String
        Public Property TxtInfo As String
        Public Property TxtAnlief As String
        Public Property Free1 As String
        Public Property AufIntNr As String
        Public Property AufPosNr As String
        Public Property BelNr As String
        Public Property BelLkz As String
        Public Property BelPlz As String
        Public Property BelOrt As String
        Public Property KunBelLStName1 As String
        Public Property KunBelLStName2 As String
        Public Property KunBelLStStrasse As String
        Public Property BelLkzISO As String
        Public Property EmgLkzISO As String
        Public Property VPE As String
        Public Property VPEAnz As String
        Public Property KunUrAbsNAme1 As String
        Public Property KunUrAbsStrasse As String
        Public Property KunUrAbsLkz As String
        Public Property KunUrAbsPlz As String
        Public Property KunUrAbsOrt As String
        Public Property KunEndEmpName1 As String
        Public Property KunEndEmpStrasse As String
        Public Property KunEndEmpLkz As String
        Public Property KunEndEmpPlz As String
        Public Property KunEndEmpOrt As String
        Public Property KunEmpLStName1 As String
        Public Property KunEmpLStName2 As String
        Public Property KunEmpLStStrasseName As String
        Public Property KunEmpLStStrasseNummer As String
        Public Property KunBelLStStrasseName As String
        Public Property KunBelLStStrasseNummer As String
        Public Property RefNr As String
        Public Property LiefNr As String
        Public Property KommNr As String

        ''' <summary>
        ''' A full path under the PIX folder in dir_to_emu; prs_save writes only its file name.
        ''' </summary>
        Public Property SIGNFILE As String
        Public Property SIGNTXT As String
        Public Property FOTOFILE As String

    End Class
    ''' <summary>
    ''' Holds the records of the file being handled. The setter replaces the whole list.
    ''' </summary>
    <Serializable()>
    Public Class Export
        ''' <summary>
        ''' Created together with the object, so List is not Nothing unless the setter is handed
        ''' Nothing.
        ''' </summary>
        Private _lst As New List(Of e)()

        Public Property List() As List(Of e)
            Get
                Return _lst
            End Get
            Set(ByVal value As List(Of e))
                _lst = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' An outgoing record. It has the same fields as e, so prs_save reads them by the same names.
    ''' </summary>
    <Serializable()> Public Class Import
        Inherits e
    End Class
End Class
