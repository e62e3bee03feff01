' Dako emulation: it watches an input directory and uploads each file found there through a
' generated upload API client. After the upload it archives or deletes the file, and on failure it
' moves the file to an error folder. It can also build a GPX-like tour document from a
' semicolon-separated record and post it to a gateway as a job. puf_Load_EmulationConfig should
' run before the other methods, because it replaces cls_EMU with the loaded settings and sets
' dir_debug. puf_Load_EmulationDirectory then creates the configured folders, and pus_Filewatcher
' runs as an endless loop. Most other IEmulation members are empty stubs or report success without
' doing anything.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Web
Imports System.Text

''' <summary>
''' Outer serializable container that holds the emulation class and the Export record type.
''' </summary>
<Serializable>
Public Class Dako

    ''' <summary>
    ''' Implements IEmulation for Dako. Only file upload and tour sending have real logic, and the
    ''' other interface members are stubs.
    ''' </summary>
    <Serializable>
    Public Class cls_Dako
        Implements IEmulation
        ''' <summary>
        ''' Full path of the debug log file. It is set only by puf_Load_EmulationConfig, so it is
        ''' Nothing until that call succeeds.
        ''' </summary>
        Dim dir_debug As String
#Region "Emulationsvariablen"
        ''' <summary>
        ''' Properties required by IEmulation. Among them, this class reads only cls_EMU,
        ''' filename_emulation, filename_debug and delayTime.
        ''' </summary>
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
#End Region


        ''' <summary>
        ''' Calls pus_New first to store the account and lists, then sets the Dako file names and a
        ''' 100 ms pause between uploads. Any exception is only written to Debug output, so the
        ''' object can be left partly initialized.
        ''' </summary>
        Public Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, applianceList)
                filename_vehicle = "TALNOTIX_EMU_Dako_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_Dako_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_Dako_Tourstatus.xml"
                filename_emulation = "TALNOTIX_EMU_Dako.xml"
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_Dako_Debug.txt"
                name = "Dako"
                delayTime = 100
            Catch ex As Exception
                Debug.Write(ex.Message & vbCrLf & vbCrLf & "================================" & vbCrLf & "Stacktrace: " & vbCrLf & ex.StackTrace)
            End Try
        End Sub

        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub

        ''' <summary>
        ''' Reports success without loading anything; the other puf_Load_* stubs further down behave
        ''' the same way.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function

        ''' <summary>
        ''' Never returns, so the caller has to run it on its own thread. Each pass lists the
        ''' top-level files of dir_to_emu and uploads them one by one, pausing delayTime before each
        ''' upload. The Finally block then sleeps Filewatcher_interval whether or not the pass
        ''' failed. Example: with 3 files, delayTime 100 and an interval of 5000, a pass spends
        ''' about 300 ms in pauses plus the upload time, then waits 5 s.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            While True
                Try
                    Try
                        Dim liFiles As New List(Of FileInfo)
                        liFiles = prs_add_Files(cls_EMU.dir_to_emu)

                        ' Logs only when files were found, so idle passes add nothing to the log.
                        If liFiles.Count > 0 Then puss_log_data(cls_EMU, "Filewatcher: Es wurden " & liFiles.Count.ToString & " Dateien gefunden.", dir_debug)

                        For Each fi As FileInfo In liFiles
                            Thread.Sleep(delayTime)
                            prs_send_file(fi)
                        Next
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                    End Try
                Finally
                    Thread.Sleep(cls_EMU.Filewatcher_interval)
                End Try
            End While
        End Sub

        ''' <summary>
        ''' Collects FileInfo objects for the files directly in the directory, without searching
        ''' subfolders. If listing fails, it logs the exception and returns Nothing.
        ''' </summary>
        Private Function prs_add_Files(directory As String) As List(Of FileInfo)
            Try
                Dim liFileInfos As New List(Of FileInfo)
                For Each sFilePath As String In My.Computer.FileSystem.GetFiles(directory, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim fi As New FileInfo(sFilePath)
                    liFileInfos.Add(fi)
                Next
                Return liFileInfos
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Uploads one file and then disposes of it. A successful upload archives or deletes the
        ''' file. A failure inside the inner Try moves the file to the error archive, or leaves it
        ''' in place to be retried on the next pass if that archive is off.
        ''' </summary>
        Private Sub prs_send_file(fi As FileInfo)
            Try
                ' Decrypts the stored password on every call and writes the plain value back into
                ' cls_EMU.FTP_Password before it is handed to the client.
                cls_EMU.FTP_Password = cls_EMU.FTPDecryptPassword


                ' Configuration is reached through its type name, so these credentials are shared
                ' by every caller of the client in the process, not just this emulation.
                IO.Swagger.Client.Configuration.Username = cls_EMU.FTP_User
                IO.Swagger.Client.Configuration.Password = cls_EMU.FTP_Password

                Dim apiInstance As New IO.Swagger.Api.UploadApi(cls_EMU.FTP_Server)
                Dim cnt As New IO.Swagger.Model.Container()
                ' The configured FTP_Port value is passed as the first argument of
                ' StoreContainer3, followed by FTP_Version and the bare file name.
                Dim testType As String = cls_EMU.FTP_Port
                Dim testName As String = fi.Name

                Try
                    ' Create a byte array of file stream length
                    Dim ImageData As Byte()

                    ' Reads the whole file into memory. If the file is gone or locked, the open
                    ' throws and the file goes down the error path.
                    Using fs As New FileStream(fi.FullName, FileMode.Open)
                        ' Prevents reading beyond end of file
                        Using reader As New BinaryReader(fs)
                            ImageData = reader.ReadBytes(reader.BaseStream.Length)
                            reader.Close()
                        End Using
                    End Using

                    Dim s = System.Convert.ToBase64String(ImageData)

                    ' Any exception from the upload skips the archive/delete step and lands in the
                    ' inner Catch.
                    Dim result As String = apiInstance.StoreContainer3(testType, cls_EMU.FTP_Version, testName, ImageData)
                    puss_log_data(cls_EMU, "StoreContainer: die Datei " & fi.Name & " wurde übertragen", dir_debug)
                    If cls_EMU.active_archiv_success_bool Then
                        ' On a name clash the file gets a date and time prefix (pusf_archive_success_path).
                        File.Move(fi.FullName, pusf_archive_success_path(cls_EMU, fi.Name))

                        puss_log_data(cls_EMU, "StoreContainer: die Datei " & fi.Name & " wurde in den Ordner " & cls_EMU.dir_archiv_success & " verschoben.", dir_debug)
                    Else
                        ' Without a success archive, an uploaded file is removed so the next pass
                        ' does not send it again.
                        File.Delete(fi.FullName)
                        puss_log_data(cls_EMU, "StoreContainer: die Datei " & fi.Name & " wurde gelöscht.", dir_debug)
                    End If
                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                    ' Finds a free name in the error archive by prefixing underscores. Example: if
                    ' "a.xml" exists the file is saved as "_a.xml", and if that also exists, as
                    ' "__a.xml".
                    If cls_EMU.active_archiv_error_bool Then
                        Dim filename = fi.Name
                        While File.Exists(Path.Combine(cls_EMU.dir_archiv_error, filename))
                            filename = "_" & filename
                        End While
                        File.Move(fi.FullName, Path.Combine(cls_EMU.dir_archiv_error, filename))
                        puss_log_data(cls_EMU, "Fehler: StoreContainer: die Datei " & fi.Name & " wurde in den Ordner " & cls_EMU.dir_archiv_error & " verschoben.", dir_debug)
                    End If

                End Try
            Catch ex As Exception
                ' Catches failures in the client setup and in the error-archive move itself. After
                ' one of those, the file stays in the input directory.
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the tour markup from one Export record, sends it to the gateway, and in the
        ''' Finally block fails, archives or deletes the source file depending on Succeed. Returns
        ''' the markup text on any normal completion, including a rejected send, and Nothing after
        ''' an exception.
        ''' </summary>
        Private Function prs_Tour_XML_Template_Create(fi As FileInfo, cls_exp As Export) As String


            Dim Succeed As Boolean = True
            Try
                Dim i As Integer = 0
                Dim header As String = Nothing, waypoint As String = Nothing, footer As String = Nothing, finishtem As String = Nothing

                puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " im Fileverzeichnis erkannt.", dir_debug)

                ' Field values go into the markup without XML escaping. Angle brackets are
                ' stripped from the record, and every "&" becomes " und " below.
                header = "<gpx><name>" & cls_exp.Dispoartikel & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@tracking-service.example</email><link>www.tracking-service.example</link></author><copyright>TaltaBex GmbH</copyright>" _
                    & "<rte><name>" & cls_exp.Dispoartikel & "</name><cmt>" _
                    & "===Neue Tour mit Nummer: " & cls_exp.Dispoartikel & Chr(13) & Chr(10) _
                    & cls_exp.Disponotiz & Chr(13) & Chr(10)
                ' The src element carries the account name, and the number and type fields mark
                ' the package as a single job.
                footer = "</cmt><src>" & user.account & "</src><number>1</number><type>job</type>"

                ' The description joins site name, street, postcode and city separated by carriage
                ' returns.
                waypoint = waypoint & "<rtept><description>" & cls_exp.Baustellenname & Chr(13) _
                    & cls_exp.Baustellenstrasse & Chr(13) _
                    & cls_exp.Baustellenplz & Chr(13) _
                    & cls_exp.Baustellenort _
                    & "</description><extensions>"

                ' Country is always written as DE, and the label repeats the four address parts
                ' separated by spaces.
                waypoint = waypoint & "<country>DE</country>" _
                    & "<label>" & cls_exp.Baustellenname & " " & cls_exp.Baustellenstrasse & " " & cls_exp.Baustellenplz & " " & cls_exp.Baustellenort & "</label>" _
                            & "<code>" & cls_exp.Baustellenplz & "</code>" _
                            & "<city>" & cls_exp.Baustellenort & "</city>" _
                            & "<street>" & cls_exp.Baustellenstrasse & "</street>" _
                        & "</extensions></rtept>"

                finishtem = "</rte><extensions><TourID>" & cls_exp.Dispoartikel & "</TourID></extensions></gpx>"
                Dim xmltext As String

                ' Parts are joined as header, footer, waypoint, finish, so the cmt element closes
                ' before the rtept is appended inside rte.
                xmltext = header & footer & waypoint & finishtem
                ' An "&" is replaced, as in the other emulations, instead of written as an
                ' entity.
                xmltext = System.Text.RegularExpressions.Regex.Replace(xmltext, "&", " und ")

                Dim result As Send = prf_Tour_Template_Send(xmltext, fi, cls_exp)

                ' A return value of -1 in the gateway reply means success. If
                ' prf_Tour_Template_Send returned Nothing, reading Return throws, and the Catch
                ' marks the file as failed.
                If result.Return = -1 Then

                    puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " wurde erfolgreich ans Gateway gesendet.", dir_debug)
                Else
                    puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " konnte nicht ans Gateway gesendet werden. Grund: " & result.reason, dir_debug, True)
                    Succeed = False
                End If

                Return xmltext
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Succeed = False
                Return Nothing
            Finally
                ' Succeed turns False when an exception was thrown or the gateway rejected the
                ' job, so the source file is then failed rather than archived or removed.
                If Not Succeed Then
                    If File.Exists(fi.FullName) Then

                        Dim fil_fail As New FileInfo(fi.FullName)
                        puss_fail_file(fil_fail, user, cls_EMU)
                    End If
                Else
                    If File.Exists(fi.FullName) Then
                        If cls_EMU.active_archiv_success_bool Then
                            ' With the success archive on, the file is copied there first. Kill
                            ' then deletes the source in both cases.
                            FileCopy(fi.FullName, pusf_archive_success_path(cls_EMU, fi.Name))
                        End If
                        Kill(fi.FullName)
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Packs the markup into a Send job for user.url_www and parses the reply. The reply is
        ''' read as "key:=value" pairs separated by semicolons. Example: "return:=-1;jobid1:=77"
        ''' sets Return to -1 and job1 to "77", and any other key is ignored. Returns Nothing if
        ''' loading, sending or parsing throws.
        ''' </summary>
        Private Function prf_Tour_Template_Send(_xmlText As String, _fi As FileInfo, cls_exp As Export) As Send
            Dim result As String
            Dim spresult() As String
            Dim inresult() As String
            Dim element As Send = New Send
            Try
                ' make a simple XmlDocument
                Dim doc As XmlDocument = New XmlDocument
                ' Loading into an XmlDocument rejects malformed text with an exception. The
                ' package then sent is the re-serialized OuterXml.
                doc.Load(New StringReader(_xmlText))


                With element

                    .module = "job"
                    .action = "save"
                    .user = user.account
                    .pwd = user.key
                    .gpxpackage = doc.OuterXml
                    ' The account's zip setting is passed on as the nozlib flag of the request.
                    .nozlib = user.zip
                    ' The order number Dispoartikel serves as both the unique id and the job name.
                    .uniqueid = cls_exp.Dispoartikel
                    .name = cls_exp.Dispoartikel
                    ' The note travels Base64-encoded from its UTF-8 bytes. Example: "Ab" gives
                    ' the bytes 41 62, which encode to "QWI=".
                    Dim originalText As String = cls_exp.Disponotiz
                    Dim bytesList As Byte() = System.Text.Encoding.UTF8.GetBytes(originalText)
                    .description = Convert.ToBase64String(bytesList)
                    .deviceid = cls_exp.GPS_Device_ID

                End With
                result = pusf_send(user.url_www, element)
                ' The reply is split at semicolons, and each part is then split at ":=" into key
                ' and value.
                spresult = result.Split(";")
                For i As Integer = 0 To spresult.Count - 1
                    inresult = Split(spresult(i), ":=")
                    If inresult(0) = "return" Then
                        element.Return = inresult(1)
                    End If
                    If inresult(0) = "reason" Then
                        element.reason = inresult(1)
                    End If
                    If inresult(0) = "jobid1" Then
                        element.job1 = inresult(1)
                    End If
                Next
                Return element
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Parses one semicolon record into an Export by field position: 0–3 customer, 4–7 site, 8
        ''' order number, 9 note. Angle brackets are removed first. A record with fewer than 10
        ''' fields makes indexing throw, and the exception is passed on to the caller. Example:
        ''' "K;S;1;O;B;BS;2;BO;4711;note" gives Dispoartikel "4711" and Disponotiz "note".
        ''' </summary>
        Private Function prf_string_to_cls_export(str As String) As Export
            Try
                Dim element As New Export

                ' A semicolon inside a field value would shift every later field by one position.
                Dim temp As String() = str.Replace("<", "").Replace(">", "").Split(";"c)

                With element
                    .Kundenname = temp(0)
                    .Kundenstrasse = temp(1)
                    .Kundenplz = temp(2)
                    .Kundenort = temp(3)
                    .Baustellenname = temp(4)
                    .Baustellenstrasse = temp(5)
                    .Baustellenplz = temp(6)
                    .Baustellenort = temp(7)
                    .Dispoartikel = temp(8)
                    .Disponotiz = temp(9)
                    ' GPS_Device_ID is taken from field 10 only when the record has more than
                    ' 10 fields. Otherwise it stays Nothing and deviceid is sent as Nothing.
                    If temp.Length > 10 Then .GPS_Device_ID = temp(10)
                End With

                Return element
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#Region "Sendedatenverarbeitung"

        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
            'Import vom Gateway
        End Sub

        ''' <summary>
        ''' Stores the caller's account and lists. The constructor runs it before anything else, so
        ''' user is set before any send.
        ''' </summary>
        Public Sub pus_New(user As Account, fileexceptions As FileExceptionList, ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Try
                Me.user = user
                fileexception = fileexceptions
                Me.Appliancelist = ApplianceList
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State

        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub
#End Region

        ''' <summary>
        ''' Replaces cls_EMU with the configuration read for this account and emulation file, and
        ''' decrypts its FTP data. Falls back to the account's debug folder when no log folder is
        ''' configured, then builds dir_debug. Returns False on any failure, and on that path
        ''' dir_debug may still be Nothing.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)
                cls_EMU.FTPDecrypt()

                If cls_EMU.dir_log Is Nothing Then cls_EMU.dir_log = user.dir_debug
                dir_debug = Path.Combine(cls_EMU.dir_log, filename_debug)

                puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug)

                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Creates every configured folder that is set but does not exist yet. CreateDirectory also
        ''' creates missing parent folders. It relies on cls_EMU already being loaded.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If .art_to_gps IsNot Nothing Then If Not Directory.Exists(.art_to_gps) Then Directory.CreateDirectory(.art_to_gps)
                    If .dir_to_gps IsNot Nothing Then If Not Directory.Exists(.dir_to_gps) Then Directory.CreateDirectory(.dir_to_gps)
                    If .dir_to_emu IsNot Nothing Then If Not Directory.Exists(.dir_to_emu) Then Directory.CreateDirectory(.dir_to_emu)
                    If .dir_db IsNot Nothing Then If Not Directory.Exists(.dir_db) Then Directory.CreateDirectory(.dir_db)
                    If .dir_log IsNot Nothing Then If Not Directory.Exists(.dir_log) Then Directory.CreateDirectory(.dir_log)
                    If .dir_archiv_success IsNot Nothing Then If Not Directory.Exists(.dir_archiv_success) Then Directory.CreateDirectory(.dir_archiv_success)
                    If .dir_archiv_error IsNot Nothing Then If Not Directory.Exists(.dir_archiv_error) Then Directory.CreateDirectory(.dir_archiv_error)
                End With
                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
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

        ''' <summary>
        ''' Returns at once when the interval is 0. Otherwise it sleeps in an endless loop without
        ''' doing any other work.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            If cls_EMU.Fmswatcher_interval = 0 Then Exit Sub

            While True
                Thread.Sleep(cls_EMU.Fmswatcher_interval)
            End While

        End Sub

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True
        End Function


        Public Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
        Public Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Public Property filename_ereignis As String Implements IEmulation.filename_ereignis
        Public Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
        Public Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
        Public Property name As String Implements IEmulation.name
        ''' <summary>
        ''' Account supplying the name, key, zip flag and gateway URL for sends, plus the fallback
        ''' log folder.
        ''' </summary>
        Public Property user As New Account Implements IEmulation.user
        Public Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        Public Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Public Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
        Public Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Public Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Public Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function
        Public Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
        Public Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
        Public Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist

        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter

        ''' <summary>
        ''' The upload takes its server, user, password, port and version from cls_EMU, not from
        ''' these properties.
        ''' </summary>
        Public Property FTP_Server As String Implements IEmulation.FTP_Server

        Public Property FTP_User As String Implements IEmulation.FTP_User

        Public Property FTP_Password As String Implements IEmulation.FTP_Password

        Public Property FTP_Port As String Implements IEmulation.FTP_Port

        Public Property FTP_Version As String Implements IEmulation.FTP_Version

    End Class
    ''' <summary>
    ''' One parsed record. Its properties follow the field order of the semicolon record, index 0
    ''' through 10.
    ''' </summary>
    <Serializable>
    Public Class Export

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
