' Bridges an exchange directory and a device messaging service, running as an emulation behind
' IEmulation. pus_Filewatcher repeatedly scans cls_EMU.dir_to_gps for XML files with a
' /data/textmessage node. prf_message_to_device sends each such file to the device and then
' archives, deletes or fails it. pus_From_Device polls every appliance for new messages, pairs
' each with the device's current position, writes it as XML into cls_EMU.dir_to_emu and marks it
' read. puf_Load_EmulationConfig has to run before the other loaders and loops, because it fills
' cls_EMU and dir_debug, which they all read.
Imports System.IO
Imports System.Xml
Imports TALNOTIX.GPS
Imports Newtonsoft.Json

''' <summary>
''' Outer container for the emulation class and the Export and Import shapes that it reads and
''' writes as XML.
''' </summary>
<Serializable()> Public Class Transdata
    ''' <summary>
    ''' Holds the state shared by both polling loops: the user account, the appliance list and the
    ''' loaded configuration in cls_EMU.
    ''' </summary>
    <Serializable()> Public Class cls_Transdata
        Implements IEmulation
        ''' <summary>
        ''' Both of these are replaced with fresh instances for every message, so they only ever
        ''' hold the message currently being handled.
        ''' </summary>
        Public cls_Export As New Export
        Public cls_Import As New Import
        ''' <summary>
        ''' Inside a .NET custom format string, T and Z are not specifiers, so they are copied into
        ''' the output literally.
        ''' </summary>
        Private Const dateFormat As String = "yyyy-MM-ddTHH:mm:ssZ"
        Private Const defaultDateFormat As String = "yyyy-MM-dd HH:mm:ss"

        Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Property filename_status As String Implements IEmulation.filename_status
        Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
        Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
        Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
        Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Property delayTime As Integer Implements IEmulation.delayTime
        Property fileexception As New FileExceptionList Implements IEmulation.fileexception
        Property filename_emulation As String Implements IEmulation.filename_emulation
        Property filename_orderstate As String Implements IEmulation.filename_orderstate
        Property filename_stationstate As String Implements IEmulation.filename_stationstate
        Property filename_tourstate As String Implements IEmulation.filename_tourstate
        Property filename_vehicle As String Implements IEmulation.filename_vehicle
        Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
        Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Property filename_ereignis As String Implements IEmulation.filename_ereignis
        Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
        Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
        Property name As String Implements IEmulation.name
        Property user As New Account Implements IEmulation.user
        ''' <summary>
        ''' Full path of the debug log file. It is only set in puf_Load_EmulationConfig, so any
        ''' logging before that call receives Nothing as its path.
        ''' </summary>
        Dim dir_debug As String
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
        ''' pus_New rethrows its errors, but this Catch only writes them to the debugger output. A
        ''' failure there therefore leaves an instance without its file names and name.
        ''' </summary>
        Public Sub New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal applianceList As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, applianceList)
                filename_vehicle = "TALNOTIX_EMU_Transdata_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_Transdata_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_Transdata_Tourstatus.xml"
                filename_emulation = "TALNOTIX_EMU_Transdata.xml"
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_Transdata_Debug.txt"
                name = "Transdata"
                delayTime = 100
            Catch ex As Exception
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try
        End Sub

        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub

        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function

        ''' <summary>
        ''' The loop never returns, so the caller must give it its own thread. The scan interval
        ''' comes from cls_EMU, which means the configuration has to be loaded first.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            On Error Resume Next
            Do While True
                prs_Add_Files(cls_EMU.dir_to_gps)
                Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Each cycle asks for new messages only ("1"), at most 1000 per appliance, in mode "0".
        ''' The list count is read again every cycle, so appliances added in the meantime are picked
        ''' up.
        ''' </summary>
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
            On Error Resume Next
            Do While True
                For i As Integer = 0 To Appliancelist.Count - 1
                    prs_message_from_device(Appliancelist(i).id, "0", "1", "1000")
                Next
                Threading.Thread.Sleep(cls_EMU.Devicewatcher_interval)
            Loop
        End Sub

        ''' <summary>
        ''' Fetches the pending messages for one appliance and writes each as an Import XML file. A
        ''' message is marked read only after its file has been written.
        ''' </summary>
        Private Sub prs_message_from_device(ByVal _appliance As String, _Mode As String, Optional _NewOnly As String = "1", Optional _MaxCount As String = "1000")
            Try
                Dim lst_Messages = GlobalFunctions.pusf_Message_From_Device(user, _appliance, _Mode, _NewOnly, _MaxCount)

                Dim kmlist_return As New Send
                Dim time As DateTime = DateTime.Now
                Dim date_string As String = Nothing
                If lst_Messages IsNot Nothing Then

                    For Each Message In lst_Messages
                        cls_Import = New Import
                        cls_Import = New Import
                        ' The whole nested object tree is built up front so that the With block
                        ' below can assign deep members without hitting a null reference.
                        cls_Import.cls_data = New Import.data
                        cls_Import.cls_data.message = New Import.cls_message
                        cls_Import.cls_data.message.trackingdata = New Import.cls_trackingdata
                        cls_Import.cls_data.message.trackingdata.item = New Import.cls_item
                        cls_Import.cls_data.message.textreturnmessage = New Import.cls_textreturnmessage

                        ' The position is fetched again for every message, but always for the same
                        ' appliance. The raw lat/lon strings go into cls_item, which converts them
                        ' only when they are read.
                        kmlist_return = pusf_get_position(_appliance, user, False)

                        ' The device timestamp is converted to UTC and formatted. If parsing
                        ' fails, the item's messageTime stays Nothing and the message is still
                        ' written.
                        Try
                            date_string = CDate(GlobalFunctions.pusf_Date_to_UTC(CDate(Message.ts))).ToString(dateFormat)
                        Catch message_time As Exception
                            date_string = Nothing
                        End Try

                        With cls_Import.cls_data.message
                            .vehicleExternalId = _appliance
                            ' This is the poll time, captured once before the loop, so every
                            ' message from one call shares it. The device's own timestamp goes
                            ' into the item instead.
                            .messageTime = time.ToUniversalTime().ToString(dateFormat)
                            .trackingdata.item.messageTime = date_string
                            .trackingdata.item.latitude = kmlist_return.lat
                            .trackingdata.item.longitude = kmlist_return.lon
                            .trackingdata.item.positionText = ""
                            .trackingdata.item.velocity = ""
                            .trackingdata.item.odoMeterReading = ""
                            .textreturnmessage.text = Message.data
                        End With

                        puss_log_data(cls_EMU, "Nachricht vom Gerät (" & _appliance & " / " & cls_Import.cls_data.message.vehicleExternalId & ") empfangen.", dir_debug, False)

                        ' The file name has one-second resolution. If that name is already
                        ' taken, the message id is appended so the earlier file is kept.
                        pusf_default_Serialisieren(pusf_path_with_id_if_taken(Path.Combine(cls_EMU.dir_to_emu, "Textmessage_" & Date.Now.ToString("dd_MM_yy_HH_mm_ss") & ".xml"), Message.messageid), cls_Import.cls_data)

                        ' If serialization throws, the outer Catch ends the whole batch. This
                        ' message stays unread, and the rest of the batch is skipped for this
                        ' call.
                        pusf_message_set_read(Message.messageid, user)
                    Next
                End If

            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Only stores the references it is given. Any failure is logged and then rethrown to the
        ''' caller.
        ''' </summary>
        Public Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Try
                Me.user = user
                fileexception = fileexceptions
                Me.Appliancelist = ApplianceList
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Throw ex
            End Try
        End Sub

        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State

        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub

        ''' <summary>
        ''' cls_EMU is replaced here. When the configuration gives no log directory, the user's
        ''' debug directory is used, and dir_debug is built from it. If loading fails, dir_debug
        ''' keeps its previous value, which is Nothing on a first call.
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

        ''' <summary>
        ''' Creates each configured directory that is not Nothing. CreateDirectory also creates
        ''' missing parent directories. The first failure skips the remaining directories and makes
        ''' the function return False.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If .art_to_gps IsNot Nothing Then
                        If Directory.Exists(.art_to_gps) = False Then
                            Directory.CreateDirectory(.art_to_gps)
                        End If
                    End If
                    If .dir_to_gps IsNot Nothing Then
                        If Directory.Exists(.dir_to_gps) = False Then
                            Directory.CreateDirectory(.dir_to_gps)
                        End If
                    End If

                    If .dir_to_emu IsNot Nothing Then
                        If Directory.Exists(.dir_to_emu) = False Then
                            Directory.CreateDirectory(.dir_to_emu)
                        End If
                    End If

                    If .dir_db IsNot Nothing Then
                        If Directory.Exists(.dir_db) = False Then
                            Directory.CreateDirectory(.dir_db)
                        End If
                    End If

                    If .dir_log IsNot Nothing Then
                        If Directory.Exists(.dir_log) = False Then
                            Directory.CreateDirectory(.dir_log)
                        End If
                    End If
                    If .dir_archiv_success IsNot Nothing Then
                        If Directory.Exists(.dir_archiv_success) = False Then
                            Directory.CreateDirectory(.dir_archiv_success)
                        End If
                    End If

                    If .dir_archiv_error IsNot Nothing Then
                        If Directory.Exists(.dir_archiv_error) = False Then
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
            On Error Resume Next
            ' Comparing with Nothing tests against the type's default value, so an unset or zero
            ' interval returns at once. Otherwise the thread stays in an endless loop of sleeps.
            If cls_EMU.Fmswatcher_interval = Nothing Then
                Exit Sub
            End If
            Do While True
                Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval)
            Loop
        End Sub

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Try
                cls_Vehiclelist = GlobalFunctions.pusf_get_VehicleList(user, filename_vehicle)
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
        ''' <summary>
        ''' Takes a snapshot of the directory first and then processes it, so files that arrive
        ''' during the pass wait for the next scan.
        ''' </summary>
        Private Sub prs_Add_Files(ByVal _dir As String)
            Try

                Dim filelist As New Dictionary(Of String, String)

                ' GetFiles with only a directory searches the top level only, so subdirectories
                ' are ignored.
                For Each file As String In My.Computer.FileSystem.GetFiles(_dir)
                    Dim fi As New IO.FileInfo(file)

                    filelist.Add(fi.FullName, fi.Extension)

                Next

                'prüft nun die Dateien auf die Ansprüche und verschiebt bzw. löscht sie nach erfolgreicher oder erfolgloser Verarbeitung
                For Each File In filelist
                    ' The pause comes before every file. For example, 5 files with a waitingTime
                    ' of 200 take at least one second.
                    Threading.Thread.Sleep(user.waitingTime)
                    Try
                        Dim fi As New IO.FileInfo(File.Key)
                        Dim doc As New Xml.XmlDocument
                        ' A file that fails to load or parse is logged here, and the next file is
                        ' still processed. Only prf_message_to_device moves or deletes files, so
                        ' this file, and any file without a textmessage node, stays in the
                        ' directory and is read again on every scan.
                        doc.Load(fi.FullName)
                        ' The re-encoded document is used only for the node check.
                        ' prf_message_to_device reads the file from disk again on its own.
                        doc = pusf_ChangeXmlEncoding(doc, "utf-8")
                        Dim root = doc.DocumentElement
                        ' The XPath is absolute, so the root element must be named data and have a
                        ' direct textmessage child.
                        If root.SelectSingleNode("/data/textmessage") IsNot Nothing Then prf_message_to_device(fi.FullName)
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                    End Try

                Next

            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Sends one exported text message to the device. It returns the Send object filled from
        ''' the response, or Nothing on an exception. The Finally block then decides what happens to
        ''' the file.
        ''' </summary>
        Private Function prf_message_to_device(ByVal _path As String) As Send
            Dim filePath = _path
            Dim isdone As Boolean = True

            Try
                cls_Export = New Export
                cls_Export.cls_data = New Export.data
                cls_Export.cls_data = pusf_default_Deserialisieren(filePath, cls_Export.cls_data)

                Dim kmlist_send As New Send
                Dim time As String = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString
                Dim response As String = Nothing

                With kmlist_send
                    .module = "message"
                    .action = "send"
                    .user = user.account
                    .pwd = user.key
                    .deviceid = cls_Export.cls_data.vehicleExternalId
                    ' The text is sent both plain and as Base64 of its UTF-8 bytes; for example,
                    ' "Hallo" becomes "SGFsbG8=". If textmessage or its message is Nothing, this
                    ' throws, and the file is handled as failed.
                    .data = cls_Export.cls_data.textmessage.message
                    .data64 = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_Export.cls_data.textmessage.message))
                    .nozlib = user.zip
                End With

                response = pusf_send(user.url_www, kmlist_send)

                ' In VB a string compared with Nothing is compared with "", so an empty response
                ' is skipped as well.
                If response <> Nothing Then
                    ' The response has the form key:=value;key:=value. For example,
                    ' "return:=-1;reason:=ok;" sets return to -1 and reason to "ok". A segment
                    ' that holds one of these keys but no ":=" throws an index error, which makes
                    ' the file fail. A value that itself contains ":=" is cut off there.
                    Dim single_value = response.Split(";".ToCharArray(0, 1), StringSplitOptions.RemoveEmptyEntries)
                    Dim single_item As String()

                    For i As Integer = 0 To single_value.Count - 1
                        single_item = Split(single_value(i), ":=")
                        For i1 As Integer = 0 To single_item.Count - 1
                            If single_item(0) = "return" Then kmlist_send.[return] = single_item(1)
                            If single_item(0) = "reason" Then kmlist_send.reason = single_item(1)
                            If single_item(0) = "anzahl" Then kmlist_send.anzahl = single_item(1)
                            If single_item(0) = "template" Then kmlist_send.template = single_item(1)
                            If single_item(0) = "job1" Then kmlist_send.job1 = single_item(1)
                        Next
                    Next
                End If

                ' Only a return value of -1 counts as success. If no return key was parsed, the
                ' value stays whatever Send starts with.
                If kmlist_send.[return] = -1 Then
                    puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " & cls_Export.cls_data.registrationNo & " wurde erfolgreich versendet.", dir_debug, False)
                Else
                    puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " & cls_Export.cls_data.registrationNo & " konnte nicht versendet werden. Grund: " & kmlist_send.reason, dir_debug, False)
                    isdone = False
                End If

                ' The Finally block still runs after this Return, so the file is moved or deleted
                ' before the caller receives the result.
                Return kmlist_send
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                isdone = False
                Return Nothing
            Finally
                ' Failed sends go to puss_fail_file. Successful ones are copied to the archive if
                ' active_archiv_success is "1" and then deleted. If the copy throws, the delete is
                ' skipped, and the file is sent again on the next scan.
                If Not isdone Then
                    Try
                        Dim fi As New IO.FileInfo(filePath)
                        puss_fail_file(fi, user, cls_EMU)
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                    End Try
                Else
                    Try
                        Dim fi As New IO.FileInfo(filePath)
                        If cls_EMU.active_archiv_success = "1" Then FileCopy(filePath, pusf_archive_success_path(cls_EMU, fi.Name))
                        Kill(filePath)
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                    End Try
                End If
            End Try
        End Function

        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Shape of the incoming files, matching the /data/textmessage path that prs_Add_Files checks
    ''' for. registrationNo is used only in the log text.
    ''' </summary>
    <Serializable()> Public Class Export
        Property cls_data As data
        <Serializable()> Public Class data
            Property vehicleExternalId As String
            Property registrationNo As String
            Property messagedate As String
            Property textmessage As cls_textmessage
        End Class
        <Serializable()> Public Class cls_textmessage
            Property message As String
            Property readconfirmation As String
        End Class
    End Class
    ''' <summary>
    ''' Shape of the files written to dir_to_emu for each message received from a device.
    ''' </summary>
    <Serializable()> Public Class Import
        Property cls_data As data
        <Serializable()> Public Class data
            Property message As cls_message
        End Class
        <Serializable()> Public Class cls_message
            Property vehicleExternalId As String
            Property messageTime As String
            Property trackingdata As cls_trackingdata
            Property textreturnmessage As cls_textreturnmessage
        End Class
        <Serializable()> Public Class cls_trackingdata
            <System.Xml.Serialization.XmlElement(Type:=GetType(cls_item))>
            Property item As cls_item
        End Class
        ''' <summary>
        ''' Stores latitude and longitude exactly as the position service returns them. The getters
        ''' convert from degrees-and-minutes to decimal degrees rounded to 4 places, so the
        ''' serialized XML holds the converted values.
        ''' </summary>
        <Serializable()> Public Class cls_item
            Property messageTime As String
            Private _Latitude As String
            Private _Longitude As String

            Property longitude() As String
                Get
                    If _Longitude <> Nothing Then
                        ' The dot is swapped for a comma before CDec, so parsing relies on the
                        ' current culture using a comma as its decimal separator. For example,
                        ' "4807.0380" gives 4807.038. Fix(48.07038) is 48, the remaining minutes
                        ' are 7.038, and 7.038/60 is 0.1173, so the result is "48.1173". Fix
                        ' truncates toward zero, so negative values keep their sign.
                        Dim lon = CDec(_Longitude.Replace(".", ","))
                        Dim value = Fix(lon / 100) + (lon - (Fix(lon / 100) * 100)) / 60
                        Return Math.Round(value, 4).ToString.Replace(",", ".")
                    Else
                        Return Nothing
                    End If
                End Get
                Set(ByVal value As String)
                    _Longitude = value
                End Set
            End Property
            ''' <summary>
            ''' Converted the same way as longitude. An empty or Nothing stored value returns
            ''' Nothing, because "" equals Nothing in VB.
            ''' </summary>
            Property latitude() As String
                Get
                    If _Latitude <> Nothing Then
                        Dim lat = CDec(_Latitude.Replace(".", ","))
                        Dim value = Fix(lat / 100) + (lat - (Fix(lat / 100) * 100)) / 60
                        Return Math.Round(value, 4).ToString.Replace(",", ".")
                    Else
                        Return Nothing
                    End If
                End Get
                Set(ByVal value As String)
                    _Latitude = value
                End Set
            End Property
            Property positionText As String
            Property velocity As String
            Property odoMeterReading As String
        End Class
        ''' <summary>
        ''' text carries the device's message data. additionalText is never set by this class.
        ''' </summary>
        <Serializable()> Public Class cls_textreturnmessage
            Property text As String
            Property additionalText As String
        End Class
    End Class

End Class
