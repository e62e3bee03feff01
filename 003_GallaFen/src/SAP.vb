' Moves orders between pipe-delimited text files and a GPS gateway in both directions. A watcher
' loop takes each top-level file in dir_to_gps and parses its first line into cls_Export. It
' builds a one-stop GPX route from that record and sends it as a job save request, then archives
' and deletes the file on success or hands it to puss_fail_file on failure. A second loop polls
' the gateway for new job status changes, maps tour-level ones through cls_Orderlist into
' cls_Import, and writes each one as a pipe-delimited file in dir_to_emu before marking the change
' as read. Both loops use intervals, directories and lists that the puf_Load_ methods fill, so
' those loads come first.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports GallaFen.JsonGpsReturnClass
''' <summary>
''' Groups the emulation class with the inbound and outbound record types it reads and writes.
''' </summary>
<Serializable>
Public Class SAP
    ''' <summary>
    ''' Implements IEmulation. Members this format has no work for are left empty or just return
    ''' True, so a caller that checks the load results carries on.
    ''' </summary>
    <Serializable>
    Public Class cls_SAP
        Implements IEmulation
        ''' <summary>
        ''' Holds the record parsed from the file now being processed. pus_read_data replaces it for
        ''' each file, and the template and send steps read it, so those steps must finish for one
        ''' file before the next one is read.
        ''' </summary>
        Public cls_Export As New Export
        ''' <summary>
        ''' Holds one outgoing status record. It is rebuilt for each tour status change and written
        ''' out by prs_save_data.
        ''' </summary>
        Public cls_Import As New Import
        Private _remindingTime As Integer = 5
        ''' <summary>
        ''' Full path of the debug log, built in puf_Load_EmulationConfig from cls_EMU.dir_log and
        ''' filename_debug. It stays Nothing until that method has run.
        ''' </summary>
        Private dir_debug As String

        Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Property filename_status As String Implements IEmulation.filename_status
        Property delayTime As Integer Implements IEmulation.delayTime
        Property user As New Account Implements IEmulation.user
        Property fileexception As New FileExceptionList Implements IEmulation.fileexception
        Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
        Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
        Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
        Property filename_vehicle As String Implements IEmulation.filename_vehicle
        Property filename_orderstate As String Implements IEmulation.filename_orderstate
        Property filename_stationstate As String Implements IEmulation.filename_stationstate
        Property filename_tourstate As String Implements IEmulation.filename_tourstate
        Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
        Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Property filename_ereignis As String Implements IEmulation.filename_ereignis
        Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
        Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
        Property filename_emulation As String Implements IEmulation.filename_emulation
        Property name As String Implements IEmulation.name
        Property filename_debug As String Implements IEmulation.filename_debug
        Property cls_FileEnableList As New FileEnable Implements IEmulation.cls_FileEnableList
        Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
        Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask
        Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
        Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
        Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist
        Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter
        Property FTP_Server As String Implements IEmulation.FTP_Server
        Property FTP_User As String Implements IEmulation.FTP_User
        Property FTP_Password As String Implements IEmulation.FTP_Password
        Property FTP_Port As String Implements IEmulation.FTP_Port
        Property FTP_Version As String Implements IEmulation.FTP_Version
        ''' <summary>
        ''' Stores the shared account, exception list and appliances through pus_New, then sets the
        ''' file names this format uses and sets the vehicle, station and tour state names to
        ''' Nothing. A failure is only written to debug output, so the object is still created,
        ''' possibly without these names.
        ''' </summary>
        Public Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, applianceList)
                Me.filename_vehicle = Nothing
                Me.filename_stationstate = Nothing
                Me.filename_tourstate = Nothing
                Me.filename_emulation = "TALNOTIX_EMU_SAP.xml"
                Me.filename_orderstate = "TALNOTIX_EMU_SAP_Auftragsstatus.xml"
                Me.filename_debug = "TALNOTIX_EMU_SAP_Debug.txt"
                Me.name = "SAP"
            Catch ex As Exception
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Left empty, like pus_From_Device and pus_Position below. This format exchanges only
        ''' orders and their statuses.
        ''' </summary>
        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function
        ''' <summary>
        ''' Any failed assignment is rethrown, so the constructor's handler decides how it is
        ''' reported.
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
        ''' Runs without end: each pass handles every file now in dir_to_gps, then sleeps
        ''' Filewatcher_interval milliseconds. On Error Resume Next keeps the loop going past errors
        ''' raised here, and ps_Add_Files catches and logs its own errors.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            On Error Resume Next
            While (1)
                ps_Add_Files(cls_EMU.dir_to_gps)
                Thread.Sleep(cls_EMU.Filewatcher_interval)
            End While
        End Sub

        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device

        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub

        ''' <summary>
        ''' Polls without end through the parameterless prs_get_orderstate and pauses
        ''' Statewatcher_interval milliseconds between passes. Errors do not stop the loop.
        ''' </summary>
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
            On Error Resume Next
            While (1)
                prs_get_orderstate()
                Thread.Sleep(cls_EMU.Statewatcher_interval)
            End While
        End Sub

        ''' <summary>
        ''' Loads the state mapping that pusf_Translate_OrderState_GPS_to_EMU uses in the status
        ''' loop. On failure it logs and returns False instead of throwing.
        ''' </summary>
        Public Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList
            Try
                cls_Orderlist = pusf_get_OrderStateList(user, filename_orderstate)
                puss_log_data(cls_EMU, "Auftragsstatusliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Station, tour, FMS, vehicle and unit lists are not used by this format, so these loaders
        ''' report success without reading anything.
        ''' </summary>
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
        ''' An interval of 0 returns at once. Any other value makes the thread sleep in a loop
        ''' without doing work, so the call never returns.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            If cls_EMU.Fmswatcher_interval = 0 Then Exit Sub
            While (1)
                Thread.Sleep(cls_EMU.Fmswatcher_interval)
            End While
        End Sub

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True
        End Function
        ''' <summary>
        ''' Replaces cls_EMU with the stored configuration. When no log directory is set, the
        ''' account's debug directory is used instead. For example, a log directory of C:\log gives
        ''' C:\log\TALNOTIX_EMU_SAP_Debug.txt. If loading throws, dir_debug is still unset when the
        ''' failure is logged.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)
                If cls_EMU.dir_log Is Nothing Then cls_EMU.dir_log = user.dir_debug
                dir_debug = Path.Combine(cls_EMU.dir_log, filename_debug)
                puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True
        End Function
        ''' <summary>
        ''' Reads the directories from cls_EMU, so it depends on puf_Load_EmulationConfig having
        ''' replaced that object. Each configured directory that is missing is created, with any
        ''' missing parent folders. An entry left as Nothing is skipped. The first failure stops the
        ''' remaining creations and returns False.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If Not .art_to_gps Is Nothing Then
                        If Not Directory.Exists(.art_to_gps) Then
                            Directory.CreateDirectory(.art_to_gps)
                        End If
                    End If
                    If Not .dir_to_gps Is Nothing Then
                        If Not Directory.Exists(.dir_to_gps) Then
                            Directory.CreateDirectory(.dir_to_gps)
                        End If
                    End If
                    If Not .dir_to_emu Is Nothing Then
                        If Not Directory.Exists(.dir_to_emu) Then
                            Directory.CreateDirectory(.dir_to_emu)
                        End If
                    End If
                    If Not .dir_db Is Nothing Then
                        If Not Directory.Exists(.dir_db) Then
                            Directory.CreateDirectory(.dir_db)
                        End If
                    End If
                    If Not .dir_log Is Nothing Then
                        If Not Directory.Exists(.dir_log) Then
                            Directory.CreateDirectory(.dir_log)
                        End If
                    End If
                    If Not .dir_archiv_success Is Nothing Then
                        If Not Directory.Exists(.dir_archiv_success) Then
                            Directory.CreateDirectory(.dir_archiv_success)
                        End If
                    End If
                    If Not .dir_archiv_error Is Nothing Then
                        If Not Directory.Exists(.dir_archiv_error) Then
                            Directory.CreateDirectory(.dir_archiv_error)
                        End If
                    End If
                End With
                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Takes the full paths of the top-level files once, then handles them one by one. Each
        ''' file is cleaned by pusf_replace_invalid_data and then parsed and sent by pus_read_data.
        ''' An exception that escapes ends the rest of the batch, and files still in place are
        ''' picked up on the next pass.
        ''' </summary>
        Private Sub ps_Add_Files(_dir As String)
            Try
                Dim fileliste As New Dictionary(Of String, String)
                For Each datei As String In My.Computer.FileSystem.GetFiles(_dir, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim fi As New IO.FileInfo(datei)
                    fileliste.Add(fi.FullName, fi.Extension)
                Next
                For Each datei As KeyValuePair(Of String, String) In fileliste
                    ' The wait comes before every file, so a batch of 3 files with a delayTime of
                    ' 500 takes at least 1500 ms.
                    Threading.Thread.Sleep(Me.delayTime)
                    Dim fi As New IO.FileInfo(datei.Key)
                    pusf_replace_invalid_data(fi)
                    pus_read_data(fi.FullName)
                Next
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the whole file but uses only its first line. That line holds one record of 19
        ''' fields separated by | and wrapped in angle brackets. The brackets are removed before
        ''' splitting, so &lt;A&gt;|&lt;B&gt; yields A and B.
        ''' </summary>
        Private Sub pus_read_data(path As String)
            Try
                If File.Exists(path) Then
                    ' A new Export for each file keeps the previous file's values out of this
                    ' record when the first line is skipped.
                    cls_Export = New Export
                    Dim sr As StreamReader = New StreamReader(path)
                    Dim Line As String = sr.ReadToEnd()
                    sr.Dispose()
                    Dim saps As String() = Line.Split(vbNewLine)
                    For i As Integer = 0 To saps.Count - 1
                        saps(i).Trim(vbLf)
                    Next
                    ' When the first line is only a line feed, no field is set and the template is
                    ' built from an empty record.
                    If Not saps(0) = vbLf Then
                        'Daten entspechend MDSD1 aufteilen
                        Dim saps_split As String() = saps(0).Replace("<", "").Replace(">", "").Split("|")
                        ' Positions 0 to 18 map in order onto the Export properties. A line with
                        ' fewer than 19 fields throws IndexOutOfRangeException at the first
                        ' missing index, and any extra fields are ignored.
                        With cls_Export
                            .Nachlieferauftragsnummer = saps_split(0)
                            .Positionsnummer = saps_split(1)
                            .Einteilungsnummer = saps_split(2)
                            .Erfassungsdatum = saps_split(3)
                            .Erfassungsuhrzeit = saps_split(4)
                            .Postleitzahl = saps_split(5)
                            .Ort = saps_split(6)
                            .Strasse = saps_split(7)
                            .Hausnummer = saps_split(8)
                            .Adressteil_1 = saps_split(9)
                            .Adressteil_2 = saps_split(10)
                            .Adressteil_3 = saps_split(11)
                            .Adressteil_4 = saps_split(12)
                            .Druckerzeugnis = saps_split(13)
                            .Planvertriebsausgabe = saps_split(14)
                            .Anzahl_Zeitungen = saps_split(15)
                            .Freier_Text = saps_split(16)
                            .GeschäftspartnerID = saps_split(17)
                            .Bezeichnung = saps_split(18)
                        End With
                    End If
                    Dim fi As New FileInfo(path)
                    ' Building the template also sends it and decides what happens to the file
                    ' (archive, delete or fail), so nothing after this call may touch the file.
                    prs_Tour_XML_Template_Create(fi)
                End If
            Catch ex As IndexOutOfRangeException
                puss_log_data(cls_EMU, ex, dir_debug)
                If File.Exists(path) Then puss_fail_file(New FileInfo(path), user, cls_EMU)
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the GPX route text by plain string joining. Field values go in unescaped:
        ''' ps_Add_Files has replaced "&" in the file and pus_read_data strips angle brackets. A
        ''' document that still fails to load in prf_Tour_Template_Send ends in the exception path
        ''' here, and the file is passed to puss_fail_file.
        ''' </summary>
        Private Function prs_Tour_XML_Template_Create(fi As FileInfo) As String
            ' Starts True and is cleared by a rejected send or by any exception. The Finally block
            ' uses it to choose between archiving and failing the file.
            Dim gpsOK As Boolean = True
            Try
                Dim lngtask As Integer = 0
                Dim headerTemplate As String = Nothing
                Dim settintsTemplate As String = Nothing
                Dim taskTemplate As String = Nothing
                Dim footerTemplate As String = Nothing
                Dim xmlTemplate As String = Nothing
                puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_Export.Nachlieferauftragsnummer & " im Fileverzeichnis erkannt.", dir_debug, False)

                'Header
                headerTemplate = "<gpx><name>" & cls_Export.Nachlieferauftragsnummer & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@vendor.example</email><link>www.vendor.example</link></author><copyright>TaltaBex GmbH</copyright>" &
                                 "<rte><name>" & cls_Export.Nachlieferauftragsnummer & "</name><cmt>Neuer Auftrag mit der Nummer: " & cls_Export.Druckerzeugnis & " " & cls_Export.Planvertriebsausgabe & " " & cls_Export.Anzahl_Zeitungen & vbCr &
                                 cls_Export.Freier_Text & vbCr & cls_Export.Adressteil_1 & vbCr & cls_Export.Adressteil_2 & vbCr & cls_Export.Adressteil_3 & vbCr & cls_Export.Adressteil_4 & vbCr &
                                 vbCr & "GeschaeftspartnerID: " & cls_Export.GeschäftspartnerID

                'Settings
                settintsTemplate = "</cmt><src>" & user.account & "</src><number>1</number><type>job</type>"

                'Tasks
                taskTemplate = taskTemplate & "<rtept><description>" & cls_Export.Adressteil_1 & vbCr & cls_Export.Adressteil_2 & vbCr & cls_Export.Adressteil_3 & vbCr & cls_Export.Adressteil_4 & "</description><extensions>"
                ' Only one route point is produced. It carries the address parts as description
                ' and label, plus postal code, city, and street with house number as separate
                ' fields. The country is fixed to DE.
                taskTemplate = taskTemplate & "<country>DE</country><label>" & cls_Export.Adressteil_1 & " " & cls_Export.Adressteil_2 & " " & cls_Export.Adressteil_3 & " " & cls_Export.Adressteil_4 & "</label>" _
                    & "<code>" & cls_Export.Postleitzahl &
                    "</code><city>" & cls_Export.Ort &
                     "</city><street>" & cls_Export.Strasse & " " & cls_Export.Hausnummer &
                      "</street></extensions></rtept>"

                'Footer
                footerTemplate = "</rte>" &
                   "<extensions><TourID>" & cls_Export.Nachlieferauftragsnummer & "</TourID>" &
                   "<StationID>" & cls_Export.Positionsnummer & "</StationID>" &
                   "</extensions></gpx>"
                ' The parts form one document only in this order: the settings part closes the cmt
                ' element opened in the header, and the footer closes rte and gpx.
                xmlTemplate = headerTemplate & settintsTemplate & taskTemplate & footerTemplate
                Dim senden As Send = prf_Tour_Template_Send(xmlTemplate, fi)
                ' A return value of -1 in the gateway reply means success, and anything else is
                ' treated as a rejection whose reason is logged. If the send step returned
                ' Nothing, reading .return throws and the catch below handles it.
                If senden.return = -1 Then
                    puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_Export.Nachlieferauftragsnummer & " wurde erfolgreich ans Gateway gesendet.", dir_debug, False)
                Else
                    puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_Export.Nachlieferauftragsnummer & " konnte nicht ans Gateway gesendet werden. Grund: " & senden.reason, dir_debug, True)
                    gpsOK = False
                End If
                ' The built text is returned even when the send was rejected.
                Return xmlTemplate
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                gpsOK = False
                Return Nothing
            Finally
                ' This block runs after either Return above. An exception or a send the
                ' gateway rejects clears gpsOK, so such a file is passed to puss_fail_file.
                If gpsOK = False Then
                    If File.Exists(fi.FullName) Then
                        Dim fi2 As New IO.FileInfo(fi.FullName)
                        puss_fail_file(fi2, user, cls_EMU)
                    End If
                Else
                    If File.Exists(fi.FullName) Then
                        If Me.cls_EMU.active_archiv_success_bool = True Then
                            ' The file is copied to the success archive only when that option is
                            ' on. Either way the original is deleted, so the watcher does not send
                            ' it again.
                            FileCopy(fi.FullName, pusf_archive_success_path(Me.cls_EMU, fi.Name))
                        End If
                        Kill(fi.FullName)
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Loads the text into an XmlDocument first, so malformed markup throws before anything is
        ''' sent, and the request carries the reparsed OuterXml. Any exception is logged and Nothing
        ''' is returned.
        ''' </summary>
        Private Function prf_Tour_Template_Send(_xmlText As String, _fi As FileInfo) As Send
            Dim senden As New Send
            Try
                Dim xmldoc As New XmlDocument
                xmldoc.Load(New StringReader(_xmlText))

                With senden
                    .module = "job"
                    .action = "save"
                    .user = user.account
                    .pwd = user.key
                    .template = ""
                    .gpxpackage = xmldoc.OuterXml
                    .nozlib = user.zip
                    ' Order, position and schedule numbers are joined with spaces, so A, 10 and 1
                    ' give "A 10 1".
                    .uniqueid = cls_Export.Nachlieferauftragsnummer & " " & cls_Export.Positionsnummer & " " & cls_Export.Einteilungsnummer
                    .name = cls_Export.Adressteil_3 & " " & cls_Export.Adressteil_4 & " " & cls_Export.Adressteil_2 & " " & cls_Export.GeschäftspartnerID

                    ' The comment text is sent as Base64 of its UTF-8 bytes, so line breaks and
                    ' umlauts pass through the request unchanged.
                    .description = Convert.ToBase64String(Encoding.UTF8.GetBytes(cls_Export.Druckerzeugnis & " " & cls_Export.Planvertriebsausgabe & " " & cls_Export.Anzahl_Zeitungen & vbCr &
                        cls_Export.Freier_Text & vbCr & cls_Export.Adressteil_1 & vbCr & cls_Export.Adressteil_2 & vbCr & cls_Export.Adressteil_3 & vbCr & cls_Export.Adressteil_4 & vbCr &
                        vbCr & "GeschaeftspartnerID: " & cls_Export.GeschäftspartnerID))
                    .duetime = prf_convert_sap_date_time_to_GPS(cls_Export.Erfassungsdatum, cls_Export.Erfassungsuhrzeit).ToString
                End With
                Dim senden_string As String = pusf_send(user.url_www, senden)
                ' The reply is read as key:=value pairs separated by semicolons. For example,
                ' return:=-1;reason:=ok sets return to -1 and reason to ok. Unknown keys and empty
                ' segments, such as the one after a trailing semicolon, are skipped.
                Dim rows As String() = senden_string.Split(";")
                For i As Integer = 0 To rows.Count - 1
                    Dim rows_split As String() = Split(rows(i), ":=")
                    If rows_split(0) = "return" Then senden.return = rows_split(1)
                    If rows_split(0) = "reason" Then senden.reason = rows_split(1)
                    If rows_split(0) = "jobid1" Then senden.job1 = rows_split(1)
                Next
                Return senden
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Expects the date as eight digits and the time as six. Inserting at the later index first
        ''' keeps the earlier index valid: 12345678 becomes 123456-78 and then 1234-56-78, and
        ''' 123456 becomes 1234:56 and then 12:34:56, giving "1234-56-78 12:34:56". A value too
        ''' short for an insert position throws, which is logged and returns Nothing.
        ''' </summary>
        Private Function prf_convert_sap_date_time_to_GPS(_date As String, _time As String) As String
            Try
                'datum umwandeln
                Dim Anlieferungsdatum As String = _date.Insert(6, "-").Insert(4, "-")
                Dim Anlieferungsuhrzeit As String = _time.Insert(4, ":").Insert(2, ":")

                Dim result As String = Anlieferungsdatum & " " & Anlieferungsuhrzeit

                Return result
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Requests job status changes with the given mode and optional job, device, format and
        ''' start filters, with json as the default format. Each change is enriched from its stored
        ''' job extensions, so TourID, pos and StationID come from the template that
        ''' prs_Tour_XML_Template_Create built. The list is then sorted and classified, and only
        ''' tour-level changes produce an output file.
        ''' </summary>
        Private Sub prs_get_orderstate(_mode As String, Optional _jobId As String = Nothing, Optional _device_id As String = Nothing,
                                        Optional _format As String = Nothing, Optional _from As String = Nothing)
            Try
                Dim senden As New Send
                Dim date_format As String = "yyyy-MM-dd HH:mm:ss"
                Dim date_set As New Date
                Dim auftragstatus As String = Nothing
                Dim data As String
                With senden
                    .module = "job"
                    .action = "getstatus"
                    .user = user.account
                    .pwd = user.key
                    .nozlib = user.zip
                    .mode = _mode
                    .format = "json"
                    If _jobId IsNot Nothing Then .jobid = _jobId
                    If _device_id IsNot Nothing Then .device = _device_id
                    If _format IsNot Nothing Then .format = _format
                    If _from IsNot Nothing Then .from = _from
                End With
                Dim senden_string As String = pusf_send(user.url_www, senden)
                Dim json_Model As New JSON_Return
                json_Model = JSONDeserialisieren(senden_string, json_Model)

                ' A Nothing model skips all processing for this call.
                If Not json_Model Is Nothing Then

                    For Each statuschange As JSON_Return.cls_statuschanges In json_Model.statuschanges
                        Dim _auftrags_ext As String = Nothing
                        Dim auftragsext = Nothing
                        'Erweiterungen aus Jobtemplate holen
                        If Not statuschange.jobid Is Nothing And Not statuschange.jobid Is "" Then auftragsext = pusf_get_order_extensions(statuschange.jobid, user)
                        If Not auftragsext Is Nothing Then _auftrags_ext = auftragsext.ToString


                        If Not auftragsext Is Nothing Then
                            _auftrags_ext = auftragsext.ToString
                        Else : _auftrags_ext = Nothing
                        End If
                        If Not _auftrags_ext Is Nothing Then
                            Dim json_Model_extension As New JSON_Return.JSON_Extension
                            json_Model_extension = JSONDeserialisieren(_auftrags_ext, json_Model_extension)
                            If Not json_Model_extension Is Nothing Then
                                'Tour- und Stationsnummer aus den Erweiterungen übernehmen.
                                statuschange.tourID = json_Model_extension.extensions.TourID
                                statuschange.extensions.pos = json_Model_extension.extensions.pos
                                statuschange.extensions.StationID = json_Model_extension.extensions.StationID
                            End If
                        End If

                        If Not statuschange.time Is Nothing Then statuschange.datetime = CDate(pusf_Date_to_UTC(CDate(statuschange.time)))

                    Next

                    ' Sorting uses the comparison defined on cls_statuschanges, so files are
                    ' written in that order and not in reply order.
                    json_Model.statuschanges.Sort()
                    For Each statusauftrag In json_Model.statuschanges
                        Dim orderststus As String
                        ' A change with neither StationID nor tourID can't be mapped, so it is
                        ' marked read and skipped. A tourID without a StationID is a tour status,
                        ' and any StationID makes it a station status.
                        If statusauftrag.extensions.StationID Is Nothing = True Then
                            If statusauftrag.tourID Is Nothing Then
                                pusf_mark_order_as_read(statusauftrag.extensions.jobstatusid, user)
                                Continue For
                            Else
                                orderststus = "Tourstatus"
                            End If
                        Else
                            orderststus = "Stationsstatus"
                        End If
                        ' CDate throws on a time it cannot parse, which sends the whole call to
                        ' the catch below and skips the remaining changes.
                        date_set = CDate(pusf_Date_to_UTC(CDate(statusauftrag.time)))
                        Dim formGPSTime As String = date_set.ToString(date_format)
                        Dim Deviceinfo As Send = pusf_get_position(statusauftrag.deviceid, user, False)

                        ' A new Import for each change keeps fields of the previous change out of
                        ' this record.
                        cls_Import = New Import
                        '<Nachlieferungsauftragsnummer>|<Positionsnummer>|<Einteilungsnummer>|<Anlieferungsdatum>|<Anlieferungsuhrzeit>|<Zustellungsstatus>|<Anlieferungskommentar>
                        'Activity In Return Activity Out Return Activity Completed Unable To Find Abort Deactivate Damaged
                        If orderststus = "Tourstatus" Then
                            With cls_Import
                                .Nachlieferungsauftragsnummer = statusauftrag.tourID
                                .Positionsnummer = statusauftrag.extensions.StationID
                                .Einteilungsnummer = "0001"
                                ' Date and time are cut from the original time text: 1234-56-78
                                ' 12:34:56 gives 12345678 and 123456, the same digit form the
                                ' input files use.
                                .Anlieferungsdatum = (CStr(statusauftrag.time)).Replace("-", "").Split(" ")(0)
                                .Anlieferungsuhrzeit = (CStr(statusauftrag.time)).Replace(":", "").Split(" ")(1)
                                .Zustellungsstatus = pusf_Translate_OrderState_GPS_to_EMU(statusauftrag.name, cls_Orderlist.List, user)
                                .Anlieferungskommentar = Nothing
                            End With
                            puss_log_data(cls_EMU, "Auftragsstatus für den Auftrag " & cls_Import.Nachlieferungsauftragsnummer & " erhalten. Status = " & statusauftrag.name & " / " & cls_Import.Zustellungsstatus, dir_debug, False)
                            ' The name joins order, position and schedule numbers with no
                            ' separator. In this branch StationID is Nothing, so a tourID of A
                            ' gives A0001.txt, and a later status for the same tour replaces that
                            ' file.
                            Dim name As String = cls_Import.Nachlieferungsauftragsnummer & cls_Import.Positionsnummer & cls_Import.Einteilungsnummer & ".txt"
                            Dim filePath As String = Path.Combine(cls_EMU.dir_to_emu, name)
                            ' The file is written only when the status has a translation and the
                            ' resolved path stays inside dir_to_emu. The change is marked read in
                            ' either case.
                            If Not cls_Import.Zustellungsstatus Is Nothing AndAlso prf_is_inside_directory(cls_EMU.dir_to_emu, filePath) Then prs_save_data(filePath)
                            pusf_mark_order_as_read(statusauftrag.extensions.jobstatusid, user)
                        End If
                    Next
                End If
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub
        ''' <summary>
        ''' Used by the polling loop. It fetches new status changes through pusf_get_orderstate and
        ''' classifies them by extensions.pos instead of StationID. An empty pos with no tourID is
        ''' marked read and skipped, an empty pos with a tourID is a tour status, and any pos makes
        ''' it a station status. Only tour statuses are written and marked read.
        ''' </summary>
        Private Sub prs_get_orderstate()
            Try
                Dim json_model As JSON_Return = pusf_get_orderstate("new", user, cls_EMU, dir_debug, Nothing)
                Dim auftragstatus As String = Nothing
                Dim date_format As String = "yyyy-MM-dd HH:mm:ss"
                Dim date_set As DateTime
                If Not json_model Is Nothing Then
                    For Each x In json_model.statuschanges
                        If x.extensions.pos = Nothing Then
                            If x.tourID Is Nothing = True Then
                                pusf_mark_order_as_read(x.extensions.jobstatusid, user)
                                Continue For
                            Else : auftragstatus = "Tour"
                            End If
                        Else : auftragstatus = "Station"
                        End If
                        ' A time that cannot be parsed throws here and ends this pass, so the
                        ' remaining changes wait for the next poll.
                        date_set = CDate(pusf_Date_to_UTC(CDate(x.time)))
                        Dim formGPSTime As String = date_set.ToString(date_format)
                        If auftragstatus = "Tour" Then
                            cls_Import = New Import
                            '<Nachlieferungsauftragsnummer>|<Positionsnummer>|<Einteilungsnummer>|<Anlieferungsdatum>|<Anlieferungsuhrzeit>|<Zustellungsstatus>|<Anlieferungskommentar>
                            'Activity In Return Activity Out Return Activity Completed Unable To Find Abort Deactivate Damaged
                            With cls_Import
                                .Nachlieferungsauftragsnummer = x.tourID
                                .Positionsnummer = x.extensions.StationID
                                .Einteilungsnummer = "0001"
                                .Anlieferungsdatum = (CStr(x.time)).Replace("-", "").Split(" ")(0)
                                .Anlieferungsuhrzeit = (CStr(x.time)).Replace(":", "").Split(" ")(1)
                                .Zustellungsstatus = pusf_Translate_OrderState_GPS_to_EMU(x.name, cls_Orderlist.List, user)
                                .Anlieferungskommentar = Nothing
                            End With
                            puss_log_data(cls_EMU, "Auftragsstatus für den Auftrag " & cls_Import.Nachlieferungsauftragsnummer & " erhalten. Status = " & x.name & " / " & cls_Import.Zustellungsstatus, dir_debug, False)
                            ' Here the position number comes from StationID, which can be set even
                            ' for a tour status. So the tour A at position 10 gives A100001.txt,
                            ' and without a StationID it gives A0001.txt.
                            Dim name As String = cls_Import.Nachlieferungsauftragsnummer & cls_Import.Positionsnummer & cls_Import.Einteilungsnummer & ".txt"
                            Dim filePath As String = Path.Combine(cls_EMU.dir_to_emu, name)
                            If Not cls_Import.Zustellungsstatus Is Nothing AndAlso prf_is_inside_directory(cls_EMU.dir_to_emu, filePath) Then prs_save_data(filePath)
                            pusf_mark_order_as_read(x.extensions.jobstatusid, user)
                        End If
                    Next
                End If
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub
        ''' <summary>
        ''' Writes cls_Import as one line separated by |, with no line ending, and FileMode.Create
        ''' replaces any file of the same name. A field that is Nothing becomes empty, so a missing
        ''' comment leaves a trailing separator, as in A||0001|12345678|123456|S|.
        ''' </summary>
        Private Sub prs_save_data(path As String)
            Try
                Dim csv_string As String = Nothing
                With cls_Import
                    csv_string = .Nachlieferungsauftragsnummer & "|" & .Positionsnummer & "|" & .Einteilungsnummer & "|" & .Anlieferungsdatum & "|" & .Anlieferungsuhrzeit & "|" & .Zustellungsstatus & "|" & .Anlieferungskommentar
                End With
                Dim fs As FileStream = New FileStream(path, FileMode.Create)
                Dim sw As StreamWriter = New StreamWriter(fs)
                sw.Write(csv_string)
                sw.Flush()
                ' Disposing the writer also closes the FileStream it wraps.
                sw.Dispose()
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Exit Sub
            End Try
        End Sub
        ''' <summary>
        ''' Both paths are made absolute, and the base gets a trailing separator before a
        ''' case-insensitive prefix test. So C:\out accepts C:\out\x.txt but not C:\outer\x.txt, and
        ''' a name that climbs out with .. resolves outside and is refused. An empty or Nothing
        ''' directory stands for the current directory. A refusal is logged.
        ''' </summary>
        Private Function prf_is_inside_directory(_dir As String, _path As String) As Boolean
            Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(_dir), ".", _dir))
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath &= Path.DirectorySeparatorChar
            Dim inside As Boolean = Path.GetFullPath(_path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
            If Not inside Then puss_log_data(cls_EMU, "Der Dateipfad " & _path & " liegt außerhalb des Verzeichnisses " & basePath & ".", dir_debug, True)
            Return inside
        End Function
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function
    End Class

    ''' <summary>
    ''' One inbound record. Its properties follow the order of the 19 pipe-separated fields and are
    ''' all kept as text without conversion.
    ''' </summary>
    <Serializable>
    Public Class Export
        Public Property Nachlieferauftragsnummer As String
        Public Property Positionsnummer As String
        Public Property Einteilungsnummer As String
        Public Property Erfassungsdatum As String
        Public Property Erfassungsuhrzeit As String
        Public Property Postleitzahl As String
        Public Property Ort As String
        Public Property Strasse As String
        Public Property Hausnummer As String
        Public Property Adressteil_1 As String
        Public Property Adressteil_2 As String
        Public Property Adressteil_3 As String
        Public Property Adressteil_4 As String
        Public Property Druckerzeugnis As String
        Public Property Planvertriebsausgabe As String
        Public Property Anzahl_Zeitungen As String
        Public Property Freier_Text As String
        Public Property GeschäftspartnerID As String
        Public Property Bezeichnung As String

    End Class

    ''' <summary>
    ''' One outbound status record. prs_save_data writes its seven properties in declaration order,
    ''' separated by |.
    ''' </summary>
    <Serializable>
    Public Class Import
        Public Property Nachlieferungsauftragsnummer As String
        Public Property Positionsnummer As String
        Public Property Einteilungsnummer As String
        Public Property Anlieferungsdatum As String
        Public Property Anlieferungsuhrzeit As String
        Public Property Zustellungsstatus As String
        Public Property Anlieferungskommentar As String

    End Class

End Class
