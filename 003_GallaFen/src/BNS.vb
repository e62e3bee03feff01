''' <summary>
''' Moves data between exchange folders and a web portal reached through pusf_send at user.url_www.
''' cls_BNS implements IEmulation: pus_Filewatcher picks up freetext and trip XML files from
''' dir_to_gps, turns each into a portal send request, writes a message_status or trip answer into
''' dir_to_emu and then archives and deletes or fails the input. pus_From_Device, pus_Position and
''' pus_Order_State poll the portal and write freetext_, position_ and trip_status_ files into
''' dir_to_emu. All of them share cls_EMU for folders and intervals, user for credentials and
''' cls_Vehiclelist for translating vehicle ids, so the loops rely on puf_Load_EmulationConfig and
''' puf_Load_VehicleList having run first. Data holds the serializable shapes of those files and a
''' timestamp helper, and BNSConfig holds the schema and client ids read in the constructor.
''' </summary>
<System.Serializable()> _
Public Class BNS
    ''' <summary>
    ''' Implements IEmulation for this link. pus_Filewatcher and pus_Order_State loop without end,
    ''' and pus_From_Device and pus_Position do so whenever Appliancelist is set, so each blocks the
    ''' thread that calls it. The Load functions that do real work log any error and return False
    ''' instead of throwing, and the constructor swallows its own errors.
    ''' </summary>
    <System.Serializable()> _
    Public Class cls_BNS
        Implements IEmulation

#Region "Eigenschaften"
        ''' <summary>
        ''' Every puss_log_data call in this class passes this path as its log target.
        ''' </summary>
        Dim dir_debug As String
        ''' <summary>
        ''' Both ids end up in the headers built by prs_message_from_device, prs_position and
        ''' prs_get_orderstate.
        ''' </summary>
        Private schema_id As Integer = 38
        Private client_id As Integer = 1

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Public Property filename_status As String Implements IEmulation.filename_status
        ''' <summary>
        ''' Set to the caller's list by pus_New, which replaces the instance created here. Each
        ''' entry's id is the device id passed to the portal by the message and position loops, and
        ''' a Nothing list stops both of them.
        ''' </summary>
        Public Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
        ''' <summary>
        ''' Replaced by puf_Load_EmulationConfig. Its folders (dir_to_gps, dir_to_emu and the
        ''' archive paths) and its watcher intervals in milliseconds are read by every loop in this
        ''' class, and it is also passed to each log call.
        ''' </summary>
        Public Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Public Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
        Public Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Public Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        ''' <summary>
        ''' Replaced by puf_Load_VehicleList. Its List is the lookup that every
        ''' pusf_Translate_VehicleID call receives, in both directions between the vehicle ids in
        ''' the exchange files and the device ids on the portal.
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
        ''' Replaced by pus_New. This class reads the portal address url_www from it, along with the
        ''' login fields account and key, the zip flag, the per-file wait waitingTime and the
        ''' folders dir_config and dir_debug.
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
#End Region

        ''' <summary>
        ''' Stores the caller's objects through pus_New first, so user.dir_config is available for
        ''' the config path below. The fixed file names that follow are the ones
        ''' puf_Load_EmulationConfig and puf_Load_VehicleList use to find their files.
        ''' </summary>
        Public Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, applianceList)
                filename_vehicle = "TALNOTIX_EMU_BNS_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_BNS_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_BNS_Tourstatus.xml"
                filename_emulation = "TALNOTIX_EMU_BNS.xml"
                ' No order state file is used. puf_Load_OrderStateList returns True without
                ' reading anything.
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_BNS_Debug.txt"
                name = "BNS"

                'TALNOTIX_EMU_BNS_Config.xml
                Dim confiFile_name As String = "TALNOTIX_EMU_BNS_Config.xml"
                ' If user.dir_config is Nothing, Path.Combine throws ArgumentNullException and the
                ' catch below logs it. schema_id and client_id then keep 38 and 1.
                Dim configfile_path As String = System.IO.Path.Combine(user.dir_config, confiFile_name)
                Dim cls_bnsConfig As New BNSConfig

                ' The config file holds schema_id and client_id. If it is missing, it is created
                ' with 1 for both, and those values are then used.
                If System.IO.File.Exists(configfile_path) = True Then
                    ' The deserialized object replaces the empty BNSConfig, and its two values are
                    ' taken over by the fields below.
                    cls_bnsConfig = pusf_default_Deserialisieren(configfile_path, cls_bnsConfig)
                Else
                    cls_bnsConfig.client_id = 1
                    cls_bnsConfig.schema_id = 1
                    pusf_default_Serialisieren(configfile_path, cls_bnsConfig)
                End If
                ' The config values overwrite the field defaults. The defaults of 38 and 1 remain
                ' only if reading or writing the config throws.
                With cls_bnsConfig
                    schema_id = .schema_id
                    client_id = .client_id
                End With
                ' This line is reached only when the config step did not throw. Otherwise
                ' delayTime keeps the Integer default of 0.
                delayTime = 100
            Catch ex As Exception
                ' The constructor never throws. Any file names assigned before the error keep
                ' their values, and the rest stay Nothing.
                System.Diagnostics.Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Has no body, so a call returns at once.
        ''' </summary>
        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub

        ''' <summary>
        ''' Returns True without loading anything, so a caller that checks the result treats this
        ''' step as done.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function

        ''' <summary>
        ''' Never returns. Each pass hands the files currently in dir_to_gps to prs_Add_Files and
        ''' then waits Filewatcher_interval milliseconds. A file that arrives after a pass has
        ''' listed the folder is picked up on the next pass.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            ' On Error Resume Next keeps the watcher loop running. Any failing statement is
            ' skipped and the loop continues.
            On Error Resume Next
            Do
                ' prs_Add_Files catches its own errors, so even a failed pass reaches the sleep.
                prs_Add_Files(Me.cls_EMU.dir_to_gps)
                Threading.Thread.Sleep(Me.cls_EMU.Filewatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Polls every appliance in turn for new portal messages and then sleeps
        ''' Devicewatcher_interval milliseconds. A device whose query fails is logged inside
        ''' prs_message_from_device and does not stop the round.
        ''' </summary>
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
            On Error Resume Next
            Do
                ' If the list is Nothing, polling stops after one log entry. An empty list keeps
                ' the loop running without any portal calls.
                If Not Me.Appliancelist Is Nothing Then
                    'erst einmal alle Geräte prüfen, ob neue Nachrichten vorhanden sind
                    For i = 0 To Me.Appliancelist.Count - 1
                        ' The arguments are mode "0", new messages only ("1"), and at most 1000
                        ' messages per call.
                        Me.prs_message_from_device(Me.Appliancelist(i).id, "0", "1", "1000")
                    Next
                Else
                    ' Exit Do returns from the method. Polling does not resume unless the method
                    ' is called again.
                    puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. Nachrichtenabfrage beendet.", dir_debug, False)
                    Exit Do
                End If
                ' prs_message_from_device also pauses one second per received message. A round
                ' that brings three new messages therefore lasts at least three seconds plus this
                ' interval.
                Threading.Thread.Sleep(Me.cls_EMU.Devicewatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Stores the three objects by reference, so the lists stay shared with the caller. Entries
        ''' the caller adds to ApplianceList later are seen by the polling loops on their next
        ''' round.
        ''' </summary>
        Public Sub pus_New(user As Account, fileexceptions As FileExceptionList, ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Try
                Me.user = user
                Me.fileexception = fileexceptions
                Me.Appliancelist = ApplianceList
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Never returns. Each pass fetches the new status changes through prs_get_orderstate and
        ''' then waits Statewatcher_interval milliseconds.
        ''' </summary>
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
            On Error Resume Next
            Do
                Me.prs_get_orderstate()
                Threading.Thread.Sleep(Me.cls_EMU.Statewatcher_interval)
            Loop
        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position
            ' prs_position loops forever, so this method returns only when there is no device
            ' list.
            If Not Me.Appliancelist Is Nothing Then
                'erst einmal alle Geräte prüfen, ob neue Positionen vorhanden sind
                Me.prs_position()
            Else
                puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. Positionsabfrage beendet.", dir_debug, False)
            End If
        End Sub

        ''' <summary>
        ''' Loads the emulation settings for this user from filename_emulation, fills in the log
        ''' folder and then derives the log path. On failure dir_debug still holds its previous
        ''' value, which is Nothing on the first call.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                Me.cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)
                ' If no log folder is configured, the user's debug folder is used.
                If Me.cls_EMU.dir_log Is Nothing Then
                    ' This keeps dir_log from being Nothing, so the Path.Combine below has a
                    ' folder, as long as user.dir_debug is set.
                    Me.cls_EMU.dir_log = Me.user.dir_debug
                End If
                ' dir_debug is built here, so this method must run before anything that logs.
                ' Until then, log calls receive Nothing as their path.
                dir_debug = System.IO.Path.Combine(Me.cls_EMU.dir_log, Me.filename_debug)

                puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Creates each configured exchange, database, log and archive folder that does not exist
        ''' yet. All steps share one Try, so the first folder that cannot be created ends the method
        ''' with False. The folders after it in this list are then not attempted.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With Me.cls_EMU
                    'Verzeichnisse erstellen
                    If Not .art_to_gps Is Nothing Then
                        If Not System.IO.Directory.Exists(.art_to_gps) Then
                            System.IO.Directory.CreateDirectory(.art_to_gps)
                        End If
                    End If

                    If Not .dir_to_gps Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_to_gps) Then
                            System.IO.Directory.CreateDirectory(.dir_to_gps)
                        End If
                    End If

                    If Not .dir_to_emu Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_to_emu) Then
                            System.IO.Directory.CreateDirectory(.dir_to_emu)
                        End If
                    End If

                    If Not .dir_db Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_db) Then
                            System.IO.Directory.CreateDirectory(.dir_db)
                        End If
                    End If

                    ' Nothing paths are skipped. CreateDirectory also creates any missing parent
                    ' folders.
                    If Not .dir_log Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_log) Then
                            System.IO.Directory.CreateDirectory(.dir_log)
                        End If
                    End If

                    If Not .dir_archiv_success Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_archiv_success) Then
                            System.IO.Directory.CreateDirectory(.dir_archiv_success)
                        End If
                    End If

                    If Not .dir_archiv_error Is Nothing Then
                        If Not System.IO.Directory.Exists(.dir_archiv_error) Then
                            System.IO.Directory.CreateDirectory(.dir_archiv_error)
                        End If
                    End If
                End With

                ' Logged only after every folder exists or was skipped as Nothing.
                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns True without loading anything. The station, tour, FMS status and unit
        ''' translation loaders below do the same.
        ''' </summary>
        Public Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList
            Return True
        End Function

        Public Function puf_Load_StationStateList() As Boolean Implements IEmulation.puf_Load_StationStateList
            Return True
        End Function

        Public Function puf_Load_TourStateList() As Boolean Implements IEmulation.puf_Load_TourStateList
            Return True
        End Function

        Public Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Return True
        End Function

        ''' <summary>
        ''' Unless the interval is 0, the loop only sleeps. The calling thread stays occupied while
        ''' no FMS data is requested or written.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            ' An interval of 0 turns the FMS watcher off at once.
            If Me.cls_EMU.Fmswatcher_interval = 0 Then
                Exit Sub
            End If
            Do
                Threading.Thread.Sleep(Me.cls_EMU.Fmswatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Reads filename_vehicle for this user into cls_Vehiclelist. Until this succeeds, every id
        ''' translation runs against the instance created with the field.
        ''' </summary>
        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Try
                Me.cls_Vehiclelist = pusf_get_VehicleList(user, filename_vehicle)

                puss_log_data(cls_EMU, "Fahrzeugliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True
        End Function

#Region "Dateizugriffe"
        ''' <summary>
        ''' Lists the top-level files of _dir, then dispatches each one by the name of its XML root
        ''' element: freetext goes to prs_message_to_device and trip goes to pf_BNS_Tour_Create.
        ''' Files that cannot be parsed as XML go to puss_fail_file.
        ''' </summary>
        Private Sub prs_Add_Files(_dir As String)
            Try
                ' The folder contents are collected first. The handlers delete or move each file,
                ' and that must not happen while the folder is still being enumerated.
                Dim lst_files As New Dictionary(Of String, String)
                ' A missing or unset _dir throws here. The error is logged, and the next watcher
                ' pass tries again.
                For Each FileElement As String In My.Computer.FileSystem.GetFiles(_dir, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim fileinfos As New System.IO.FileInfo(FileElement)
                    ' The key is the full path, which is unique within one folder listing, so Add
                    ' cannot meet a duplicate here.
                    lst_files.Add(fileinfos.FullName, fileinfos.Extension)
                Next FileElement

                ' A file that fails to load is logged and handed to puss_fail_file, and the pass
                ' goes on with the next file.
                For Each FileElement In lst_files
                    ' This waits user.waitingTime milliseconds before every file, including the
                    ' first one.
                    System.Threading.Thread.Sleep(CInt(user.waitingTime))
                    ' If another process removed the file after the listing, Load below throws and
                    ' the file takes the error path.
                    Dim FI As New System.IO.FileInfo(FileElement.Key)
                    Dim XmlDoc As New Xml.XmlDocument
                    Try
                        ' Parsing here only decides which handler gets the file. Each handler
                        ' deserializes the file again from its path.
                        XmlDoc.Load(FI.FullName)
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                        puss_fail_file(FI, user, cls_EMU)
                        Continue For
                    End Try
                    XmlDoc = pusf_ChangeXmlEncoding(XmlDoc, "utf-8")
                    Dim Node As Xml.XmlNode
                    Node = XmlDoc.DocumentElement
                    ' Files whose root element is neither freetext nor trip are neither processed
                    ' nor moved. They are loaded again on every pass.
                    If Node.Name = "freetext" Then
                        'Freitext 
                        Me.prs_message_to_device(FI.FullName)
                    ElseIf Node.Name = "trip" Then
                        ' Success and failure are handled inside this call, which either archives
                        ' and deletes the file or hands it to puss_fail_file.
                        Me.pf_BNS_Tour_Create(FI.FullName, FI)
                    End If
                Next
            Catch ex As Exception
                ' Reached when the folder cannot be listed or when a handler's Finally block
                ' throws. The remaining files of this pass then wait for the next pass.
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Sends the text of one freetext file to the vehicle it addresses and writes a
        ''' message_status answer into dir_to_emu. It then archives and deletes the input, or hands
        ''' it to puss_fail_file if any step threw.
        ''' </summary>
        Private Sub prs_message_to_device(_path As String)
            Dim FI As String = _path
            ' Starts as True and is cleared only in the catch. The Finally block tests this flag
            ' to choose between archiving and failing.
            Dim ExecuteStatus As Boolean = True
            Try
                Dim cls_Message_from_EMU As New Data.freetext
                Dim cls_message_Answer As New Data.messages
                cls_message_Answer.message_status = New Data.message_status


                ' A file that does not match Data.freetext throws here, so no request is sent and
                ' the file is failed.
                cls_Message_from_EMU = pusf_default_Deserialisieren(FI, cls_Message_from_EMU)
                Dim cls_for_GPS As New Send
                Dim sent As String = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString

                With cls_for_GPS
                    .module = "message"
                    .action = "send"
                    .user = user.account
                    .pwd = user.key
                    ' The exchange file names the vehicle by its numeric vehicle_id, and the
                    ' lookup turns that into the portal's device id. A missing receiver or
                    ' vehicle_data makes this line throw.
                    .deviceid = pusf_Translate_VehicleID_EMU_to_GPS(CStr(cls_Message_from_EMU.header.header_data.receiver.vehicle_data.vehicle_id), cls_Vehiclelist.List)
                    .data = cls_Message_from_EMU.text
                    ' The text is sent both plainly and as Base64 of its UTF-8 bytes. "Hi" becomes
                    ' "SGk=".
                    .data64 = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_Message_from_EMU.text))
                    ' Every request carries the account name and key from user.
                    .nozlib = user.zip
                End With

                ' The reply is read below as plain key:=value text, not parsed as XML.
                Dim myXML_Answer As String = pusf_send(user.url_www, cls_for_GPS)
                ' In Visual Basic a String compared with Nothing is compared as an empty string. A
                ' Nothing reply and an empty reply both skip the parsing.
                If myXML_Answer <> Nothing Then
                    ' The answer has the form key:=value;key:=value. Empty pieces from a trailing
                    ' ; are dropped here.
                    Dim aryXML_Answer() As String = myXML_Answer.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim aryXML_first() As String
                    For y = 0 To aryXML_Answer.Count - 1
                        ' For example, "return:=-1" splits into "return" and "-1", which sets
                        ' return to -1. The inner loop repeats these checks once per part, with
                        ' the same outcome each time.
                        aryXML_first = Split(aryXML_Answer(y), ":=")
                        For x = 0 To aryXML_first.Count - 1
                            If aryXML_first(0) = "return" Then
                                ' A return piece without ":=" has no second element and throws.
                                ' The file then goes to puss_fail_file.
                                cls_for_GPS.[return] = CInt(aryXML_first(1))
                            End If
                            If aryXML_first(0) = "reason" Then
                                cls_for_GPS.reason = aryXML_first(1)
                            End If
                            If aryXML_first(0) = "anzahl" Then
                                ' A non-numeric anzahl value makes CInt throw. That fails the
                                ' whole file even if return was already -1.
                                cls_for_GPS.anzahl = CInt(aryXML_first(1))
                            End If
                            If aryXML_first(0) = "template" Then
                                cls_for_GPS.template = aryXML_first(1)
                            End If
                            If aryXML_first(0) = "job1" Then
                                cls_for_GPS.job1 = aryXML_first(1)
                            End If
                        Next
                    Next
                End If
                ' A return value of -1 means the portal accepted the message. Any other value, or
                ' no answer at all, is reported as status 9.
                If cls_for_GPS.[return] = -1 Then
                    'Message erfolgreich übermittelt
                    cls_message_Answer.message_status = New Data.message_status
                    With cls_message_Answer.message_status
                        ' message_id_reference ties the answer to the id of the incoming message.
                        .message_id_reference = cls_Message_from_EMU.header.header_data.message_id
                        ' Status 0 marks the message as delivered to the portal, and the failure
                        ' branch uses 9.
                        .message_status_id = 0
                        .message_status_text = "übermittelt"
                        .message_status_description = "Nachricht übermittelt"
                        ' Both the sent and the not-sent status are marked as not final.
                        .message_status_is_final = 0
                        .header = New Data.header
                        With .header.header_data
                            .message_action = 0
                            .sender = New Data.sender
                            .sender.vehicle_data = New Data.vehicle_data
                            With .sender.vehicle_data
                                ' The status names the vehicle the message was addressed to as its
                                ' sender. The ids are copied from the incoming message, not from
                                ' the config.
                                .vehicle_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.vehicle_id
                                .external_vehicle_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.external_vehicle_id
                                .license = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.license
                                .vehicle_system_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.vehicle_system_id
                            End With
                            ' The send time is the local time at which the answer is built, with
                            ' the offset computed by Data.ToIso8601.
                            .sent = Data.ToIso8601(System.DateTime.Now)
                            .client_id = cls_Message_from_EMU.header.header_data.client_id
                            .message_id = cls_Message_from_EMU.header.header_data.message_id
                            .message_Reference_id = cls_Message_from_EMU.header.header_data.message_Reference_id
                            .schema_id = cls_Message_from_EMU.header.header_data.schema_id
                        End With
                    End With
                    puss_log_data(cls_EMU, "Nachricht mit der Nachrichtennummer: " & cls_Message_from_EMU.header.header_data.message_id.ToString & " wurde an das Gerät (" & cls_Message_from_EMU.header.header_data.receiver.vehicle_data.license & ") gesendet.", dir_debug, False)
                Else
                    'Message nicht übermittelt
                    cls_message_Answer.message_status = New Data.message_status
                    With cls_message_Answer.message_status
                        .message_id_reference = cls_Message_from_EMU.header.header_data.message_id
                        .message_status_id = 9
                        .message_status_text = "nicht übermittelt"
                        .message_status_description = "Nachricht wurde nicht übermittelt"
                        .message_status_is_final = 0
                        .header = New Data.header
                        With .header.header_data
                            .message_action = 0
                            .sender = New Data.sender
                            .sender.vehicle_data = New Data.vehicle_data
                            With .sender.vehicle_data
                                .vehicle_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.vehicle_id
                                .external_vehicle_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.external_vehicle_id
                                .license = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.license
                                .vehicle_system_id = cls_Message_from_EMU.header.header_data.receiver.vehicle_data.vehicle_system_id
                            End With
                            .sent = Data.ToIso8601(System.DateTime.Now)
                            .client_id = cls_Message_from_EMU.header.header_data.client_id
                            .message_id = cls_Message_from_EMU.header.header_data.message_id
                            .message_Reference_id = cls_Message_from_EMU.header.header_data.message_Reference_id
                            .schema_id = cls_Message_from_EMU.header.header_data.schema_id
                        End With
                    End With
                    puss_log_data(cls_EMU, "Nachricht mit der Nachrichtennummer: " & cls_Message_from_EMU.header.header_data.message_id.ToString & " konnte nicht an das Gerät (" & cls_Message_from_EMU.header.header_data.receiver.vehicle_data.license & ") gesendet werden.", dir_debug, False)
                End If
                ' One status file is written per message, named after its message_id. This happens
                ' for both outcomes.
                pusf_default_Serialisieren(System.IO.Path.Combine(cls_EMU.dir_to_emu, "message_status_" & cls_Message_from_EMU.header.header_data.message_id.ToString & ".xml"), cls_message_Answer)
            Catch ex As Exception
                ' Any throw above lands here, including a failed deserialization, a failed id
                ' lookup and a failure to write the status file. ExecuteStatus then routes the
                ' input to puss_fail_file.
                puss_log_data(cls_EMU, ex, dir_debug)
                ExecuteStatus = False
            Finally
                ' Only an exception counts as a failure here. If the portal refuses the message, a
                ' "nicht übermittelt" status is still written and the input file is archived and
                ' deleted as processed.
                If ExecuteStatus = False Then
                    ' Because of the existence check, a file already removed elsewhere is neither
                    ' failed nor archived.
                    If System.IO.File.Exists(FI) Then
                        Dim _fi As New System.IO.FileInfo(FI)
                        puss_fail_file(_fi, user, cls_EMU)
                    End If
                Else
                    If System.IO.File.Exists(FI) Then
                        Dim fifi As New System.IO.FileInfo(FI)
                        ' Only the exact string "1" turns on archiving. The copy is taken before
                        ' Kill removes the original.
                        If cls_EMU.active_archiv_success = "1" Then
                            ' If the copy throws, the exception leaves this Finally block before
                            ' Kill runs. The input file then stays in dir_to_gps and is sent again
                            ' on the next pass.
                            FileCopy(FI, pusf_archive_success_path(cls_EMU, fifi.Name))
                        End If
                        Kill(FI)
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Turns one trip file into a GPX route and sends it through prf_tour_send. The route holds
        ''' a readable cmt text with every stop and its positions, one rtept per stop and a closing
        ''' extensions block. A trip answer is then written into dir_to_emu, and the input is
        ''' archived and deleted, or failed if anything threw.
        ''' </summary>
        Private Function pf_BNS_Tour_Create(_pfad As String, Optional _fileinfos As System.IO.FileInfo = Nothing) As Boolean
            Dim ExecuteStatus As Boolean = True
            Try
                ' Stays 0 in this method, so the via type below is never written and every stop
                ' comment is appended.
                Dim fehlerzaehler As Integer = 0
                Dim auftrag As String = Nothing
                Dim stationen As String = Nothing
                Dim exListElement As String = Nothing
                Dim schluss As String = Nothing
                Dim AllValue As String = Nothing

                ' A new cls_Tour has Storno 0 and nothing here changes it, so the trip branch runs
                ' for every file.
                Dim cls_Tour As New cls_Tour
                Dim clsSend As New Send
                Dim newTour As New Data.trip
                Dim clsAnswer As New Data.messages
                ' The trip is read from _pfad again rather than from the document parsed in
                ' prs_Add_Files.
                newTour = pusf_default_Deserialisieren(_pfad, newTour)

                '##########################################################################################################################
                'Jobanlage
                '##########################################################################################################################
                If cls_Tour.Storno = 1 Then
                    'Auftrag löschen
                Else
                    ' Kept as a string. Further down its T is replaced by a space before it
                    ' becomes duetime.
                    Dim trip_start As String = newTour.trip_start
                    Dim trip_id As String = newTour.trip_id.ToString
                    ' This translated id appears in every DeviceID element and in the answer file
                    ' name.
                    Dim vehicle_id As String = pusf_Translate_VehicleID_GPS_to_EMU(newTour.header.header_data.receiver.vehicle_data.vehicle_system_id, Me.cls_Vehiclelist.List)
                    puss_log_data(cls_EMU, "Tour mit der Nummer " & trip_id & " im Fileverzeichnis erkannt.", dir_debug, False)

                    '-------------
                    'Kopf

                    'Text ohne Stationen
                    auftrag = "<gpx><name>" & trip_id & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@tracking-portal.example</email><link>www.tracking-portal.example</link></author><copyright>TaltaBex GmbH</copyright><rte><name>" & trip_id & "</name><cmt>Tournummer: " & trip_id & _
                        vbCrLf & "Tourfahrzeug: " & newTour.header.header_data.receiver.vehicle_data.license & _
                        vbNewLine & "==========================================" 'PERSON UND KRAFT-ZEITEN
                    ' Running load in kilograms across the stops, printed after each stop's
                    ' position list.
                    Dim allGewicht As Decimal = Decimal.Zero
                    ' Stop types are 0 for approach, 1 for loading and 2 for unloading.
                    For count As Integer = 0 To newTour.stops.Count - 1
                        Dim stop_ As Data.stop_data = newTour.stops(count)
                        Dim Stationsart As String = ""
                        If newTour.stops(count).stop_type = 0 Then
                            Stationsart = "Anfahrt"
                        ElseIf newTour.stops(count).stop_type = 1 Then
                            Stationsart = "Beladung"
                        ElseIf newTour.stops(count).stop_type = 2 Then
                            Stationsart = "Entladung"
                        Else
                            Stationsart = "<ohne>"
                        End If
                        ' Field values are inserted without XML escaping. Only & is dealt with,
                        ' after the whole text is assembled.
                        auftrag &= vbNewLine & Stationsart & ":" & vbNewLine & "Adresse: " & stop_.stop_address.address_data.company_name & " / " & stop_.stop_address.address_data.street & " " & stop_.stop_address.address_data.country & "-" & stop_.stop_address.address_data.postcode & " " & stop_.stop_address.address_data.city & "Termin: " & stop_.earliest_time_start & " bis: " & stop_.latest_time_end & vbNewLine
                        ' Weights are stored as text. The dot is replaced by a comma before CDec,
                        ' which parses with the current culture, so "12.5" reads as 12.5 where the
                        ' comma is the decimal separator.
                        For i As Integer = 0 To newTour.stops(count).positions.Count - 1
                            ' The positions of the first stop are added and those of every later
                            ' stop are subtracted, so the total is a running load. For example,
                            ' positions of 500 and 300 at stop 0 give 800, and unloading 300 at
                            ' stop 1 leaves 500.
                            If count = 0 Then
                                'Beladung
                                allGewicht = Decimal.Add(allGewicht, CDec(Replace(newTour.stops(count).positions(i).gross_weight, ".", ",")))
                            Else
                                'Entladung
                                allGewicht = Decimal.Subtract(allGewicht, CDec(Replace(newTour.stops(count).positions(i).gross_weight, ".", ",")))
                            End If
                            ' Consignment ids are joined into one line, so ids 11 and 12 give
                            ' "Sendung(en): 11, 12".
                            If i = 0 Then
                                auftrag &= "Sendung(en): " & newTour.stops(count).positions(i).consignment_id
                            Else
                                auftrag &= ", " & newTour.stops(count).positions(i).consignment_id
                            End If
                        Next
                        ' Writes one line per position. Amount 2, packaging Pal, content Boxes,
                        ' weight 500 and note 77 give "2 Pal Boxes 500 kg LS: 77".
                        For i As Integer = 0 To newTour.stops(count).positions.Count - 1
                            auftrag &= vbNewLine & newTour.stops(count).positions(i).packaging_amount & " " & newTour.stops(count).positions(i).packaging_name & " " & newTour.stops(count).positions(i).content & " " & newTour.stops(count).positions(i).gross_weight & " kg LS: " & newTour.stops(count).positions(i).delivery_note_id
                        Next
                        ' This is the load left after this stop, not the weight of this stop
                        ' alone.
                        auftrag &= vbNewLine & "Gewicht: " & allGewicht.ToString
                        auftrag &= vbNewLine & "---------------------------------------------------"
                    Next
                    ' Names the sending account in src and sets number 1 and type tour for every
                    ' route.
                    stationen = "</cmt><src>" & user.account & "</src><number>1</number><type>tour</type>"
                    ' A second pass over the stops, in the same order, which produces one rtept
                    ' per stop.
                    For count As Integer = 0 To newTour.stops.Count - 1
                        Dim stop_ As Data.stop_data = newTour.stops(count)
                        Dim clsSend_coord As New Send
                        clsSend_coord = pusf_CoordinatesConverterToGPSFormat(stop_.stop_address.address_data.latitude, stop_.stop_address.address_data.longitude, CoordinateFormat.GradDezimalminuten, Nothing)
                        ' lat and lon are written exactly as the address strings hold them.
                        exListElement = exListElement & "<rtept lat=""" & stop_.stop_address.address_data.latitude & """ lon=""" & stop_.stop_address.address_data.longitude & """><description>" & stop_.stop_address.address_data.company_name & " / " & stop_.stop_address.address_data.street & " " & stop_.stop_address.address_data.postcode & " " & stop_.stop_address.address_data.country & "</description><extensions>"
                        If Not fehlerzaehler < 128 Then
                            exListElement = exListElement & "<type>via</type>"
                        End If
                        ' The extensions of each point carry the trip id, stop id, translated
                        ' vehicle id, stop type and consignment id, so a point can be matched back
                        ' to its stop.
                        exListElement = exListElement & "<TourID>" & newTour.trip_id.ToString & "</TourID><StationID>" & stop_.stop_id.ToString & "</StationID><DeviceID>" & vehicle_id & "</DeviceID><Typ>" & stop_.stop_type.ToString & "</Typ><Nummer>" & stop_.consignment_id.ToString & "</Nummer></extensions></rtept>"
                        If fehlerzaehler < 128 Then
                            ' stationen, which closes the cmt element, is joined only after this
                            ' loop. So the stop comments still end up inside the readable cmt
                            ' text, after all stop blocks.
                            auftrag &= stop_.stop_comment & vbCrLf
                        End If
                    Next
                    '##########################################################################################################################

                    If trip_start <> Nothing Then
                        ' Replace acts on every T. An ISO timestamp has only the one between date
                        ' and time.
                        trip_start = trip_start.Replace("T", " ")
                    End If
                    ' duetime and uniqueid come from the adjusted trip start and the first stop's
                    ' id.
                    With newTour
                        ' stops(0) requires at least one stop. With an empty or missing stops list
                        ' this throws, and the Finally block hands the file to puss_fail_file.
                        schluss = "</rte><extensions><duetime>" & trip_start & "</duetime><uniqueid>" & .stops(0).stop_id.ToString & "</uniqueid><TourID>" & .trip_id.ToString & "</TourID><DeviceID>" & vehicle_id & "</DeviceID></extensions></gpx>"
                    End With
                    ' The pieces join in this order: head and cmt text, the cmt close with src and
                    ' type, the route points and then the closing extensions. Together they form
                    ' one gpx element.
                    AllValue = auftrag & stationen & exListElement & schluss
                    '& im XML ersetzen
                    AllValue = System.Text.RegularExpressions.Regex.Replace(AllValue, "&", " und ")
                    ' trip_start here is the adjusted value, with a space in place of T.
                    Dim XMLAnswer As Send = prf_tour_send(newTour, AllValue, trip_start)

                    ' prf_tour_send returns Nothing when sending or parsing fails. Reading return
                    ' then throws, so such a trip writes no answer file and goes to puss_fail_file
                    ' instead.
                    If XMLAnswer.[return] = -1 Then
                        'Tour übertragen
                        clsAnswer.message_status = New Data.message_status
                        With clsAnswer.message_status
                            .message_id_reference = newTour.header.header_data.message_id
                            ' Status 0 means the portal accepted the tour. Status 9 below means it
                            ' answered with anything other than -1.
                            .message_status_id = 0
                            .message_status_text = "übermittelt"
                            .message_status_description = "Tour übermittelt"
                            .message_status_is_final = 0
                            .header = New Data.header
                            With .header.header_data
                                .message_action = 0
                                .sender = New Data.sender
                                .sender.vehicle_data = New Data.vehicle_data
                                With .sender.vehicle_data
                                    .vehicle_id = newTour.header.header_data.receiver.vehicle_data.vehicle_id
                                    .external_vehicle_id = newTour.header.header_data.receiver.vehicle_data.external_vehicle_id
                                    .license = newTour.header.header_data.receiver.vehicle_data.license
                                    .vehicle_system_id = newTour.header.header_data.receiver.vehicle_data.vehicle_system_id
                                End With
                                .sent = Data.ToIso8601(System.DateTime.Now)
                                .client_id = newTour.header.header_data.client_id
                                .message_id = newTour.header.header_data.message_id
                                .message_Reference_id = newTour.header.header_data.message_Reference_id
                                .schema_id = newTour.header.header_data.schema_id
                            End With
                        End With
                        puss_log_data(cls_EMU, "Tour mit der Nachrichtennummer: " & newTour.header.header_data.message_id.ToString & " wurde an das Gerät (" & newTour.header.header_data.receiver.vehicle_data.license & ") gesendet.", dir_debug, False)
                    Else
                        'Übertragung fehlgeschlagen
                        'Rückmeldung an die Daten
                        clsAnswer.message_status = New Data.message_status
                        With clsAnswer.message_status
                            .message_id_reference = newTour.header.header_data.message_id
                            .message_status_id = 9
                            .message_status_text = "nicht übermittelt"
                            .message_status_description = "Tour wurde nicht übermittelt"
                            .message_status_is_final = 0
                            .header = New Data.header
                            With .header.header_data
                                .message_action = 0
                                .sender = New Data.sender
                                .sender.vehicle_data = New Data.vehicle_data
                                With .sender.vehicle_data
                                    .vehicle_id = newTour.header.header_data.receiver.vehicle_data.vehicle_id
                                    .external_vehicle_id = newTour.header.header_data.receiver.vehicle_data.external_vehicle_id
                                    .license = newTour.header.header_data.receiver.vehicle_data.license
                                    .vehicle_system_id = newTour.header.header_data.receiver.vehicle_data.vehicle_system_id
                                End With
                                .sent = Data.ToIso8601(System.DateTime.Now)
                                .client_id = newTour.header.header_data.client_id
                                .message_id = newTour.header.header_data.message_id
                                .message_Reference_id = newTour.header.header_data.message_Reference_id
                                .schema_id = newTour.header.header_data.schema_id
                            End With
                        End With
                        puss_log_data(cls_EMU, "Tour mit der Nachrichtennummer: " & newTour.header.header_data.message_id.ToString & " konnte nicht an das Gerät (" & newTour.header.header_data.receiver.vehicle_data.license & ") gesendet werden.", dir_debug, False)
                    End If
                    ' The answer is named trip_<translated vehicle id>_<message_id>.xml. It is
                    ' written for both outcomes.
                    pusf_default_Serialisieren(System.IO.Path.Combine(cls_EMU.dir_to_emu, "trip_" & vehicle_id & "_" & newTour.header.header_data.message_id.ToString & ".xml"), clsAnswer)
                End If
            Catch ex As Exception
                ' This catch covers a missing first stop, failed id lookups, a Nothing result from
                ' prf_tour_send and a failure to write the answer file.
                puss_log_data(cls_EMU, ex, dir_debug)
                ExecuteStatus = False
            Finally
                ' As with messages, a portal refusal writes a status 9 answer and still removes
                ' the input file. Only exceptions route it to puss_fail_file.
                If ExecuteStatus = False Then
                    If System.IO.File.Exists(_pfad) Then
                        Dim _fi As New System.IO.FileInfo(_pfad)
                        puss_fail_file(_fi, user, cls_EMU)
                    End If
                Else
                    If System.IO.File.Exists(_pfad) Then
                        If cls_EMU.active_archiv_success = "1" Then
                            ' _fileinfos is optional, but it is read here whenever archiving is
                            ' on. prs_Add_Files always passes it.
                            FileCopy(_pfad, pusf_archive_success_path(cls_EMU, _fileinfos.Name))
                        End If
                        ' Kill runs only after the optional archive copy has succeeded.
                        Kill(_pfad)
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Parses the GPX text and sends it to the portal as a tour, with the trip's id and due
        ''' time, then reads the key:=value reply into a Send. Any failure is logged and returns
        ''' Nothing, which makes the caller throw.
        ''' </summary>
        Private Function prf_tour_send(_cls As Data.trip, _xmlText As String, _datumBis As String) As Send
            Dim cls_Send As New Send
            Try
                Dim xmlDoc As System.Xml.XmlDocument = New Xml.XmlDocument()
                ' The assembled text is parsed before sending. Malformed markup ends here with
                ' Nothing, and OuterXml sends the reparsed form.
                xmlDoc.Load(New IO.StringReader(_xmlText))
                Dim txt As String
                Dim aryXML() As String
                Dim aryXML_first() As String
                With cls_Send
                    .module = "tour"
                    .action = "send"
                    .mode = "manual"
                    .user = user.account
                    .pwd = user.key
                    ' The device id is looked up from the receiver's vehicle_system_id, which is
                    ' the same value pf_BNS_Tour_Create translated in the other direction for its
                    ' DeviceID elements.
                    .deviceid = pusf_Translate_VehicleID_EMU_to_GPS(_cls.header.header_data.receiver.vehicle_data.vehicle_system_id.ToString, cls_Vehiclelist.List)
                    ' The trip id is the unique id, and duetime is the trip start with a space in
                    ' place of T.
                    .uniqueid = _cls.trip_id.ToString
                    .gpxpackage = xmlDoc.OuterXml
                    .duetime = _datumBis
                    .nozlib = user.zip
                End With
                ' This is the same pusf_send call as for messages, with user.url_www as the
                ' address.
                txt = pusf_send(user.url_www, cls_Send)
                ' Here empty pieces are kept. An empty piece matches no key and is ignored. If no
                ' answer comes back, Split throws and the method returns Nothing.
                aryXML = txt.Split(";"c)
                For y = 0 To aryXML.Count - 1
                    ' For example, "jobid1:=77" sets job1 to "77". A return piece with a
                    ' non-numeric value makes CInt throw, and the method then returns Nothing.
                    aryXML_first = Split(aryXML(y), ":=")
                    If aryXML_first(0) = "return" Then
                        cls_Send.[return] = CInt(aryXML_first(1))
                    End If
                    If aryXML_first(0) = "reason" Then
                        cls_Send.reason = aryXML_first(1)
                    End If
                    ' The tour answer reports its job under jobid1, which is stored in job1.
                    If aryXML_first(0) = "jobid1" Then
                        cls_Send.job1 = aryXML_first(1)
                    End If
                Next
                Return cls_Send
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns True without loading anything.
        ''' </summary>
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function

        ''' <summary>
        ''' Fetches the portal messages of one appliance and writes each one as a freetext file into
        ''' dir_to_emu. The mode, new-only flag and maximum count are passed through to
        ''' pusf_Message_From_Device as strings.
        ''' </summary>
        Private Sub prs_message_from_device(_appliance As String, _Mode As String, Optional _NewOnly As String = "1", Optional _MaxCount As String = "1000")
            Try
                Dim allposis As List(Of Send) = pusf_Message_From_Device(user, _appliance, _Mode, _NewOnly, _MaxCount)
                Dim clsSend As New Send
                ' A Nothing result means there are no messages this round. Nothing is written and
                ' nothing is logged.
                If Not allposis Is Nothing Then
                    For Each onepos As Send In allposis
                        Try
                            Dim clsMessageToEmu As New Data.messages
                            ' The header and header_data objects come from the As New initializers
                            ' of Data.freetext and Data.header, and the With below relies on them.
                            clsMessageToEmu.freetext = New Data.freetext
                            With clsMessageToEmu.freetext.header.header_data
                                ' Ids come from the clock through GetNewMessageId.
                                .message_id = GetNewMessageId()
                                ' Headers created here use the schema and client ids from the
                                ' config file. Replies to incoming messages copy them from the
                                ' message instead.
                                .schema_id = schema_id
                                .client_id = client_id
                                .message_action = 0
                                .sender = New Data.sender
                                .sender.vehicle_data = New Data.vehicle_data
                                With .sender.vehicle_data
                                    ' If the translated id is not numeric, CLng throws. The empty
                                    ' catch then skips this message without writing a file or
                                    ' marking it read.
                                    .vehicle_id = CLng(pusf_Translate_VehicleID_GPS_to_EMU(_appliance, Me.cls_Vehiclelist.List))
                                    ' The appliance id fills all three text id fields. Only
                                    ' vehicle_id holds the translated number.
                                    .external_vehicle_id = _appliance
                                    .vehicle_system_id = _appliance
                                    .license = _appliance
                                End With
                                .sent = Data.ToIso8601(System.DateTime.Now)
                            End With
                            ' The message text is taken from the portal result unchanged.
                            clsMessageToEmu.freetext.text = onepos.data
                            puss_log_data(cls_EMU, "Eine neue Nachricht vom Gerät (" & _appliance & " / " & _appliance & ") empfangen.", dir_debug, False)
                            ' Device messages are named freetext_<appliance>_<message_id>.xml.
                            pusf_default_Serialisieren(System.IO.Path.Combine(cls_EMU.dir_to_emu, "freetext_" & _appliance & "_" & clsMessageToEmu.freetext.header.header_data.message_id.ToString & ".xml"), clsMessageToEmu)
                            ' The message is marked read on the portal only after its file has
                            ' been written to dir_to_emu.
                            pusf_message_set_read(onepos.messageid, user)
                        Catch ex As Exception
                        Finally
                            ' This pause runs even after a failed message. Because ids only change
                            ' once per second, it keeps the freetext_ file names of consecutive
                            ' messages from sharing a message_id.
                            Threading.Thread.Sleep(1000)
                        End Try
                    Next
                End If
            Catch ex As Exception
                ' Reached when pusf_Message_From_Device throws. The caller's loop then moves on to
                ' the next appliance.
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Never returns. Each round asks the portal for the current position of every appliance
        ''' and writes one position file per appliance into dir_to_emu, then waits
        ''' Positionwatcher_interval milliseconds.
        ''' </summary>
        Private Sub prs_position()
            ' The Try covers the whole device loop. One failing device skips the remaining devices
            ' until the next round.
            Do
                Try
                    For i = 0 To Me.Appliancelist.Count - 1
                        ' pos.deviceid becomes the id in the header. A Nothing result throws at
                        ' that point.
                        Dim pos As Send = pusf_get_position(Me.Appliancelist(i).id, user, False)
                        Dim clsPosition As New Data.messages
                        Dim id As String = pos.deviceid
                        Dim coordinateConv As New Send
                        ' The written coordinates are the converted ones, not the raw pos.lat and
                        ' pos.lon.
                        coordinateConv = pusf_CoordinatesConverterToGPSFormat(pos.lat, pos.lon, CoordinateFormat.GradMinutenSekunden2, Nothing)
                        With clsPosition
                            .position = New Data.position
                            With .position
                                .header = New Data.header
                                With .header
                                    .header_data = New Data.header_data
                                    With .header_data
                                        .message_id = GetNewMessageId()
                                        .schema_id = schema_id
                                        .client_id = client_id
                                        .message_action = 0
                                        .sender = New Data.sender
                                        .sender.vehicle_data = New Data.vehicle_data
                                        With .sender.vehicle_data
                                            ' A translated id that is not numeric makes CLng
                                            ' throw, which ends this round.
                                            .vehicle_id = CLng(pusf_Translate_VehicleID_GPS_to_EMU(id, Me.cls_Vehiclelist.List))
                                            .external_vehicle_id = id
                                            .vehicle_system_id = id
                                            .license = id
                                        End With
                                        .sent = Data.ToIso8601(System.DateTime.Now)
                                    End With
                                End With
                                .gps_position = New Data.gps_position
                                With .gps_position
                                    .gps_position_data = New Data.gps_position_data
                                    With .gps_position_data
                                        .longitude = coordinateConv.lon
                                        .latitude = coordinateConv.lat
                                        ' The position time is the local time of the query, not a
                                        ' time reported by the device.
                                        .position_time = Data.ToIso8601(System.DateTime.Now)
                                    End With
                                End With
                            End With
                        End With
                        ' The file name uses the appliance id, while the header uses the deviceid
                        ' returned by the portal.
                        pusf_default_Serialisieren(System.IO.Path.Combine(cls_EMU.dir_to_emu, "position_" & Me.Appliancelist(i).id & "_" & clsPosition.position.header.header_data.message_id.ToString & ".xml"), clsPosition)
                    Next
                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                End Try
                ' Waits after every round, including one that ended early with an error.
                Threading.Thread.Sleep(Me.cls_EMU.Positionwatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Fetches the portal's new status changes and writes each one as a trip_status file into
        ''' dir_to_emu. zaehler counts the entries reached, for the error box below.
        ''' </summary>
        Private Sub prs_get_orderstate()
            Dim zaehler As Integer = 0
            Try
                Dim newStates As New Data.messages
                ' A Nothing result means no changes this round, and the method ends without
                ' output.
                Dim JsonStatusChanges As JsonGpsReturnClass.JSON_Return = pusf_get_orderstate("new", user, cls_EMU, dir_debug, Nothing)
                'Jobstatus
                Dim stationOderTour As String = Nothing
                Dim p As String = "yyyy-MM-dd HH:mm:ss"
                If Not JsonStatusChanges Is Nothing Then
                    ' If statuschanges is Nothing, For Each throws and the outer catch shows the
                    ' error box.
                    For Each newStatus As JsonGpsReturnClass.JSON_Return.cls_statuschanges In JsonStatusChanges.statuschanges
                        zaehler += 1
                        ' An entry without pos is treated as a tour-level change when it has a
                        ' tourID. An entry with neither is acknowledged and dropped without
                        ' writing a file.
                        If newStatus.extensions.pos = Nothing Then
                            If newStatus.tourID Is Nothing Then
                                pusf_mark_order_as_read(newStatus.extensions.jobstatusid, user)
                                Continue For
                            Else
                                stationOderTour = "Tour"
                            End If
                        Else
                            stationOderTour = "Station"
                        End If

                        Try

                            ' newStatus.time is parsed with CDate, passed through pusf_Date_to_UTC
                            ' and parsed again. An unparseable time throws into the catch below,
                            ' which logs it and leaves the entry unread.
                            Dim zeitpunkt As Date = CDate(pusf_Date_to_UTC(CDate(newStatus.time)))
                            Dim zeitstempel As String = zeitpunkt.ToString(p)

                            ' A position request is made for every entry. If it throws, the entry
                            ' goes to the catch below and is not marked read.
                            Dim coordinatConv As Send = pusf_get_position(newStatus.deviceid, user, False)

                            ' newStates is shared by all passes. Each pass replaces trip_status,
                            ' so the file has to be written before the next entry is handled.
                            With newStates
                                .trip_status = New Data.trip_status
                                With .trip_status
                                    .header = New Data.header
                                    With .header
                                        .header_data = New Data.header_data
                                        With .header_data
                                            .message_id = GetNewMessageId()
                                            .client_id = client_id
                                            .schema_id = schema_id
                                            .message_action = 0
                                            .sender = New Data.sender
                                            .sender.vehicle_data = New Data.vehicle_data
                                            With .sender.vehicle_data
                                                ' CLng throws on a non-numeric translated id, with
                                                ' the same result as a bad time.
                                                .vehicle_id = CLng(pusf_Translate_VehicleID_GPS_to_EMU(newStatus.deviceid, Me.cls_Vehiclelist.List))
                                                ' vehicle_system_id and license carry the translated
                                                ' id, not the device id from the portal.
                                                .vehicle_system_id = CStr(.vehicle_id)
                                                .license = CStr(.vehicle_id)
                                            End With
                                            .sent = Data.ToIso8601(Date.Now)
                                        End With
                                    End With
                                    ' Station-level entries also take their reference from tourID.
                                    .trip_id_reference = CLng(newStatus.tourID)
                                    ' The status number is the entry's name field read as a
                                    ' number. A non-numeric name throws into the catch below.
                                    .trip_status_id = CLng(newStatus.name)
                                    .trip_status_description = newStatus.desc
                                    .trip_status_is_final = 0
                                End With
                            End With
                            ' The file is named trip_status_<portal device id>_<message_id>.xml.
                            ' The file name uses the portal device id, while the header holds the
                            ' translated one.
                            pusf_default_Serialisieren(System.IO.Path.Combine(cls_EMU.dir_to_emu, "trip_status_" & newStatus.deviceid & "_" & newStates.trip_status.header.header_data.message_id.ToString & ".xml"), newStates)
                            ' The change is marked as read only after its trip_status file has
                            ' been written.
                            pusf_mark_order_as_read(newStatus.extensions.jobstatusid, user)

                        Catch ex As Exception
                            puss_log_data(cls_EMU, "trip_status: konnte für " & newStatus.tourID & " nicht abgefragt werden. Fehler: " & ex.Message, dir_debug, False)
                        End Try


                    Next
                End If

            Catch ex As Exception
                ' MessageBox.Show is modal, so this polling thread waits until the box is closed.
                ' zaehler is the 1-based count of entries reached when the error occurred.
                System.Windows.Forms.MessageBox.Show(zaehler.ToString & " - " & ex.Message)
                ' Logged only after the message box is closed.
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        Public Function GetNewMessageId() As Long
            ' The id is the local time as MMddHHmmss, read as a number, so the leading zero of the
            ' month is lost. At 14:05:09 on day 3 of month 3, "0303140509" becomes 303140509. The
            ' largest value, 1231235959, still fits in an Integer. Ids repeat within one second
            ' and start over every year.
            Return CInt(Date.Now.ToString("MMddHHmmss"))
        End Function


#End Region
    End Class

    ''' <summary>
    ''' These are the XML shapes of the files exchanged with the dispatch system, along with the
    ''' timestamp helper they use.
    ''' </summary>
    <System.Serializable()> _
    Public Class Data
        ''' <summary>
        ''' Formats ts as local date and time with a T between them and appends a whole-hour offset.
        ''' At UTC the hour difference is 0, which gives "+00:00". The catch returns the same suffix
        ''' if anything above throws.
        ''' </summary>
        Public Shared Function ToIso8601(ts As Date) As String
            Try
                Dim isoString As String = ts.ToString("yyyy-MM-ddTHH:mm:ss")
                Dim SekundenzeitZoneTag As String = DateDiff(DateInterval.Hour, DateTime.UtcNow, Now).ToString
                ' The offset comes from the current clock, not from ts, in whole hours. One hour
                ' ahead of UTC gives "+01:00", and two hours ahead gives "+02:00".
                Return isoString & String.Format("+0{0}:00", SekundenzeitZoneTag)
            Catch ex As Exception
                Return ts.ToString("yyyy-MM-ddTHH:mm:ss") & "+00:00"
            End Try
        End Function

        ''' <summary>
        ''' The shared header of every message. When this class builds a message it fills
        ''' message_id, schema_id, client_id, message_action, sender and sent, and it reads receiver
        ''' from incoming freetext and trip files.
        ''' </summary>
        <System.Serializable()> _
        Public Class header_data
            Public Property message_id As Long
            Public Property schema_id As Integer
            Public Property client_id As Integer
            ''' <summary>
            ''' Kept as a string and copied unchanged from incoming headers into answers.
            ''' </summary>
            Public Property message_Reference_id As String
            Public Property message_action As Integer
            Public Property user_sender As user_data
            Public Property user_receiver As user_data
            Public Property sender As sender
            Public Property receiver As receiver
            Public Property sent As String
        End Class
        ''' <summary>
        ''' A new receiver already holds an empty vehicle_data. A deserialized one holds whatever
        ''' the file contains.
        ''' </summary>
        <System.Serializable()> _
        Public Class receiver
            Public Property vehicle_data As New vehicle_data
        End Class
        <System.Serializable()> _
        Public Class sender
            Public Property vehicle_data As New vehicle_data
        End Class
        ''' <summary>
        ''' Because of the As New initializer, header_data exists on any new header, and
        ''' prs_message_from_device relies on that.
        ''' </summary>
        <System.Serializable()> _
        Public Class header
            Public Property header_data As New header_data
        End Class

        ''' <summary>
        ''' Person data carried in user_sender, user_receiver and the drivers of a trip.
        ''' </summary>
        <System.Serializable()> _
        Public Class user_data
            Public Property user_id As Long
            Public Property external_user_id As String
            Public Property username As String
            Public Property lastname As String
            Public Property firstname As String
            Public Property phone_number As String
            Public Property mobile_number As String
            Public Property email As String
        End Class
        ''' <summary>
        ''' vehicle_id is the numeric id of the exchange files. In messages built from portal data,
        ''' the three text fields are filled with the portal device id.
        ''' </summary>
        <System.Serializable()> _
        Public Class vehicle_data
            Public Property vehicle_id As Long
            Public Property external_vehicle_id As String
            Public Property vehicle_system_id As String
            Public Property license As String
        End Class
        <System.Serializable()> _
        Public Class trailer_data
            Public Property trailer_id As Long
            Public Property external_trailer_id As String
            Public Property license As String
        End Class
        <System.Serializable()> _
        Public Class container_data
            Public Property container_id As Long
            Public Property external_container_id As String
            Public Property license As String
        End Class
        ''' <summary>
        ''' The address of a stop. company_name, street, country, postcode and city go into the tour
        ''' text, and latitude and longitude become the rtept attributes unchanged.
        ''' </summary>
        <System.Serializable()> _
        Public Class address_data
            Public Property address_id As Long
            Public Property external_address_id As String
            Public Property company_name As String

            Private Property contact As contact_data
            Public Property street As String
            Public Property house_number As String
            Public Property country As String
            Public Property postcode As String
            Public Property city As String
            Public Property district As String
            Public Property longitude As String
            Public Property latitude As String
        End Class
        <System.Serializable()> _
        Public Class contact_data
            Public Property contact_id As Long
            Public Property external_contact_id As String
            Public Property lastname As String
            Public Property firstname As String
            Public Property phone_number As String
            Public Property mobile_number As String
            Public Property email As String
        End Class

#Region "Trip"
        ''' <summary>
        ''' One consignment of a trip. The tour builder takes its position lines from stops, not
        ''' from these consignments.
        ''' </summary>
        <System.Serializable()> _
        Public Class consignment_data
            Public Property consignment_id As Long
            Public Property consignment_Type As Integer
            Private Property consignor As address_data
            Private Property loading_address As address_data
            Private Property unloading_address As address_data
            Private Property depot As address_data
            Public Property earliest_loading_time_start As String
            Public Property earliest_loading_time_end As String
            Public Property earliest_loading_time_fixed As Integer
            Public Property latest_loading_time_start As String
            Public Property latest_loading_time_end As String
            Public Property latest_loading_time_fixed As Integer
            Public Property earliest_unloading_time_start As String
            Public Property earliest_unloading_time_end As String
            Public Property earliest_unloading_time_fixed As Integer
            Public Property latest_unloading_time_start As String
            Public Property latest_unloading_time_end As String
            Public Property latest_unloading_time_fixed As Integer
            Public Property hints As String
            Public Property comments As String
            Public Property cash_on_delivery As Long
            Public Property cod_currency As String
            Public Property customer_consignment_id As String
            Public Property custom_table_1 As String
            Public Property custom_table_2 As String

            Private Property custom_address_field_1 As address_data
            Private Property custom_address_field_2 As address_data
            Private Property custom_address_field_3 As address_data
            Private Property custom_address_field_4 As address_data
            Private Property custom_address_field_5 As address_data
            Private Property custom_address_field_6 As address_data

            Public Property custom_date_field_1 As String
            Public Property custom_date_field_2 As String
            Public Property custom_date_field_3 As String
            Public Property custom_date_field_4 As String
            Public Property custom_date_field_5 As String
            Public Property custom_date_field_6 As String

            Public Property custom_float_field_1 As Double
            Public Property custom_float_field_2 As Double

            Public Property custom_int_field_1 As Long
            Public Property custom_int_field_2 As Integer
            Public Property custom_int_field_3 As Integer
            Public Property custom_int_field_4 As Integer
            Public Property custom_int_field_5 As Integer
            Public Property custom_int_field_6 As Integer
            Public Property custom_int_field_7 As Integer
            Public Property custom_int_field_8 As Long
            Public Property custom_int_field_9 As Long
            Public Property custom_int_field_10 As Long
            Public Property custom_int_field_11 As Long

            Public Property custom_text_field_1 As String
            Public Property custom_text_field_2 As String
            Public Property custom_text_field_3 As String
            Public Property custom_text_field_4 As String
            Public Property custom_text_field_5 As String
            Public Property custom_text_field_6 As String
            Public Property custom_text_field_7 As String
            Public Property custom_text_field_8 As String
            Public Property custom_text_field_9 As String

            Public Property positions() As consignment_position_data()
        End Class
        ''' <summary>
        ''' One position line of a stop. packaging_amount, packaging_name, content, gross_weight,
        ''' delivery_note_id and consignment_id appear in the tour text.
        ''' </summary>
        <System.Serializable()> _
        Public Class consignment_position_data
            Public Property consignment_id As Long
            Public Property consignment_position_id As Long
            Public Property conignment_position_order_id As Integer
            Public Property packaging_amount As Integer
            Public Property packaging_id As Long
            Public Property packaging_name As String
            Public Property wrapping_amount As Integer
            Public Property wrapping_id As Long
            Public Property wrapping_name As String
            Public Property content As String
            Public Property delivery_note_id As String
            ''' <summary>
            ''' A decimal number stored as text. The tour builder turns dots into commas before
            ''' parsing it.
            ''' </summary>
            Public Property gross_weight As String
            Public Property net_weight As String
            Public Property bar_code As String
        End Class
        ''' <summary>
        ''' One stop of a trip. A stop whose positions array is Nothing makes the tour builder
        ''' throw, and the whole file is failed.
        ''' </summary>
        <System.Serializable()> _
        Public Class stop_data
            ''' <summary>
            ''' stop_address and address_data are public fields rather than properties. A new
            ''' instance is created with each object, so a stop never starts without an address
            ''' object.
            ''' </summary>
            Public stop_address As New stop_address
            Public Property positions() As consignment_position_data()
            Public Property stop_id As Long
            Public Property stop_order_id As Integer
            Public Property consignment_id As Long
            Public Property stop_type As Integer
            Public Property earliest_time_start As String
            Public Property earliest_time_end As String
            Public Property earliest_time_fixed As Integer
            Public Property latest_time_start As String
            Public Property latest_time_end As String
            Public Property latest_time_fixed As Integer
            Public Property sort_time As String
            ''' <summary>
            ''' Appended to the cmt text after all stop blocks, one line per stop.
            ''' </summary>
            Public Property stop_comment As String
        End Class
        <System.Serializable()> _
        Public Class stop_address
            Public address_data As New address_data
        End Class
#End Region

        ''' <summary>
        ''' prs_position fills only longitude, latitude and position_time. The other fields stay
        ''' Nothing.
        ''' </summary>
        <System.Serializable()> _
        Public Class gps_position_data
            Public Property longitude As String
            Public Property latitude As String
            Public Property position_time As String
            Public Property course As String
            Public Property speed As String
            Public Property km As String
            Public Property status As String
            Public Property ignition As String
            Public Property motor As String
            Public Property position_text As String
        End Class
        ''' <summary>
        ''' This property has no As New, so prs_position creates gps_position_data itself.
        ''' </summary>
        <System.Serializable()> _
        Public Class gps_position
            Public Property gps_position_data As gps_position_data
        End Class

        <System.Serializable()> _
        Public Class loading_appliance_swap_data
            Public Property swap_type As Integer
            Public Property amount_given As Integer
            Public Property amount_taken As Integer
            Public Property packaging_external_id As Long
            Public Property packaging_external_name As String
            Public Property annotation As String
            Public Property consignment_position_id_reference As Long
        End Class

#Region "Freetext from EMU"
        ''' <summary>
        ''' Read from dir_to_gps in prs_message_to_device, and written to dir_to_emu inside messages
        ''' by prs_message_from_device. template_id is not set in the outgoing case.
        ''' </summary>
        <System.Serializable()> _
        Public Class freetext
            Public Property header As New header
            Public Property template_id As String
            Public Property text As String
        End Class
#End Region

        <System.Serializable()> _
        Public Class position_request
            Public Property header As header_data
        End Class

        ''' <summary>
        ''' The type deserialized from files whose root element is trip.
        ''' </summary>
        <System.Serializable()> _
        Public Class trip
            Public Property header As New header
            Public Property trip_id As Long
            Public Property drivers() As user_data()
            Public Property trailers() As trailer_data()
            Public Property containers() As container_data()

            Public Property allow_reorder As Integer
            Public Property trip_start As String
            Public Property trip_end As String
            Public Property trip_comment As String
            Private Property trip_start_address As address_data
            Private Property trip_end_address As address_data
            Public Property trip_comment_start As String
            Public Property trip_comment_end As String

            Public Property consignments() As consignment_data()
            ''' <summary>
            ''' At least one stop is needed, because the first stop's id becomes the GPX uniqueid.
            ''' </summary>
            Public Property stops() As stop_data()
        End Class

#Region "Messages to EMU"
        ''' <summary>
        ''' The name of each written file shows which member it carries: message_status_ and trip_
        ''' for answers, freetext_ for device messages, and position_ and trip_status_ for portal
        ''' data.
        ''' </summary>
        <System.Serializable()> _
        Public Class messages
            ''' <summary>
            ''' Only one of these members is filled for each file written by this class.
            ''' </summary>
            Public Property message_status As message_status
            Public Property freetext As freetext
            Public Property position As position
            Public Property trip_status As trip_status
        End Class
        ''' <summary>
        ''' The answer to an incoming file. message_status_id is 0 for delivered and 9 for not
        ''' delivered.
        ''' </summary>
        <System.Serializable()> _
        Public Class message_status
            Public Property header As New header
            Public Property message_id_reference As Long
            Public Property message_status_id As Long
            Public Property message_status_text As String
            Public Property message_status_description As String
            Public Property message_status_is_final As Integer
        End Class
        <System.Serializable()> _
        Public Class position
            Public Property header As New header
            Public Property gps_position As gps_position
        End Class

        ''' <summary>
        ''' prs_get_orderstate leaves trip_status_text unset. The description carries the portal's
        ''' text.
        ''' </summary>
        <System.Serializable()> _
        Public Class trip_status
            Public Property header As New header
            Public Property trip_id_reference As Long
            Public Property trip_status_id As Long
            Public Property trip_status_text As String
            Public Property trip_status_description As String
            Public Property trip_status_is_final As Integer
        End Class

        ''' <summary>
        ''' Unlike message_status, its header field is a header_data directly, without the header
        ''' wrapper.
        ''' </summary>
        <System.Serializable()> _
        Public Class consignment_status
            Public Property header As New header_data
            Public Property consignment_id_reference As Long
            Public Property stop_id_reference As Long
            Public Property trip_id_reference As Long
            Public Property consignment_status_id As Long
            Public Property consignment_status_text As String
            Public Property consignment_status_description As String
            Public Property consignment_status_is_final As Integer
        End Class

        <System.Serializable()> _
        Public Class consignment_position_status
            Public Property header As header_data
            Public Property consignment_position_id_reference As Long
            Public Property stop_id_reference As Long
            Public Property trip_id_refernece As Long
            Public Property consignment_position_status_id As Long
            Public Property consignment_position_status_text As String
            Public Property consignment_position_status_description As String
            Public Property consignment_position_status_is_final As Integer
        End Class

#End Region

        <System.Serializable()> _
        Public Class loading_appliance_swap
            Public Property header As header_data
            Public Property consignment_id_reference As Long
            Public Property swaps() As loading_appliance_swap_data()
        End Class

        <System.Serializable()> _
        Public Class nominal_actual_comparison

            Public Property header As header_data
            Public Property consignment_id_reference As Long
            Public Property consignment_position_id_reference As Long
            Public Property nac_field_name As String
            Public Property nac_field_value As String
        End Class

        <System.Serializable()> _
        Public Class cargo_damage
            Public Property header As header_data
            Public Property consignment_id_reference As Long
            Public Property consignment_position_id_reference As Long
            Public Property trip_id_reference As Long
            Public Property picture1 As String
            Public Property description1 As String
            Public Property picture2 As String
            Public Property description2 As String
            Public Property picture3 As String
            Public Property description3 As String
            Public Property picture4 As String
            Public Property description4 As String
        End Class

        <System.Serializable()> _
        Public Class fuel_report
            Public Property header As header_data
            Public Property amount As Double
            Public Property price As Double
            Public Property mileage_reader As Long
            Public Property time_of_fuel As String
        End Class
    End Class


    <System.Serializable()> _
    Public Class cls_Positionsabfrage
        Public AbfrageID As Integer
        Public FahrzeugID As String
    End Class
    <System.Serializable()> _
    Public Class cls_Freitext_zum_Fahrzeug
        Public NachrichtID As Integer
        Public FahrzeugID As String
        Public Text As String
    End Class
    ''' <summary>
    ''' pf_BNS_Tour_Create creates one of these only to test Storno.
    ''' </summary>
    <System.Serializable()> _
    Public Class cls_Tour
        Public TourID As String
        Public Storno As Integer
        Public Tournummer As String
        Public FahrzeugID As String
    End Class
    <System.Serializable()> _
    Public Class cls_Station
        Public StationID As String
        Public Storno As Integer
        Public TourID As String
        Public Typ As Integer
        Public Nummer As Integer
        Public Adresse As String
        Public Name1 As String
        Public Name2 As String
        Public Land As String
        Public PLZ As String
        Public Ort As String
        Public Ortsteil As String
        Public Strasse As String
        Public Telefonnummer As String
        Public Ansprechpartner As String
        Public Info As String
        Public Ankunft As String
        Public Abfahrt As String
        Public GeoX As String
        Public GeoY As String
        Public GeoStatus As Integer
        Public Benachrichtigung As Integer
        Public BenachrichtigungRadius As Integer
        Public Text As String
    End Class
    <System.Serializable()> _
    Public Class cls_SendPos
        Public SendposID As String
        Public Storno As Integer
        Public TourID As String
        Public LadeStationID As String
        Public EntladeStationID As String
        Public Kundenauftragsnummer As String
        Public Bezeichnung As String
        Public Gewicht As Single
        Public Volumen As Single
        Public Lademeter As Single
        Public Stellplaetze As Single
        Public Ladeinfo As String
        Public Lieferinfo As String
        Public Bemerkungen As String
    End Class

    ''' <summary>
    ''' These are the values stored in TALNOTIX_EMU_BNS_Config.xml in the user's config folder. They
    ''' go into the header of every message this class creates itself.
    ''' </summary>
    <Serializable>
    Public Class BNSConfig
        Public Property schema_id As Integer
        Public Property client_id As Integer
    End Class
End Class
