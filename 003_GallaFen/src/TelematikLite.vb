' Watches an input directory and turns every line of every file in it into one tour, which is sent
' to a web gateway. pus_Filewatcher polls cls_EMU.dir_to_gps forever. prs_add_Files takes a
' snapshot of the files, and prs_send_file reads each file into cleaned lines.
' prf_string_to_cls_export splits each line into an Export. prs_Tour_XML_Template_Create builds a
' GPX-style job document and decides the file's fate, and prf_Tour_Template_Send posts it and
' parses the "key:=value;" reply. The constructor, puf_Load_EmulationConfig and
' puf_Load_EmulationDirectory must run before the watcher, because cls_EMU and dir_debug come from
' them. Most other IEmulation members are empty or only return True.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Web.Script.Serialization
Imports System.Xml
Imports Emulation.Dako
Imports Newtonsoft.Json

<Serializable>
Public Class TelematikLite

    <Serializable>
    Public Class cls_TelematikLite
        Implements IEmulation

        ''' <summary>
        ''' Path of the debug log, built in puf_Load_EmulationConfig from cls_EMU.dir_log and
        ''' filename_debug. It stays Nothing until that call, so earlier log calls receive Nothing
        ''' as their path.
        ''' </summary>
        Dim dir_debug As String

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

        Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
        Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Property filename_ereignis As String Implements IEmulation.filename_ereignis
        Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
        Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto


        Public Property name As String Implements IEmulation.name

        Public Property user As New Account Implements IEmulation.user

        Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask

        Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask

        Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation

        Public Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
        Public Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist
        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter
        Public Property FTP_Server As String Implements IEmulation.FTP_Server
        Public Property FTP_User As String Implements IEmulation.FTP_User
        Public Property FTP_Password As String Implements IEmulation.FTP_Password
        Public Property FTP_Port As String Implements IEmulation.FTP_Port
        Public Property FTP_Version As String Implements IEmulation.FTP_Version

        ''' <summary>
        ''' Stores the account, file exceptions and appliances through pus_New, then fixes the file
        ''' names this emulation uses. Exceptions only go to Debug output, so a failed constructor
        ''' still yields an object, possibly with some names unset.
        ''' </summary>
        Sub New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal applianceList As List(Of Appliance))
            Try
                'Initialisierung
                pus_New(user, fileexceptions, applianceList)

                'System-Directorys/Files
                filename_vehicle = "TALNOTIX_EMU_TelematikLite_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_TelematikLite_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_TelematikLite_Tourstatus.xml"


                'Config
                filename_emulation = "TALNOTIX_EMU_TelematikLite.xml"

                'Status/Objekte
                filename_orderstate = Nothing

                'Other
                filename_debug = "TALNOTIX_EMU_TelematikLite_Debug.txt"
                ' delayTime is in milliseconds and is slept before each file in prs_add_Files.
                name = "TelematikLite"
                delayTime = 100

            Catch ex As Exception
                'logging
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try

        End Sub

        'Primary - Module/Sub (Load/Create/Save/Send etc. Akteion)
        'Secondary - Function (Check, Convert etc. PARAMETER)
        'ByVal -> Arbeitsvariable exisitert nur innerhalb der Funktion
        'ByRef -> Arbeitsver. wird in Prom. bearbeitet

        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub

        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True

        End Function

        ''' <summary>
        ''' Never returns, because the Do loop has no exit. On Error Resume Next makes any error go
        ''' on with the next statement instead of ending the loop. Each pass reads dir_to_gps and
        ''' Filewatcher_interval from cls_EMU again, so puf_Load_EmulationConfig must have run
        ''' first.
        ''' </summary>
        Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher

            'Move Filesystem
            'Move files to archiv_s/f
            'Error-loging
            'sleep after directory-loop

            On Error Resume Next

            'Set the directory to search
            Do


                Call prs_add_Files(cls_EMU.dir_to_gps)

                ' Pause between passes in milliseconds. A pass of 5 files with delayTime 100 takes
                ' at least 500 ms plus this interval.
                Thread.Sleep(cls_EMU.Filewatcher_interval)

            Loop

        End Sub

        ''' <summary>
        ''' Lists only the top level of the directory and takes the whole list before sending
        ''' anything. Files that arrive during a pass wait for the next pass. A failure in one file
        ''' is logged, that file goes to the error folder if it still exists, and the loop goes on
        ''' with the rest.
        ''' </summary>
        Private Sub prs_add_Files(ByVal directory As String)
            Try

                Dim list_FileInfo As List(Of FileInfo)
                list_FileInfo = New List(Of FileInfo)

                Dim file_FileInfo As FileInfo

                For Each FileName In My.Computer.FileSystem.GetFiles(directory, FileIO.SearchOption.SearchTopLevelOnly)

                    file_FileInfo = New FileInfo(FileName)

                    list_FileInfo.Add(file_FileInfo)

                Next

                For Each fi In list_FileInfo

                    ' Runs before every file, including the first, so the delay is paid once per
                    ' file.
                    Thread.Sleep(delayTime)

                    Try
                        Call prs_send_file(fi)
                    Catch ex As Exception
                        Call puss_log_data(cls_EMU, ex, dir_debug)
                        If File.Exists(fi.FullName) Then
                            Call puss_fail_file(New FileInfo(fi.FullName), user, cls_EMU)
                        End If
                    End Try

                Next


            Catch ex As Exception

                ' Reached when listing the directory itself fails, for example when dir_to_gps is
                ' Nothing or missing. The pass then sends nothing.
                Call puss_log_data(cls_EMU, ex, dir_debug)

            End Try

        End Sub

        ''' <summary>
        ''' Reads the whole file into memory first and closes the reader before any line is sent, so
        ''' the later move or delete of the file is not blocked by this reader. Each line loses
        ''' every "&lt;" and "&gt;": "Halle &lt;3&gt;" becomes "Halle 3". Exceptions are rethrown to
        ''' prs_add_Files.
        ''' </summary>
        Private Sub prs_send_file(ByVal fi As FileInfo)

            Try

                Dim lst_inputfile As StreamReader
                lst_inputfile = New StreamReader(fi.FullName)

                Dim tmp_str As String
                tmp_str = ""

                Dim tmp_list_of_string As List(Of String)
                tmp_list_of_string = New List(Of String)

                Dim tmp_Export As New TelematikLite.Export
                Dim int_counter As Integer = 0

                Do
                    'Read stream line by line
                    tmp_str = lst_inputfile.ReadLine()

                    If tmp_str Is Nothing = False Then
                        'Cleaning 
                        tmp_list_of_string.Add(tmp_str.Replace("<", "").Replace(">", ""))
                    End If

                Loop Until tmp_str Is Nothing

                lst_inputfile.Dispose()

                ' The source file is archived and deleted only after its last non-empty line, so
                ' a later line that fails still finds the file and moves it to the error folder.
                Dim int_last As Integer = tmp_list_of_string.FindLastIndex(Function(s) s <> "")
                ' int_counter counts every line, including blank ones, so it matches the list
                ' index that FindLastIndex returns. For ["a", "", "b"], int_last is 2 and only "b"
                ' gets last_line True. If every line is empty, int_last is -1 and no call archives
                ' or deletes the file.
                For Each line In tmp_list_of_string

                    If line Is Nothing = False AndAlso line Is "" = False Then

                        ' Throws for a line with fewer than 10 fields, which ends the whole file
                        ' here. Lines already sent stay sent.
                        tmp_Export = prf_string_to_cls_export(line)

                        Call prs_Tour_XML_Template_Create(fi, tmp_Export, int_counter = int_last)

                    End If

                    ' Incremented for skipped blank lines too, which keeps the comparison with
                    ' int_last aligned.
                    int_counter += 1
                Next


            Catch ex As Exception
                Throw ex
            End Try


        End Sub

        ''' <summary>
        ''' Builds one job document for a line, sends it and then, in Finally, fails, archives or
        ''' keeps the source file. It returns the XML or Nothing, and prs_send_file ignores that
        ''' value. last_line only matters on success; a failure on any line moves the file at once.
        ''' </summary>
        Private Function prs_Tour_XML_Template_Create(ByVal fi As FileInfo, ByVal cls_exp As TelematikLite.Export, ByVal last_line As Boolean) As String

            ' Starts True and becomes False only when the send reports a result other than -1 or
            ' an exception is caught.
            Dim truth As Boolean
            truth = True


            Try

                Dim int_counter As Integer
                int_counter = 0

                'variable for xml
                Dim head_1 As String = Nothing
                Dim head_2 As String = Nothing
                Dim rte As String = Nothing
                Dim extension_head As String = Nothing

                Dim xml As String = Nothing

                'write to verarbeitung file
                Call puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " im Fileverzeichnis erkannt.", dir_debug, False)

                ' Opens the document, then the route named by Dispoartikel. The comment text holds
                ' the tour number and Disponotiz, separated by CRLF, and is closed in head_2.
                head_1 = "<gpx><name>" & cls_exp.Dispoartikel & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@tracking-gateway.example</email><link>www.tracking-gateway.example</link></author><copyright>TaltaBex GmbH</copyright><rte><name>" & cls_exp.Dispoartikel & "</name><cmt>===Neue Tour mit Nummer: " & cls_exp.Dispoartikel & vbCrLf & cls_exp.Disponotiz & vbCrLf
                ' The route source is the account name, and the route is always number 1 of type
                ' job.
                head_2 = "</cmt><src>" & user.account & "</src><number>1</number><type>job</type>"

                ' Exactly one route point, the construction-site address. The description
                ' separates its parts with CR. The label joins them with spaces: "Halle 3", "Weg
                ' 1", "12345", "Ort" gives "Halle 3 Weg 1 12345 Ort". The Kunden fields of Export
                ' are not used.
                rte = rte & "<rtept><description>" & cls_exp.Baustellenname & vbCr & cls_exp.Baustellenstrasse & vbCr & cls_exp.Baustellenplz & vbCr & cls_exp.Baustellenort & "</description><extensions>"
                rte = rte & "<country>DE</country><label>" & cls_exp.Baustellenname & " " & cls_exp.Baustellenstrasse & " " & cls_exp.Baustellenplz & " " & cls_exp.Baustellenort & "</label><code>" & cls_exp.Baustellenplz & "</code><city>" & cls_exp.Baustellenort & "</city><street>" & cls_exp.Baustellenstrasse & "</street></extensions></rtept>"
                ' Closes the route and adds the tour number once more as TourID.
                extension_head = "</rte><extensions><TourID>" & cls_exp.Dispoartikel & "</TourID></extensions></gpx>"

                xml = head_1 & head_2 & rte & extension_head
                ' Field values go into the markup unescaped, so every "&" becomes " und ", as in
                ' the other emulations. Angle brackets were stripped when the file was read.
                xml = System.Text.RegularExpressions.Regex.Replace(xml, "&", " und ")

                'send stream
                Dim ret_send As Send

                ' If this returns Nothing, reading ret_send.return below throws. The Catch then
                ' sets truth False and the file is failed.
                ret_send = prf_Tour_Template_Send(xml, fi, cls_exp)

                ' Only a reply value of -1 counts as success; any other value, including the
                ' default when no "return" key came back, is a failure.
                If ret_send.return = -1 Then
                    Call puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " wurde erfolgreich ans Gateway gesendet.", dir_debug, False)
                Else
                    Call puss_log_data(cls_EMU, "Der Auftrag mit der Nummer " & cls_exp.Dispoartikel & " konnte nicht ans Gateway gesendet werden. Grund: " & ret_send.reason, dir_debug, True)
                    truth = False
                End If

                Return xml


            Catch ex As Exception
                'write error to logfile
                Call puss_log_data(cls_EMU, ex, dir_debug)
                truth = False
                Return Nothing

            Finally

                ' truth is False when an exception occurs here or the gateway reply is not -1, so
                ' the file is then moved to the error folder.
                If truth = False Then

                    ' The file may already have been moved by an earlier failed line, so it is
                    ' checked before it is moved.
                    If File.Exists(fi.FullName) Then

                        Dim fInfo As New FileInfo(fi.FullName)
                        Call puss_fail_file(fInfo, user, cls_EMU)

                    End If

                Else

                    ' Only the file's last line archives and deletes it. A file that is already
                    ' gone, moved to the error folder by a failed earlier line, is skipped.
                    If last_line AndAlso File.Exists(fi.FullName) Then

                        'copy to archiv_s/h dir
                        If cls_EMU.active_archiv_success_bool = True Then
                            ' The copy is optional, but the Kill below runs either way, so with
                            ' archiving off a sent file is simply deleted.
                            FileCopy(fi.FullName, pusf_archive_success_path(cls_EMU, fi.Name))
                        End If

                        'delete file
                        Kill(fi.FullName)

                    End If

                End If

            End Try

        End Function

        ''' <summary>
        ''' Loading the text into an XmlDocument checks that it is well-formed before posting;
        ''' malformed markup throws and ends in Nothing. The reply is read as ";"-separated
        ''' "key:=value" pairs: "return:=-1;reason:=ok;jobid1:=7" gives return -1, reason "ok" and
        ''' job1 "7". Unknown keys and empty segments are ignored.
        ''' </summary>
        Private Function prf_Tour_Template_Send(ByVal _xmlText As String, ByVal _fi As FileInfo, ByVal cls_exp As TelematikLite.Export) As Send

            Dim ret_send As New Send

            Try

                'Send stream
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(New StringReader(_xmlText))

                'POST request
                Dim post As String

                Dim ary_post As String()

                Dim str_post_temp As String()

                With ret_send
                    .module = "job"
                    .action = "save"
                    .user = user.account
                    .pwd = user.key
                    .gpxpackage = xmlDoc.OuterXml
                    .nozlib = user.zip
                    .uniqueid = cls_exp.Dispoartikel
                    .name = cls_exp.Dispoartikel
                    ' The note travels as Base64 of its UTF-8 bytes, so "Hi" becomes "SGk=".
                    .description = Convert.ToBase64String(Encoding.UTF8.GetBytes(cls_exp.Disponotiz))
                    ' Nothing when the input line had only 10 fields.
                    .deviceid = cls_exp.GPS_Device_ID
                End With

                post = pusf_send(user.url_www, ret_send)

                ary_post = post.Split(";")

                'Auswertung
                For i = 0 To ary_post.Count - 1

                    ' A segment without ":=" splits into one element. That is harmless unless it
                    ' equals "return", "reason" or "jobid1", in which case reading index 1 throws.
                    str_post_temp = Split(ary_post(i), ":=")

                    If str_post_temp(0) = "return" Then
                        ' A non-numeric value makes CInt throw, which also ends in Nothing.
                        ret_send.return = CInt(str_post_temp(1))

                    End If

                    If str_post_temp(0) = "reason" Then
                        ret_send.reason = str_post_temp(1)

                    End If

                    If str_post_temp(0) = "jobid1" Then
                        ret_send.job1 = str_post_temp(1)

                    End If

                Next

                Return ret_send

            Catch ex As Exception

                Call puss_log_data(cls_EMU, ex, dir_debug)

                ' The caller treats Nothing as a failure through the exception it causes, so the
                ' file goes to the error folder.
                Return Nothing

            End Try

        End Function

        'Primary - Module/Sub (Load/Create/Save/Send etc. Akteion)
        'Secondary - Function (Check, Convert etc. PARAMETER)
        'ByVal -> Arbeitsvariable exisitert nur innerhalb der Funktion
        'ByRef -> Arbeitsver. wird in Prom. bearbeitet

        Private Function prf_string_to_cls_export(ByVal str As String) As TelematikLite.Export

            ' Expects ";"-separated fields. Indexes 0 to 3 are the customer, 4 to 7 the site, 8
            ' the tour number, 9 the note and 10 an optional device id.
            ' "K;S;1;O;B;W;2;P;T-100;Note;DEV7" gives Dispoartikel "T-100" and GPS_Device_ID
            ' "DEV7". Fields after index 10 are dropped, and a ";" inside the note shifts
            ' everything after it.
            Try

                Dim cls_Temp As New TelematikLite.Export

                'split returns array
                Dim ary_FromString As String()

                'seperator symbol ;
                ary_FromString = str.Split(";"c)

                ' Fewer than 10 fields makes the indexing throw. The exception rises through
                ' prs_send_file into prs_add_Files, which logs it, moves the file to the error
                ' folder if it still exists and goes on with the next file.
                With cls_Temp
                    .Kundenname = ary_FromString(0)
                    .Kundenstrasse = ary_FromString(1)
                    .Kundenplz = ary_FromString(2)
                    .Kundenort = ary_FromString(3)

                    '->ZIELANSCHRIFT
                    .Baustellenname = ary_FromString(4)
                    .Baustellenstrasse = ary_FromString(5)
                    .Baustellenplz = ary_FromString(6)
                    .Baustellenort = ary_FromString(7)

                    '->DISPO
                    .Dispoartikel = ary_FromString(8)
                    .Disponotiz = ary_FromString(9)

                    ' device id, wenn vorhanden
                    If ary_FromString.Length > 10 Then
                        .GPS_Device_ID = ary_FromString(10)
                    End If

                End With

                Return cls_Temp

            Catch ex As Exception
                Throw ex

            End Try

        End Function

        Sub pus_From_Device() Implements IEmulation.pus_From_Device

        End Sub

        ''' <summary>
        ''' Only copies the three references into the properties.
        ''' </summary>
        Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New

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

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub

        ''' <summary>
        ''' Loads cls_EMU from the config file and defaults a missing log directory to the account's
        ''' debug directory. It then derives dir_debug, which every later log call uses. On failure
        ''' it returns False and dir_debug may stay Nothing.
        ''' </summary>
        Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                'Read Xml config file
                cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)

                If cls_EMU.dir_log Is Nothing Then
                    cls_EMU.dir_log = user.dir_debug
                End If

                dir_debug = Path.Combine(cls_EMU.dir_log, filename_debug)

                'logging
                puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, False)

                Return True

            Catch ex As Exception
                'logging
                puss_log_data(cls_EMU, ex, dir_debug)

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Creates each configured directory that is set, in a fixed order, and skips those that
        ''' are Nothing. The first failure returns False and leaves the later directories uncreated.
        ''' </summary>
        Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory

            Try

                With cls_EMU
                    If .art_to_gps Is Nothing = False Then

                        If Not Directory.Exists(.art_to_gps) Then
                            Directory.CreateDirectory(.art_to_gps)
                        End If

                    End If

                    If .dir_to_gps Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_to_gps) Then
                            System.IO.Directory.CreateDirectory(.dir_to_gps)
                        End If
                    End If

                    If .dir_to_emu Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_to_emu) Then
                            System.IO.Directory.CreateDirectory(.dir_to_emu)
                        End If
                    End If

                    If .dir_db Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_db) Then
                            System.IO.Directory.CreateDirectory(.dir_db)
                        End If
                    End If

                    If .dir_log Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_log) Then
                            System.IO.Directory.CreateDirectory(.dir_log)
                        End If
                    End If

                    If .dir_archiv_success Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_archiv_success) Then
                            System.IO.Directory.CreateDirectory(.dir_archiv_success)
                        End If
                    End If

                    If .dir_archiv_error Is Nothing = False Then
                        If Not System.IO.Directory.Exists(.dir_archiv_error) Then
                            System.IO.Directory.CreateDirectory(.dir_archiv_error)
                        End If
                    End If

                End With

                'logging
                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True

            Catch ex As Exception
                'logging
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' This and the load functions after it do not read any file and always report True.
        ''' </summary>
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

        Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Return True
        End Function

        ''' <summary>
        ''' Returns at once when the interval is 0 or unset. Otherwise it loops forever doing
        ''' nothing but sleep.
        ''' </summary>
        Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus

            On Error Resume Next

            If cls_EMU.Fmswatcher_interval = Nothing OrElse cls_EMU.Fmswatcher_interval = 0 Then
                Exit Sub
            End If

            Do

                Thread.Sleep(cls_EMU.Fmswatcher_interval)

            Loop

        End Sub

        Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True

        End Function

        Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList

            Return True

        End Function

    End Class

    ''' <summary>
    ''' One parsed input line, filled only by prf_string_to_cls_export and read by the XML builder
    ''' and sender.
    ''' </summary>
    <Serializable> Public Class Export
        Public Property Kundenname As String
        Public Property Kundenstrasse As String
        Public Property Kundenplz As String
        Public Property Kundenort As String

        '->ZIELANSCHRIFT
        Public Property Baustellenname As String
        Public Property Baustellenstrasse As String
        Public Property Baustellenplz As String
        Public Property Baustellenort As String

        '->DISPO
        Public Property Dispoartikel As String
        Public Property Disponotiz As String

        Public Property GPS_Device_ID As String
    End Class

End Class
