' Turns semicolon-separated order files into GPX route packages posted to a gateway, and in a
' separate loop with no exit condition reports each appliance's position to a SOAP position
' service. For each line of an order file, prs_send_file has prf_string_to_cls_export parse it
' into an Export, prs_Tour_XML_Template_Create render it as GPX, and prf_Tour_Template_Send post
' it; the file is then archived and deleted, or moved to the error folder. The constructor must
' run before puf_Load_EmulationConfig, which reads filename_emulation and sets the log path used
' by every later log call. puf_Load_EmulationDirectory then creates the folders that configuration
' names.
Imports GallaFen.AstrataPositions
Imports System.IO
Imports System.Threading

''' <summary>
''' Outer container that nests the emulation class and the Export record it fills from order lines.
''' </summary>
<Serializable()> Public Class Astrata
    <Serializable()> Public Class cls_Astrata
        Implements IEmulation

        Public cls_Export As New Export
        Public cls_Import As New Import
        ''' <summary>
        ''' Full path of the debug log. It stays Nothing until puf_Load_EmulationConfig combines the
        ''' configured log directory with filename_debug, and every log call in this class passes
        ''' it.
        ''' </summary>
        Private dir_debug As String = Nothing

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Public Property filename_status As String Implements IEmulation.filename_status
        Public Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
        Public Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Public Property cls_FileEnableList As New FileEnable Implements IEmulation.cls_FileEnableList
        Public Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
        Public Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Public Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        Public Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Public Property delayTime As Integer Implements IEmulation.delayTime
        Public Property fileexception As New FileExceptionList Implements IEmulation.fileexception
        Public Property filename_debug As String Implements IEmulation.filename_debug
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
        Public Property user As New Account Implements IEmulation.user
        Public Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        ''' <summary>
        ''' Unlike the tour assignment above, the station and task assignments are not created here
        ''' and stay Nothing unless assigned from outside.
        ''' </summary>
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
        ''' <summary>
        ''' prs_position reads the position service client name, user and password from the
        ''' same-named fields of cls_EMU, not from these properties.
        ''' </summary>
        Public Property FTP_Server As String Implements IEmulation.FTP_Server
        Public Property FTP_User As String Implements IEmulation.FTP_User
        Public Property FTP_Password As String Implements IEmulation.FTP_Password
        Public Property FTP_Port As String Implements IEmulation.FTP_Port
        Public Property FTP_Version As String Implements IEmulation.FTP_Version

#Region "Interface Comonfunction"
        ''' <summary>
        ''' Stores the account, exception list and appliance list through pus_New, then fixes the
        ''' file names this emulation uses; filename_orderstate is left Nothing. An exception is
        ''' only written to the debug output, so a failed setup still yields an object.
        ''' </summary>
        Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))

            Try
                pus_New(user, fileexceptions, applianceList)

                Me.filename_vehicle = "TALNOTIX_EMU_Astrata_Devices.xml"
                Me.filename_stationstate = "TALNOTIX_EMU_Astrata_Stationsstatus.xml"
                Me.filename_tourstate = "TALNOTIX_EMU_Astrata_Tourstatus.xml"
                Me.filename_emulation = "TALNOTIX_EMU_Astrata.xml"
                Me.filename_orderstate = Nothing
                Me.filename_debug = "TALNOTIX_EMU_Astrata_Debug.txt"
                Me.name = "Astrata"
                ' Pause in milliseconds that prs_add_Files waits before each file it sends; at
                ' 100, ten files spend at least one second sleeping.
                Me.delayTime = 100

            Catch ex As Exception
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try

        End Sub

        Public Sub pus_Status() Implements IEmulation.pus_Status
        End Sub

        ''' <summary>
        ''' Reports success without loading anything, so a caller's load sequence carries on.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function

        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
        End Sub

        ''' <summary>
        ''' Lists only the top-level files of the directory, collecting them before any is sent, so
        ''' files deleted or moved while sending do not disturb the enumeration. Any exception ends
        ''' the whole pass and is logged, leaving the remaining files for a later call.
        ''' </summary>
        Private Sub prs_add_Files(directory As String)
            Try
                Dim temp_Order_List As New List(Of FileInfo)
                For Each argFile In My.Computer.FileSystem.GetFiles(directory, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim file As New FileInfo(argFile)
                    temp_Order_List.Add(file)
                Next

                For Each order In temp_Order_List
                    Thread.Sleep(Me.delayTime)
                    prs_send_file(order)
                Next

            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)
            End Try

        End Sub

        ''' <summary>
        ''' Reads the whole order file into memory, then builds and sends one tour per non-empty
        ''' line. A read or parse failure, such as a line with too few fields, is logged and the
        ''' file is moved to the error folder if it still exists.
        ''' </summary>
        Private Sub prs_send_file(fi As FileInfo)
            Try
                Dim toursr As New StreamReader(fi.FullName)
                Dim line As String = ""
                Dim lines As New List(Of String)
                Dim cls_exp As New Export
                Dim zeilennummer As Integer = 0 'Festgelegte Zeilenreihenfolge, da keine Spaltenbeschreibung vorhanden ist.

                Do
                    line = toursr.ReadLine
                    If Not line Is Nothing Then
                        ' Fields are pasted into the GPX text without escaping, so angle brackets
                        ' would produce markup that XmlDocument.Load in prf_Tour_Template_Send
                        ' cannot parse.
                        lines.Add(line.Replace("<", "").Replace(">", "")) 'replace due to error Reader
                    End If
                Loop Until line Is Nothing
                ' The reader is closed before any tour is sent, because
                ' prs_Tour_XML_Template_Create deletes or moves this same file, which cannot
                ' happen while it is still open for reading.
                toursr.Dispose()

                For Each l In lines
                    If Not l Is Nothing Then
                        If Not l Is "" Then
                            cls_exp = prf_string_to_cls_export(l)
                            ' Each line triggers the archive or error handling for the file
                            ' itself, so after the first line is handled the file is usually gone
                            ' and the File.Exists checks keep later lines from acting on it again.
                            prs_Tour_XML_Template_Create(fi, cls_exp)
                        End If
                    End If
                Next

            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)
                If System.IO.File.Exists(fi.FullName) Then
                    puss_fail_file(New FileInfo(fi.FullName), Me.user, Me.cls_EMU)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Builds a GPX document with one route holding a single route point for the site address,
        ''' sends it, then settles the source file. On success the file is copied to the success
        ''' archive when that is enabled and then deleted; otherwise it is moved to the error
        ''' folder. The Finally runs after the Return, so the XML string is returned whether or not
        ''' the gateway accepted it, while an exception returns Nothing.
        ''' </summary>
        Private Function prs_Tour_XML_Template_Create(fi As FileInfo, cls_exp As Export) As String
            Dim blnSuccess As Boolean = True

            Try
                Dim index As Integer = 0
                Dim Message_XML_txt_start As String = Nothing
                Dim Message_XML_txt_cmt As String = Nothing
                Dim Message_XML_txt_rtept As String = Nothing
                Dim Message_XML_txt_end As String = Nothing
                Dim Message_XML_txt As String = Nothing

                ' Dispoartikel serves as the order number throughout: in the log, as route name
                ' and TourID, and in the send as uniqueid and name.
                puss_log_data(Me.cls_EMU, "Der Auftrag mit der Nummer " + cls_exp.Dispoartikel + " im Fileverzeichnis erkannt.", Me.dir_debug, False)

                ' Line breaks in the route comment are written as CR followed by LF.
                Message_XML_txt_start = "<gpx><name>" & cls_exp.Dispoartikel & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@taltabex.example</email><link>www.taltabex.example</link></author><copyright>TaltaBex GmbH</copyright><rte><name>" & cls_exp.Dispoartikel & "</name><cmt>" &
                                        "===Neue Tour mit Nummer: " + cls_exp.Dispoartikel + vbCrLf & cls_exp.Disponotiz & vbCrLf
                ' The src element carries the account name, and the route is always numbered 1
                ' with type job.
                Message_XML_txt_cmt = "</cmt><src>" + user.account + "</src><number>1</number><type>job</type>"
                'Für jeden weiteren Stopp
                Message_XML_txt_rtept = Message_XML_txt_rtept & "<rtept><description>" & cls_exp.Baustellenname & vbCr & cls_exp.Baustellenstrasse & vbCr & cls_exp.Baustellenplz & vbCr & cls_exp.Baustellenort & "</description><extensions>"
                ' The country is fixed to DE and the postcode doubles as the code element. The
                ' label joins the four site fields with spaces, so name "Lager", street "Hauptstr
                ' 1", postcode "12345" and city "Ort" give "Lager Hauptstr 1 12345 Ort".
                Message_XML_txt_rtept = Message_XML_txt_rtept & "<country>DE</country><label>" & cls_exp.Baustellenname & " " & cls_exp.Baustellenstrasse & " " & cls_exp.Baustellenplz & " " & cls_exp.Baustellenort & "</label><code>" & cls_exp.Baustellenplz & "</code><city>" & cls_exp.Baustellenort & "</city><street>" & cls_exp.Baustellenstrasse & "</street>" &
                                        "</extensions></rtept>"
                Message_XML_txt_end = "</rte><extensions><TourID>" & cls_exp.Dispoartikel & "</TourID></extensions></gpx>"

                Message_XML_txt = Message_XML_txt_start & Message_XML_txt_cmt & Message_XML_txt_rtept & Message_XML_txt_end
                ' Every "&" becomes " und ", as in the other emulations, instead of an entity.
                Message_XML_txt = System.Text.RegularExpressions.Regex.Replace(Message_XML_txt, "&", " und ")

                ' If the send fails with an exception it returns Nothing, reading its return field
                ' then throws, and the Catch below marks the file as failed.
                Dim cls_send As Send = prf_Tour_Template_Send(Message_XML_txt, fi, cls_exp)
                ' The gateway signals success with a return value of -1; any other value logs the
                ' reason as an error and marks the file as failed.
                If cls_send.[return] = -1 Then
                    puss_log_data(Me.cls_EMU, "Der Auftrag mit der Nummer " + cls_exp.Dispoartikel + " wurde erfolgreich ans Gateway gesendet.", Me.dir_debug, False)
                Else
                    puss_log_data(Me.cls_EMU, "Der Auftrag mit der Nummer " + cls_exp.Dispoartikel + " konnte nicht ans Gateway gesendet werden. Grund: " + cls_send.reason, Me.dir_debug, True)
                    blnSuccess = False
                End If

                Return Message_XML_txt

            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)
                blnSuccess = False

            Finally
                If blnSuccess = False Then
                    If System.IO.File.Exists(fi.FullName) Then
                        Dim fir As FileInfo = New FileInfo(fi.FullName)
                        puss_fail_file(fir, Me.user, Me.cls_EMU)
                    End If
                Else
                    If System.IO.File.Exists(fi.FullName) Then
                        If cls_EMU.active_archiv_success_bool = True Then
                            ' The archive copy has to be made before Kill removes the source file.
                            FileCopy(fi.FullName, pusf_archive_success_path(Me.cls_EMU, fi.Name))
                        End If
                        Kill(fi.FullName)
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Fills a Send request for the job module's save action with the account credentials, the
        ''' GPX text and the order number. It posts the request to the account's web URL and copies
        ''' the answer fields back into the same object. XmlDocument.Load rejects ill-formed text
        ''' with an exception, which is logged and gives Nothing.
        ''' </summary>
        Private Function prf_Tour_Template_Send(_xmlText As String, _fi As FileInfo, cls_exp As Export) As Send
            Dim resp As String = Nothing
            Dim resp_split_semik As String() = Nothing
            Dim resp_split_eq As String() = Nothing
            Dim cls_send As New Send
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.Load(New StringReader(_xmlText))

                With cls_send
                    .module = "job"
                    .action = "save"
                    .user = user.account
                    .pwd = user.key
                    .gpxpackage = xmlDoc.OuterXml
                    .nozlib = user.zip
                    .uniqueid = cls_exp.Dispoartikel
                    .name = cls_exp.Dispoartikel
                    ' The note is sent as Base64 of its UTF-8 bytes, so line breaks and non-ASCII
                    ' characters pass through the request unchanged.
                    .description = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_exp.Disponotiz))
                    ' Stays Nothing when the order line had no eleventh field.
                    .deviceid = cls_exp.GPS_Device_ID
                End With

                resp = pusf_send(user.url_www, cls_send)
                ' The reply is a list of key:=value pairs separated by semicolons. For example,
                ' "return:=-1;jobid1:=42" sets return to -1 and job1 to "42"; keys other than
                ' return, reason and jobid1 are ignored.
                resp_split_semik = resp.Split(";")
                For i = 0 To resp_split_semik.Count - 1 Step 1
                    resp_split_eq = Split(resp_split_semik(i), ":=")

                    If resp_split_eq(0) = "return" Then
                        cls_send.[return] = resp_split_eq(1)
                    End If
                    If resp_split_eq(0) = "reason" Then
                        cls_send.reason = resp_split_eq(1)
                    End If
                    If resp_split_eq(0) = "jobid1" Then
                        cls_send.job1 = resp_split_eq(1)
                    End If
                Next
                Return cls_send
            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)

                Return Nothing

            End Try
        End Function

        ''' <summary>
        ''' Splits one line at semicolons and maps the fields by position onto a new Export. An
        ''' eleventh field, when present, becomes the device id, and any further fields are ignored.
        ''' Exceptions are rethrown to the caller.
        ''' </summary>
        Private Function prf_string_to_cls_export(str As String) As Export
            Try
                Dim export As New Export
                ' The columns have a fixed order because the file has no header: 0-3 customer, 4-7
                ' site, 8 order number, 9 note, 10 device id. A line with fewer than 10 fields
                ' throws IndexOutOfRangeException. That exception is caught in prs_send_file,
                ' which moves the file to the error folder.
                Dim zeile As String() = str.Split(";")
                With export
                    .Kundenname = zeile(0)
                    .Kundenstrasse = zeile(1)
                    .Kundenplz = zeile(2)
                    .Kundenort = zeile(3)

                    .Baustellenname = zeile(4)
                    .Baustellenstrasse = zeile(5)
                    .Baustellenplz = zeile(6)
                    .Baustellenort = zeile(7)

                    .Dispoartikel = zeile(8)
                    .Disponotiz = zeile(9)

                    ' With exactly ten fields the device id is left unset.
                    If zeile.Length > 10 Then
                        .GPS_Device_ID = zeile(10)
                    End If
                End With
                Return export
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
        End Sub

        ''' <summary>
        ''' Only stores the three references, so the account, exception list and appliance list are
        ''' the same objects the caller holds.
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

        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
        End Sub

        ''' <summary>
        ''' Starts the position loop, which has no exit condition, so the calling thread stays
        ''' inside prs_position. Only an appliance list of Nothing ends the call at once, with a log
        ''' entry.
        ''' </summary>
        Public Sub pus_Position() Implements IEmulation.pus_Position
            If Not Me.Appliancelist Is Nothing Then
                prs_position()
            Else
                puss_log_data(Me.cls_EMU, "Es wurden keine Geräte gefunden. Positionsabfrage beendet.", Me.dir_debug, False)
            End If
        End Sub

        ''' <summary>
        ''' Each round opens a new SOAP client, submits one position per appliance, closes the
        ''' client and then sleeps for Positionwatcher_interval. An exception anywhere in a round
        ''' skips the remaining appliances of that round, but the loop carries on with the next
        ''' round.
        ''' </summary>
        Private Sub prs_position()
            Do
                Dim client As PositionsServiceClient = Nothing
                Try
                    client = New PositionsServiceClient("ssl")
                    Dim soapAuth As New Credentials
                    soapAuth.Client = Me.cls_EMU.FTP_Server
                    soapAuth.UserName = Me.cls_EMU.FTP_User
                    soapAuth.Password = Me.cls_EMU.FTP_Password


                    ' An empty appliance list still opens and closes a client each round but
                    ' submits nothing.
                    For i = 0 To Appliancelist.Count - 1
                        Dim cls_gps_send As Send = pusf_get_position(Appliancelist(i).id, Me.user, False)
                        Dim cls_emu_send As New Send
                        ' The three named formats go through the converter with the configured
                        ' delimiter; any other format setting passes the raw latitude and
                        ' longitude through unchanged.
                        If Me.cls_EMU.Coordinate_format = CoordinateFormat.Dezimalgrad Then
                            cls_emu_send = pusf_CoordinatesConverterFromGPSFormat(cls_gps_send.lat, cls_gps_send.lon, CoordinateFormat.Dezimalgrad, cls_EMU.Coordinate_delimiter)

                        ElseIf Me.cls_EMU.Coordinate_format = CoordinateFormat.GradDezimalminuten Then
                            cls_emu_send = pusf_CoordinatesConverterFromGPSFormat(cls_gps_send.lat, cls_gps_send.lon, CoordinateFormat.GradDezimalminuten, cls_EMU.Coordinate_delimiter)

                        ElseIf Me.cls_EMU.Coordinate_format = CoordinateFormat.GradMinutenSekunden Then
                            cls_emu_send = pusf_CoordinatesConverterFromGPSFormat(cls_gps_send.lat, cls_gps_send.lon, CoordinateFormat.GradMinutenSekunden, cls_EMU.Coordinate_delimiter)

                        Else
                            cls_emu_send.lat = cls_gps_send.lat
                            cls_emu_send.lon = cls_gps_send.lon

                        End If

                        Dim cls_positionen As New AstrataPositions.Position
                        Dim arr_positionen(0) As AstrataPositions.Position

                        cls_positionen.DT = DateTime.UtcNow
                        cls_positionen.Version = "1"
                        cls_positionen.RequestId = Guid.NewGuid().ToString
                        cls_positionen.AssetCategory = 1
                        cls_positionen.CustomerName = Me.cls_EMU.FTP_Server
                        ' The appliance id is translated to the emulation's vehicle id through the
                        ' loaded vehicle list, and the same value is sent as the sender in From.
                        cls_positionen.CID = pusf_Translate_VehicleID_GPS_to_EMU(Appliancelist(i).id, Me.cls_Vehiclelist.List)
                        cls_positionen.From = cls_positionen.CID.ToString
                        ' DeviceType, IdentifierType and AssetCategory are fixed values sent with
                        ' every position.
                        cls_positionen.DeviceType = 14
                        cls_positionen.IdentifierType = 8
                        ' CDbl converts the text using the current culture; text it cannot parse
                        ' throws and ends the round for the remaining appliances.
                        cls_positionen.Latitude = CDbl(cls_emu_send.lat)
                        cls_positionen.Longitude = CDbl(cls_emu_send.lon)

                        arr_positionen(0) = cls_positionen

                        Dim response(0) As AstrataPositions.Response
                        ' Each call submits a one-element array and reads the status of the single
                        ' response.
                        response = client.SubmitPosition(soapAuth, arr_positionen)
                        Dim ErrorMessage As Object = response(0).Status

                        Try
                            ' A status of 0 counts as success, and any other value is logged with
                            ' the service message. The inner Catch only guards this logging, so a
                            ' failed comparison or message read does not end the round.
                            If ErrorMessage = 0 Then
                                'Meldung bei erfolgreicher Verarbeitung
                                puss_log_data(Me.cls_EMU, "Positionsstatus " + Appliancelist(i).id + " - Status: " + ErrorMessage.ToString, Me.dir_debug, False)
                            Else
                                puss_log_data(Me.cls_EMU, "Fehler Response: Positionsstatus " + Appliancelist(i).id + " - Status: " + ErrorMessage.ToString + " - Meldung: " + response(0).Message, Me.dir_debug, False)
                            End If
                        Catch ex As Exception
                            puss_log_data(Me.cls_EMU, "Fehler: Positionsstatus " + Appliancelist(i).id + " - Status: " + ErrorMessage.ToString, Me.dir_debug, False)
                        End Try

                    Next

                Catch ex As Exception
                    puss_log_data(Me.cls_EMU, ex, Me.dir_debug)

                Finally
                    ' Close can throw when the channel is faulted; Abort then tears it down, and
                    ' the next round creates a fresh client.
                    If Not client Is Nothing Then
                        Try
                            client.Close()
                        Catch
                            client.Abort()
                        End Try
                    End If
                End Try
                System.Threading.Thread.Sleep(Me.cls_EMU.Positionwatcher_interval)
            Loop

        End Sub

        ''' <summary>
        ''' Loads the emulation settings for this account and falls back to the account's debug
        ''' directory when no log directory is configured. Until this runs, dir_debug is Nothing for
        ''' every log call.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                cls_EMU = pusf_get_EmulationConfig(user, Me.filename_emulation)
                If Me.cls_EMU.dir_log Is Nothing Then
                    Me.cls_EMU.dir_log = Me.user.dir_debug
                End If
                ' For example, dir_log "C:\log" gives "C:\log\TALNOTIX_EMU_Astrata_Debug.txt".
                Me.dir_debug = Path.Combine(Me.cls_EMU.dir_log, Me.filename_debug)
                puss_log_data(Me.cls_EMU, "Emulationseinstellungen geladen.", Me.dir_debug, False)

                Return True
            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)

                Return False
            End Try
        End Function

        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                ' Creates each configured directory that does not exist yet, skipping any setting
                ' that is Nothing. CreateDirectory also creates missing parent folders. The first
                ' failure stops the remaining directories and returns False.
                With Me.cls_EMU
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
                puss_log_data(Me.cls_EMU, "Emulationsverzeichnis erstellt.", Me.dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)

                Return False
            End Try
        End Function

        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True
        End Function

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

        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
        End Sub

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Try
                ' The loaded list supplies the id translation that prs_position uses for each
                ' position it sends.
                cls_Vehiclelist = pusf_get_VehicleList(Me.user, Me.filename_vehicle)
                puss_log_data(Me.cls_EMU, "Fahrzeugliste geladen.", Me.dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(Me.cls_EMU, ex, Me.dir_debug)

                Return False
            End Try
        End Function


        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function
#End Region

    End Class

    ''' <summary>
    ''' One parsed order line: customer and site address, order number, note and an optional device
    ''' id, filled by prf_string_to_cls_export.
    ''' </summary>
    <Serializable()> Public Class Export
        Public Property Kundenname As String
        Public Property Kundenstrasse As String
        Public Property Kundenplz As String
        Public Property Kundenort As String
        Public Property Baustellenname As String
        Public Property Baustellenstrasse As String
        Public Property Baustellenplz As String
        Public Property Baustellenort As String
        Public Property Dispoartikel As String
        Public Property Disponotiz As String
        Public Property GPS_Device_ID As String
    End Class
End Class
