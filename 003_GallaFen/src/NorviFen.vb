' Moves data between a watched folder of XML files and a web API reached through
' GlobalFunctions.pusf_send. A file whose mtp-com root holds a message is sent as text to a
' device, and a file holding a shipment is rebuilt as GPX text and sent as a tour. Messages listed
' for each device are written back as XML files into cls_EMU.dir_to_emu. Two endless loops,
' pus_Filewatcher and pus_From_Device, drive this work and pause by intervals taken from cls_EMU,
' so they depend on puf_Load_EmulationConfig having filled cls_EMU and dir_debug. Export and
' Import describe the XML for XmlSerializer, and prf_Deserialisieren and prs_Serialisieren swap
' the root element name between "mtp-com" and "root" on the way in and out.
Imports System.Threading
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.ServiceModel
Imports System.Windows.Forms
Imports GallaFen.TaltaBex
Imports GallaFen.JSON


''' <summary>
''' Outer container that groups the emulation class with the Export and Import XML models; it has no
''' members of its own besides these nested classes.
''' </summary>
<Serializable>
Public Class NorviFen
    ''' <summary>
    ''' Implements IEmulation for this device API. The puf_Load_ functions report failure by
    ''' returning False instead of throwing, and the two worker loops keep running after errors.
    ''' </summary>
    <Serializable>
    Public Class cls_NorviFen 'Master für Fuhrparkleiterdaten
        Implements IEmulation

        ''' <summary>
        ''' Holds the export file currently being processed. prf_message_to_device and
        ''' prf_Tour_Create replace it for each file, and prf_Tour_Send reads the receiver and the
        ''' tour number from it, so it has to be filled by prf_Tour_Create first.
        ''' </summary>
        Public cls_Export As Export = New Export

        ''' <summary>
        ''' Replaced with a new Import for each message read in prs_message_from_device; it only
        ''' matters until that message has been written to a file.
        ''' </summary>
        Public cls_Import As Import = New Import

#Region "Members"
        ''' <summary>
        ''' Full path of the log file that every puss_log_data call in this class receives; it is
        ''' built from cls_EMU.dir_log and filename_debug.
        ''' </summary>
        Dim dir_debug As String

        Dim delay_time As Integer = 100

#End Region

#Region "ISer"
        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status

        Public Property filename_status As String Implements IEmulation.filename_status

        ''' <summary>
        ''' Milliseconds that prs_Add_Files waits before each file of a pass.
        ''' </summary>
        Public Property delayTime As Integer Implements IEmulation.delayTime

        ''' <summary>
        ''' Supplies account, key, url_www and zip to every API request, and dir_debug as the
        ''' fallback log folder.
        ''' </summary>
        Public Property user As Account = New Account Implements IEmulation.user

        Public Property fileexception As FileExceptionList = New FileExceptionList Implements IEmulation.fileexception

        ''' <summary>
        ''' Its List is passed to the id translation helpers, so vehicle ids only map once
        ''' puf_Load_VehicleList has filled it.
        ''' </summary>
        Public Property cls_Vehiclelist As Vehiclelist = New Vehiclelist Implements IEmulation.cls_Vehiclelist

        Public Property cls_Stationlist As Stationlist = New Stationlist Implements IEmulation.cls_Stationlist

        Public Property cls_Tourlist As Tourlist = New Tourlist Implements IEmulation.cls_Tourlist

        Public Property cls_Orderlist As Orderlist = New Orderlist Implements IEmulation.cls_Orderlist

        ''' <summary>
        ''' Folders, poll intervals and the archive switch; puf_Load_EmulationConfig replaces this
        ''' default instance with the loaded one.
        ''' </summary>
        Public Property cls_EMU As Emulation = New Emulation Implements IEmulation.cls_EMU

        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type

        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type


        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type

        ''' <summary>
        ''' Devices polled by pus_From_Device; the id of each entry is sent as the device id of a
        ''' message list request.
        ''' </summary>
        Public Property Appliancelist As List(Of Appliance) = New List(Of Appliance) Implements IEmulation.Appliancelist

        Public Property filename_vehicle As String Implements IEmulation.filename_vehicle

        Public Property filename_orderstate As String Implements IEmulation.filename_orderstate

        Public Property filename_stationstate As String Implements IEmulation.filename_stationstate

        Public Property filename_tourstate As String Implements IEmulation.filename_tourstate

        Public Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus

        Public Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
        Public Property filename_ereignis As String Implements IEmulation.filename_ereignis

        Public Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel

        Public Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto

        Public Property filename_emulation As String Implements IEmulation.filename_emulation
        Public Property filename_debug As String Implements IEmulation.filename_debug


        Public Property name As String Implements IEmulation.name

        Public Property cls_FileEnableList As FileEnable Implements IEmulation.cls_FileEnableList

        Public Property cls_IndividualAssignTour As IndividualAssignTotal = New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour

        Public Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation

        Public Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask

        Public Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour

        Public Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation

        Public Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask

        Public Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation

        Public Property cls_UnitTranslationList As UnitTranslationList = New UnitTranslationList Implements IEmulation.cls_UnitTranslationList

        Public Property cls_FMSStatuslist As FMSStatuslist = New FMSStatuslist Implements IEmulation.cls_FMSStatuslist

        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format

        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter

        Public Property FTP_Server As String Implements IEmulation.FTP_Server

        Public Property FTP_User As String Implements IEmulation.FTP_User

        Public Property FTP_Password As String Implements IEmulation.FTP_Password

        Public Property FTP_Port As String Implements IEmulation.FTP_Port

        Public Property FTP_Version As String Implements IEmulation.FTP_Version

#End Region

#Region "New"

        ''' <summary>
        ''' Stores the shared objects through pus_New, then sets the fixed file names and the
        ''' emulation name. Any exception is only written to the debug output, so if pus_New throws,
        ''' none of the file names after it are set.
        ''' </summary>
        Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try

                pus_New(user, fileexceptions, applianceList)

                ' Read by puf_Load_VehicleList through GlobalFunctions.pusf_get_VehicleList.
                filename_vehicle = "TALNOTIX_EMU_NorviFen_Devices.xml"

                'Dateiname fĂźr Auftragsstatus 
                filename_stationstate = "TALNOTIX_EMU_NorviFen_Stationsstatus.xml"

                'Dateiname fĂźr Tourstatus
                filename_tourstate = "TALNOTIX_EMU_NorviFen_Tourstatus.xml"

                'Dateiname fĂźr EMU Config
                filename_emulation = "TALNOTIX_EMU_NorviFen.xml"

                ' No order state file is used; puf_Load_OrderStateList returns True without
                ' reading one.
                filename_orderstate = Nothing

                'Dateiname Emulationsdebug
                filename_debug = "TALNOTIX_EMU_NorviFen_Debug.xml"


                'name der Emulation
                name = "NorviFen"

            Catch ex As Exception
                Debug.Write(ex.Message + vbNewLine + vbNewLine + "================================" + vbNewLine + "Stacktrace: " + vbNewLine + ex.StackTrace)
            End Try
        End Sub
#End Region

#Region "Routinen"

        Sub pus_Status() Implements IEmulation.pus_Status '#15#16
            Try

            Catch ex As Exception

            End Try

        End Sub

        Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Keeps the three objects by reference, not as copies, so devices the caller later adds to
        ''' the list are polled by pus_From_Device on its next round.
        ''' </summary>
        Sub pus_New(user As Account, fileexceptions As FileExceptionList, ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Try
                Me.user = user


                Me.fileexception = fileexceptions
                Me.Appliancelist = ApplianceList
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Runs forever and never returns, so it needs its own thread. On Error Resume Next lets
        ''' the loop go on past a failing statement, and prs_Add_Files already catches its own
        ''' errors.
        ''' </summary>
        Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher '#3#4
            On Error Resume Next

            Do
                prs_Add_Files(cls_EMU.dir_to_gps)
                ' Example: with Filewatcher_interval 5000 the folder is scanned about every five
                ' seconds plus the time the pass itself takes; with 0 the next scan starts at
                ' once.
                Thread.Sleep(cls_EMU.Filewatcher_interval)
            Loop

        End Sub
        ''' <summary>
        ''' Runs forever like pus_Filewatcher. Each round asks the API for the messages of every
        ''' device in Appliancelist with mode "0" and the defaults newonly "1" and maxcount "1000",
        ''' then sleeps Devicewatcher_interval milliseconds.
        ''' </summary>
        Sub pus_From_Device() Implements IEmulation.pus_From_Device
            On Error Resume Next
            Do
                For i As Integer = 0 To Appliancelist.Count - 1
                    prs_message_from_device(Appliancelist(i).id, "0")
                Next
                Thread.Sleep(cls_EMU.Devicewatcher_interval)
            Loop
        End Sub

        Sub pus_Position() Implements IEmulation.pus_Position '#19

        End Sub

        Sub pus_Order_State() Implements IEmulation.pus_Order_State '#8

        End Sub
        Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList '#8

            Return True
        End Function

        ''' <summary>
        ''' Replaces cls_Stationlist with the list read from filename_stationstate. If the read
        ''' throws, the assignment does not happen, so the old list stays, and False is returned
        ''' after the error is logged.
        ''' </summary>
        Function puf_Load_StationStateList() As Boolean Implements IEmulation.puf_Load_StationStateList
            Try
                'Laden der Stationsstatus, die aus der NorviFen Oberfläche zurĂźckmeldet werden
                'also einfach in eine Datei schreiben, dann einlesen beim Start und ausgeben beim Stationsstatus
                cls_Stationlist = GlobalFunctions.pusf_get_StationStateList(user, filename_stationstate)
                GlobalFunctions.puss_log_data(user, "Stationsliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as puf_Load_StationStateList, for the tour list in filename_tourstate.
        ''' </summary>
        Function puf_Load_TourStateList() As Boolean Implements IEmulation.puf_Load_TourStateList
            Try
                'Laden der Touren, die aus der NorviFen Oberfläche zurĂźckmeldet werden
                'muss automatisch als Touren in der TALNOTIX.exe angelegt werden
                'also einfach in eine Datei schreiben, dann einlesen beim Start und ausgeben beim Tourstatus
                cls_Tourlist = GlobalFunctions.pusf_get_TourStateList(user, filename_tourstate)
                GlobalFunctions.puss_log_data(user, "Tourliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return False
            End Try
        End Function

        Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for the vehicle list in filename_vehicle; message and tour sending need
        ''' this list to translate receiver ids into device ids.
        ''' </summary>
        Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList '#2
            Try
                'Laden der Fahrzeuge       
                cls_Vehiclelist = GlobalFunctions.pusf_get_VehicleList(user, filename_vehicle)
                GlobalFunctions.puss_log_data(user, "Fahrzeugliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Replaces cls_EMU with the configuration read from filename_emulation and builds
        ''' dir_debug from it.
        ''' </summary>
        Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig '#
            Try
                cls_EMU = GlobalFunctions.pusf_get_EmulationConfig(user, filename_emulation)
                ' Without a configured log folder, the user's debug folder is used. Example:
                ' dir_log "C:\Logs" gives "C:\Logs\TALNOTIX_EMU_NorviFen_Debug.xml". The other loaders
                ' log to dir_debug, which stays Nothing until this has run.
                If cls_EMU.dir_log Is Nothing Then cls_EMU.dir_log = user.dir_debug
                ' If dir_log is still Nothing here because user.dir_debug was Nothing too,
                ' Path.Combine throws, the catch logs with the previous dir_debug, and False is
                ' returned.
                dir_debug = IO.Path.Combine(cls_EMU.dir_log, filename_debug)
                GlobalFunctions.puss_log_data(user, "Emulationseinstellungen geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Creates each configured folder that is missing, and skips any folder left as Nothing in
        ''' the configuration. Directory.CreateDirectory also creates missing parent folders. The
        ''' first failure stops the remaining folders and makes the function return False.
        ''' </summary>
        Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If Not .art_to_gps Is Nothing Then If Not IO.Directory.Exists(.art_to_gps) Then IO.Directory.CreateDirectory(.art_to_gps)
                    If Not .dir_to_gps Is Nothing Then If Not IO.Directory.Exists(.dir_to_gps) Then IO.Directory.CreateDirectory(.dir_to_gps)
                    If Not .dir_to_emu Is Nothing Then If Not IO.Directory.Exists(.dir_to_emu) Then IO.Directory.CreateDirectory(.dir_to_emu)
                    If Not .dir_db Is Nothing Then If Not IO.Directory.Exists(.dir_db) Then IO.Directory.CreateDirectory(.dir_db)
                    If Not .dir_log Is Nothing Then If Not IO.Directory.Exists(.dir_log) Then IO.Directory.CreateDirectory(.dir_log)


                    If Not .dir_archiv_success Is Nothing Then If Not IO.Directory.Exists(.dir_archiv_success) Then IO.Directory.CreateDirectory(.dir_archiv_success)
                    If Not .dir_archiv_error Is Nothing Then If Not IO.Directory.Exists(.dir_archiv_error) Then IO.Directory.CreateDirectory(.dir_archiv_error)
                End With

                GlobalFunctions.puss_log_data(user, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return False
            End Try
        End Function

        Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus

            On Error Resume Next
            ' An interval of 0 switches the query off, and nothing is logged in that case.
            If cls_EMU.Fmswatcher_interval = 0 Then Exit Sub

            If Appliancelist Is Nothing Then
                GlobalFunctions.puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. FMSStatusabfrage beendet.", dir_debug, False)
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Reads the XML file at pfad into an object of the same type as objekt; objekt only
        ''' supplies that type. The text is loaded whole, and every "mtp-com" in it becomes "root"
        ''' before it is read again from memory. Any failure, including a missing file, XML that
        ''' does not fit the class or a Nothing objekt, closes the file and returns Nothing instead
        ''' of throwing.
        ''' </summary>
        Private Function prf_Deserialisieren(pfad As String, objekt As Object) As Object

            Dim fs As FileStream = Nothing
            Try
                'sauberes Deserialiseren
                Dim typObjekt As Type = objekt.GetType()

                ' Without an XmlRoot attribute, XmlSerializer expects the root element to carry
                ' the class name, which for Export.root and Import.root is "root".
                Dim serializerCfg As XmlSerializer = New XmlSerializer(typObjekt)

                fs = New FileStream(pfad, FileMode.Open)

                Dim reader As XmlReader = XmlReader.Create(fs)

                Dim xDoc As New XmlDocument()

                xDoc.Load(reader)

                Dim change = xDoc.InnerXml

                ' The replacement works on the whole text, so an "mtp-com" inside an attribute
                ' value or message text is changed as well.
                change = change.Replace("mtp-com", "root")

                Dim encoding As New UTF8Encoding

                Dim bytes = encoding.GetBytes(change)

                Dim ms As New MemoryStream(bytes)

                Dim sr As New StreamReader(ms)

                change = sr.ReadToEnd

                ' ReadToEnd has just moved the stream to its end; without this reset the XmlReader
                ' would find no content and deserialization would fail.
                ms.Position = 0

                reader = Nothing

                reader = XmlReader.Create(ms)


                Dim objus = serializerCfg.Deserialize(reader)
                fs.Close()

                Return objus

            Catch ex As Exception
                If fs IsNot Nothing Then fs.Close()
                ' Callers then find Nothing in cls_root, and the first member access on it throws
                ' inside their own Try, which sends the file to puss_fail_file.
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Writes objekt as XML to pfad and overwrites an existing file there. Exceptions are
        ''' passed on to the caller.
        ''' </summary>
        Private Sub prs_Serialisieren(pfad As String, objekt As Object)
            Try
                Dim sb As StringBuilder = New StringBuilder()

                Dim ns As XmlSerializerNamespaces = New XmlSerializerNamespaces()
                ' An empty prefix mapped to an empty namespace stops XmlSerializer from adding the
                ' xmlns:xsi and xmlns:xsd declarations to the root element.
                ns.Add(String.Empty, String.Empty)

                ' A StringWriter reports UTF-16, so the declaration written into sb says
                ' encoding="utf-16".
                Dim Ms As IO.StringWriter = New IO.StringWriter(sb)

                Dim serializerCFG As New XmlSerializer(objekt.GetType)

                serializerCFG.Serialize(Ms, objekt, ns)

                Ms.Flush()
                Ms.Close()

                Dim change = sb.ToString

                ' This turns the class-named root element back into "mtp-com". Only the opening
                ' and closing tags of the element are replaced.
                change = change.Replace("<root", "<mtp-com").Replace("</root>", "</mtp-com>")
                ' A StreamWriter created from only a path writes UTF-8, so the declaration is
                ' changed to match the bytes on disk. The replacement is not limited to the
                ' declaration: "utf-16" anywhere in the text becomes "utf-8".
                change = change.Replace("utf-16", "utf-8")

                'Schreiben der Datei
                Dim writer As New StreamWriter(pfad)

                writer.Write(change)
                writer.Flush()
                writer.Close()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Takes a snapshot of the top-level files in _dir first and works through it afterwards,
        ''' so files that the handlers delete or move during the pass do not disturb the listing.
        ''' Each file is cleaned by pusf_replace_invalid_data, parsed, and routed by its root
        ''' content. An exception outside the per-file load ends the whole pass, and the remaining
        ''' files are picked up on the next call from pus_Filewatcher.
        ''' </summary>
        Private Sub prs_Add_Files(_dir As String)
            Try

                Dim dic_orderFiles As New Dictionary(Of String, String)

                For Each foundFile As String In My.Computer.FileSystem.GetFiles(_dir, FileIO.SearchOption.SearchTopLevelOnly) 'alle Dateien aus dem Überwachungsverzeichnis einlesen
                    Dim _file As New System.IO.FileInfo(foundFile)
                    dic_orderFiles.Add(_file.FullName, _file.Extension)
                Next

                For Each file As KeyValuePair(Of String, String) In dic_orderFiles
                    ' Example: with delayTime 200 and five files, a pass waits at least one second
                    ' before the last file is handled.
                    Thread.Sleep(delayTime)
                    Dim fileInfos As New System.IO.FileInfo(file.Key)

                    GlobalFunctions.pusf_replace_invalid_data(fileInfos)

                    Dim newXMLDoc As XmlDocument = New XmlDocument

                    Try
                        newXMLDoc.Load(fileInfos.FullName)
                    Catch ex As Exception
                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                        GlobalFunctions.puss_fail_file(fileInfos, user, cls_EMU)
                        Continue For
                    End Try

                    ' The XPath expressions are absolute, so they only match when the root element
                    ' itself is named mtp-com.
                    Dim newNode As XmlNode = newXMLDoc.DocumentElement

                    ' A file that contains neither a message nor a shipment is left in the folder
                    ' and read again on every pass. A file that fails to load is handed to
                    ' puss_fail_file, and the pass goes on with the next file.
                    If newNode.SelectSingleNode("/mtp-com/message") IsNot Nothing Then
                        ' The returned Send is not used here, because prf_message_to_device
                        ' deletes, archives or fails the file itself.
                        prf_message_to_device(fileInfos.FullName)
                    ElseIf newNode.SelectSingleNode("/mtp-com/shipment") IsNot Nothing Then
                        ' The FileInfo is passed so that prf_Tour_Create can name the archive copy
                        ' after the file.
                        prf_Tour_Create(fileInfos.FullName, fileInfos)
                    End If
                Next

            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
            End Try
        End Sub

#Region "Senden"


        ''' <summary>
        ''' Sends the text of one message file to its device and returns the request with the parsed
        ''' answer, or Nothing after an exception. The receiver is the first ";"-separated entry of
        ''' receipient, translated through cls_Vehiclelist; for receipient "L111;" the value "L111"
        ''' is translated. The text is sent both as data and, as the Base64 form of its UTF-8 bytes,
        ''' as data64. The Finally block deals with the file on every path.
        ''' </summary>
        Private Function prf_message_to_device(_path As String) As Send
            'In der Datei enthaltene Nachricht über die API an das Gerät senden

            Dim success As Boolean = True 'Flag wird gesetzt, um die Datei nach erfolgreicher Bearbeitung zu lĂśschen

            Dim pfad = _path
            cls_Export = New Export
            ' Left outside the Try because prf_Deserialisieren does not throw; a failed read
            ' leaves cls_root as Nothing, and the first use of it below throws inside the Try.
            cls_Export.cls_root = prf_Deserialisieren(pfad, cls_Export.cls_root)

            Try


                Dim ret As New Send

                With ret
                    .module = "message"
                    .action = "send"
                    .user = user.account
                    .pwd = user.key
                    .deviceid = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.cls_root.receipient.Split(";")(0), cls_Vehiclelist.List)
                    .data = cls_Export.cls_root.message.n
                    ' Example: for the text "Hi" the UTF-8 bytes are 72 and 105, and data64 is
                    ' "SGk=".
                    .data64 = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_Export.cls_root.message.n))
                    .nozlib = user.zip
                End With


                Dim result As String = GlobalFunctions.pusf_send(user.url_www, ret)

                ' For a String, VB treats "" as equal to Nothing. An empty answer therefore
                ' counts as not sent, and the file goes to puss_fail_file.
                If result <> Nothing Then

                    ' The answer is read as key:=value pairs joined by ';'. Example:
                    ' "return:=-1;reason:=;anzahl:=1" gives the parts "return:=-1", "reason:=" and
                    ' "anzahl:=1", and RemoveEmptyEntries drops the empty part that a trailing ';'
                    ' would leave.
                    Dim Return_reason = result.Split(";".ToCharArray(0, 1), System.StringSplitOptions.RemoveEmptyEntries)
                    Dim Return_valStruc() As String

                    'Return auswerten !!!
                    For i = 0 To Return_reason.Count - 1
                        ' The Split function of Visual Basic treats ":=" as one delimiter, so
                        ' "return:=-1" becomes "return" and "-1". A part without ":=" whose whole
                        ' text is one of the keys has no second element; it throws and ends in the
                        ' catch.
                        Return_valStruc = Split(Return_reason(i), ":=")
                        For j = 0 To Return_valStruc.Count - 1
                            If Return_valStruc(0) = "return" Then ret.return = CStr(Return_valStruc(1))
                            If Return_valStruc(0) = "reason" Then ret.reason = CStr(Return_valStruc(1))
                            If Return_valStruc(0) = "anzahl" Then ret.anzahl = CStr(Return_valStruc(1))
                            If Return_valStruc(0) = "template" Then ret.template = CStr(Return_valStruc(1))
                            If Return_valStruc(0) = "job1" Then ret.job1 = CStr(Return_valStruc(1))

                        Next
                    Next
                    ' In this protocol -1 means success. A rejected message is logged and the
                    ' file goes to puss_fail_file.
                    If ret.return = -1 Then
                        GlobalFunctions.puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " + cls_Export.cls_root.message.id + " wurde erfolgreich versendet.", dir_debug, False)
                    Else
                        GlobalFunctions.puss_log_data(cls_EMU, "Die Nachricht mit der Nummer " + cls_Export.cls_root.message.id + " konnte nicht versendet werden. Grund: " + ret.reason, dir_debug, False)
                        success = False
                    End If
                Else
                    success = False
                End If
                Return ret
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                success = False
                Return Nothing
            Finally
                ' Finally also runs after the Return statements, so the file is handled on every
                ' path through the Try.
                If Not success Then 'Datei verschieben, wenn sie nicht verarbeitet werden konnte
                    Try
                        Dim fileInfo As New System.IO.FileInfo(pfad)
                        GlobalFunctions.puss_fail_file(fileInfo, user, cls_EMU)
                    Catch ex As Exception
                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                    End Try
                Else 'Kopieren in den Erfolgsordner
                    Try
                        Dim fileInfo As New System.IO.FileInfo(pfad)
                        ' The copy is made only when active_archiv_success is the string "1".
                        If cls_EMU.active_archiv_success = "1" Then FileCopy(pfad, pusf_archive_success_path(cls_EMU, fileInfo.Name)) 'wird im Erfolgsordner gespeichert
                        ' If deleting fails, the error is logged and the file stays in the watched
                        ' folder, so the next pass reads and sends it again.
                        Kill(pfad) 'Datei löschen im Hauptordner
                    Catch ex As Exception
                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                    End Try

                End If
            End Try
        End Function

#End Region

#Region "Empfangen"

        ''' <summary>
        ''' Fetches the messages of one device and writes each one as a Freitext XML file into
        ''' dir_to_emu. The answer is cut by text positions: it must start with "return:=-1" and
        ''' carry the count between "anzahl:=" and "anz2:=". It must hold numbered entries id1,
        ''' daten1, ts1, gel1 and so on, with "ende:=" after the last one. Any exception, including
        ''' an answer of Nothing or a malformed entry, ends the call, so the later messages of that
        ''' answer are neither written nor marked read.
        ''' </summary>
        Private Sub prs_message_from_device(_device As String,
                                            _Mode As String,
                                            Optional _NewOnly As String = "1",
                                            Optional _MaxCount As String = "1000")    'prĂźfe ob offene Nachrichten vorhanden sind und lade diese in das TALNOTIX-Verzeichnis

            Try
                'Liest eine Nachricht von einem Gerät aus und speichert diese im TALNOTIX-Verzeichnis


                Dim ret As New Send 'alle (noch) offenen Nachrichten von dem Gerät lesen

                With ret
                    .module = "message"
                    .action = "list"
                    .user = user.account
                    .pwd = user.key
                    .deviceid = _device
                    .nozlib = user.zip
                    .mode = _Mode
                    .maxcount = _MaxCount
                    .newonly = _NewOnly

                End With


                Dim result As String = GlobalFunctions.pusf_send(user.url_www, ret)

                Dim anz, p1, p2, l As Integer
                Dim val As String = Nothing
                Dim f_handshake_from As String = "yyyyMMddTHHmmss"

                If result.StartsWith("return:=-1") Then
                    ' Example: for "return:=-1;anzahl:=2;anz2:=2;..." the text "anzahl:=" starts
                    ' at index 11, so p1 is 19. "anz2:=" starts at 21, and l = 21 - 19 - 1 = 1,
                    ' which leaves out the ';' and cuts "2".
                    p1 = result.IndexOf("anzahl:=") + 8
                    p2 = result.IndexOf("anz2:=")
                    l = p2 - p1 - 1
                    val = result.Substring(p1, l)
                    ' The implicit conversion to Integer throws for text that is not a number, and
                    ' a count of 0 skips the loop.
                    anz = val
                    For i = 1 To anz Step 1
                        ' p1 and p2 frame entry i, from "idI:=" to just before the ';' that
                        ' precedes the next "idI+1:=", or "ende:=" for the last entry; this is why
                        ' one is subtracted from the length.
                        p1 = result.IndexOf("id" + CStr(i) + ":=")
                        If i = anz Then
                            'bei der letzten Message anschließend muss entwender EOF kommen oder Ende
                            p2 = result.ToLower.IndexOf("ende:=")

                        Else
                            p2 = result.ToLower.IndexOf("id" + CStr(i + 1) + ":=")
                        End If
                        l = p2 - p1 - 1

                        val = result.Substring(p1, l)
                        val = val.Trim

                        Dim vStruc() As String

                        Dim message_id As String = Nothing
                        Dim message_data As String = Nothing
                        Dim message_ts As String = Nothing
                        Dim message_readed As String = Nothing

                        vStruc = val.Split(";")

                        ' Each part is split at ":=" and its key is compared in lower case with
                        ' the numbered names, so "ID1" matches "id1" as well. Data text that
                        ' contains a ';' is cut at that ';'.
                        For j = 0 To vStruc.Length - 1
                            With vStruc
                                Dim line() As String = Split(.ElementAt(j), ":=")
                                If line(0).ToLower = "id" + i.ToString Then message_id = line(1)
                                If line(0).ToLower = "daten" + i.ToString Then message_data = line(1)
                                If line(0).ToLower = "ts" + i.ToString Then
                                    Try
                                        message_ts = line(1)

                                    Catch ex As Exception

                                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                                    End Try


                                End If
                                If line(0).ToLower = "gel" + i.ToString Then message_readed = line(1)
                            End With

                        Next

                        'bereinigTs
                        Try
                            ' CDate parses the text with the current culture settings,
                            ' pusf_Date_to_UTC converts the date, and the result is written as
                            ' eight date digits, a literal "T" and six time digits. If any step
                            ' fails, message_ts becomes Nothing and the file name below becomes
                            ' "Freitext_" plus the device id plus "_.xml".
                            message_ts = CDate(GlobalFunctions.pusf_Date_to_UTC(CDate(message_ts))).ToString(f_handshake_from)
                        Catch ex As Exception
                            message_ts = Nothing
                            GlobalFunctions.puss_log_data(user, ex, dir_debug)
                        End Try

                        ' Decoding happens after the entry was split at ":=", so a ':' restored
                        ' here cannot be mistaken for a separator.
                        message_data = message_data.Replace("@@4@@", ":")


                        ' Keeps the text after the first "utf8", found case-insensitively.
                        ' Example: "utf8" at index 5 gives p_start 9, and the text from index 9 to
                        ' the end remains. Without "utf8", IndexOf gives -1, p_start becomes 3,
                        ' and only the first three characters are dropped.
                        Dim p_start = message_data.ToLower.IndexOf("utf8") + 4
                        Dim p_len = Len(message_data)
                        Dim p_count = p_len - p_start

                        message_data = message_data.Substring(p_start, p_count)

                        message_data = Trim(message_data)

                        ' After trimming, the first two characters are dropped, and a text shorter
                        ' than two characters throws here.
                        message_data = message_data.Substring(2, message_data.Length - 2)

                        ' Messages without an id are skipped and are not marked read.
                        If Not String.IsNullOrEmpty(message_id) Then

                            cls_Import = New Import
                            cls_Import.cls_root = New Import.root
                            cls_Import.cls_root.message = ""
                            With cls_Import.cls_root
                                .sent = message_ts
                                ' The device id is translated back to the vehicle id used on the
                                ' emulation side, with a trailing ';' in the same form that
                                ' receipient has in incoming files.
                                .sender = GlobalFunctions.pusf_Translate_VehicleID_GPS_to_EMU(_device, cls_Vehiclelist.List) + ";"
                                .receipient = ";"
                                .v = "1.3;2.4.1"
                                .message = message_data
                            End With

                            GlobalFunctions.puss_log_data(cls_EMU, "Nachricht vom Gerät (" + _device + " / " + cls_Import.cls_root.sender + ") empfangen.", dir_debug, False)

                            ' The file name uses the device id and the timestamp to the second.
                            ' If that name is already taken, the message id is appended so the
                            ' earlier file is kept.
                            prs_Serialisieren(pusf_path_with_id_if_taken(System.IO.Path.Combine(cls_EMU.dir_to_emu, "Freitext_" + _device + "_" + cls_Import.cls_root.sent + ".xml"), message_id), cls_Import.cls_root)

                            ' The message is marked read only after its file was written; if
                            ' writing throws, it stays unread and can be fetched again.
                            GlobalFunctions.pusf_message_set_read(message_id, user)

                        End If

                    Next
                End If

            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
            End Try
        End Sub

#End Region

#Region "Neue Touren"

        ''' <summary>
        ''' Turns the shipment file at _pfad into GPX text and sends it as a tour. Only shipment(0)
        ''' is used: its mc becomes the route name, tour id and unique id, and each of its stations
        ''' becomes one rtept with the address parts split out by Export.station. Returns True only
        ''' when the API answer has return -1. In the Finally block a successful file is archived if
        ''' enabled and then deleted, and any other outcome hands it to puss_fail_file.
        ''' </summary>
        Public Function prf_Tour_Create(_pfad As String, Optional _fileinfos As System.IO.FileInfo = Nothing) As Boolean
            '1. Datei einlesen
            Dim erfolgreich As Boolean
            erfolgreich = True

            Try
                ' The type comes from the shipment, not from the station, so every stop of a tour
                ' gets the same type.
                Dim type As Integer = Nothing
                Dim gpxHeader As String = Nothing
                Dim rte As String = Nothing
                Dim extension1 As String = Nothing

                cls_Export = New Export
                cls_Export.cls_root = New Export.root
                cls_Export.cls_root = prf_Deserialisieren(_pfad, cls_Export.cls_root)

                ' Translated once and written into every rtept and the closing extensions;
                ' prf_Tour_Send translates the same receiver again for the request.
                Dim NorviFen_DeviceID As String = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.cls_root.receipient.Split(";")(0), cls_Vehiclelist.List)

                gpxHeader = "<gpx>" +
                               "<name>" + cls_Export.cls_root.shipment(0).mc + "</name>" +
                               "<desc>" + "TOUR" + "</desc>" +
                               "<author>" +
                                   "<name>Example Telematics</name>" +
                                   "<email>support@telematics.example</email>" +
                                   "<link>www.telematics.example</link>" +
                               "</author>" +
                               "<copyright>Example Telematics</copyright>" +
                               "<rte>" +
                               "<name>" + cls_Export.cls_root.shipment(0).mc + "</name>" +
                               "<cmt>" + "===Neue Tour mit Nummer: " + cls_Export.cls_root.shipment(0).mc + vbCrLf + "</cmt>" +
                               "<src>" + user.account + "</src>" +
                               "<number>1</number>" +
                               "<type>tour</type>"

                For i As Integer = 0 To cls_Export.cls_root.shipment(0).station.Count - 1
                    With cls_Export.cls_root.shipment(0).station(i)
                        Try
                            ' A type that cannot be converted to Integer falls back to 0. Example:
                            ' "130" gives 130, which is not below 128, so each rtept gets a type
                            ' element with the text via; "5" or an unreadable value gives no such
                            ' element.
                            type = cls_Export.cls_root.shipment(0).type
                        Catch ex As Exception
                            type = 0
                        End Try

                        ' rte starts as Nothing, and string concatenation in Visual Basic treats
                        ' Nothing as an empty string, so the first station needs no special case.
                        rte += "<rtept>" +
                                   "<description>" + pusf_xml_cdata(.company) + " / " + pusf_xml_cdata(.street) + " " + pusf_xml_cdata(.postcode) + " " + pusf_xml_cdata(.town) + "</description>" +
                                   "<extensions>"
                        If Not type < 128 Then
                            rte += "<type>via</type>"
                        End If

                        rte += "<TourID>" + cls_Export.cls_root.shipment(0).mc + "</TourID>" +
                               "<StationID>" + pusf_xml_cdata(.nr) + "</StationID>" +
                               "<DeviceID>" + NorviFen_DeviceID + "</DeviceID>" +
                               "<Typ>" + pusf_xml_cdata(.type) + "</Typ>" +
                               "<Nummer>" + pusf_xml_cdata(.nr) + "</Nummer>" +
                               "<code>" + pusf_xml_cdata(.postcode) + "</code>" +
                               "<street>" + pusf_xml_cdata(.street) + "</street>" +
                               "<city>" + pusf_xml_cdata(.town) + "</city>" +
                               "<country>" + pusf_xml_cdata(GlobalFunctions.pusf_check_country(.country)) + "</country>" +
                               "</extensions>" +
                               "</rtept>"

                    End With
                Next


                ' The due time is the tmf_from of the first station, which Export.station has
                ' already converted into the form "YYYY-MM-DD hh:mm:00".
                extension1 = "</rte>" +
                                 "<extensions>" +
                                       "<uniqueid></uniqueid>" +
                                       "<SendposID></SendposID>" +
                                       "<duetime>" + cls_Export.cls_root.shipment(0).station(0).tmf_from + "</duetime>" +
                                       "<TourID>" + cls_Export.cls_root.shipment(0).mc + "</TourID>" +
                                       "<LadeStationID></LadeStationID>" +
                                       "<EntladeStationID></EntladeStationID>" +
                                       "<Kundenauftragsnummer></Kundenauftragsnummer>" +
                                       "<Bezeichnung>" + cls_Export.cls_root.shipment(0).mc + "</Bezeichnung>" +
                                       "<Gewicht></Gewicht>" +
                                       "<Volumen></Volumen>" +
                                       "<Lademeter></Lademeter>" +
                                       "<Stellplaetze></Stellplaetze>" +
                                       "<Ladeinfo></Ladeinfo>" +
                                       "<Lieferinfo></Lieferinfo>" +
                                       "<DeviceID>" + NorviFen_DeviceID + "</DeviceID>" +
                                 "</extensions>" +
                            "</gpx>"
                Dim sData As String = gpxHeader + rte + extension1

                ' Station values with "<" or ">" are put into CDATA by pusf_xml_cdata. Every "&"
                ' becomes " und " so that the text can be parsed as XML in prf_Tour_Send.
                sData = System.Text.RegularExpressions.Regex.Replace(sData, "&", " und ")

                ' prf_Tour_Send parses sData as XML, so text that is not well-formed makes it
                ' return Nothing.
                Dim res As Send = prf_Tour_Send(sData)

                ' A rejected tour routes the file to puss_fail_file, as does an exception. That
                ' includes prf_Tour_Send returning Nothing, because res.return then throws.
                If res.return = -1 Then
                    erfolgreich = True
                Else
                    erfolgreich = False
                End If

                Return erfolgreich

            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                erfolgreich = False
                Return False
            Finally

                If Not erfolgreich Then
                    Try
                        Dim fileInfo As New System.IO.FileInfo(_pfad)
                        GlobalFunctions.puss_fail_file(fileInfo, user, cls_EMU)
                    Catch ex As Exception
                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                    End Try
                Else
                    'Kopieren in den Erfolgsordner
                    Try
                        ' _fileinfos only provides the archive file name; prs_Add_Files always
                        ' passes it.
                        If cls_EMU.active_archiv_success = "1" Then FileCopy(_pfad, pusf_archive_success_path(cls_EMU, _fileinfos.Name)) 'wird im Erfolgsordner gespeichert
                        Kill(_pfad) 'Datei löschen im Hauptordner
                    Catch ex As Exception
                        GlobalFunctions.puss_log_data(user, ex, dir_debug)
                    End Try

                End If
            End Try

        End Function

        ''' <summary>
        ''' Parses the GPX text so that only well-formed XML is sent, and sends its OuterXml as
        ''' gpxpackage, with the tour number as uniqueid and the translated receiver as deviceid.
        ''' The answer is read as ';'-separated key:=value pairs, and the key "jobid1" is stored in
        ''' job1. Example: "return:=-1;jobid1:=42" sets return from "-1" and job1 to "42". Any
        ''' exception, including invalid XML or an answer of Nothing, is logged and returns Nothing.
        ''' </summary>
        Private Function prf_Tour_Send(_xmlText As String) As Send
            Dim ret As New Send
            Try

                Dim xml As New XmlDocument
                xml.Load(New StringReader(_xmlText))

                With ret
                    .module = "tour"
                    .action = "send"
                    .mode = "manual"
                    .user = user.account
                    .pwd = user.key
                    .deviceid = GlobalFunctions.pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.cls_root.receipient.Split(";")(0), cls_Vehiclelist.List)
                    .uniqueid = cls_Export.cls_root.shipment(0).mc
                    .gpxpackage = xml.OuterXml
                    .nozlib = user.zip
                End With

                Dim result As String = GlobalFunctions.pusf_send(user.url_www, ret)

                ' Unlike prf_message_to_device, empty parts are kept here; an empty part splits
                ' into one empty key that matches no name, so its missing second element is never
                ' read.
                Dim return_values = result.Split(";")

                For i = 0 To return_values.Count - 1
                    Dim return_valStruc() As String
                    return_valStruc = Split(return_values(i), ":=")

                    If return_valStruc(0) = "return" Then ret.return = return_valStruc(1)
                    If return_valStruc(0) = "reason" Then ret.reason = return_valStruc(1)
                    If return_valStruc(0) = "jobid1" Then ret.job1 = return_valStruc(1)

                Next
                Return ret
            Catch ex As Exception
                GlobalFunctions.puss_log_data(user, ex, dir_debug)
                Return Nothing
            End Try
        End Function


#End Region

#End Region

#Region "Overrides"
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList '#9

            Return True
        End Function

#End Region
    End Class

    ''' <summary>
    ''' XML model of the incoming files. Once prf_Deserialisieren has renamed mtp-com, the root
    ''' element maps to Export.root, and the nested classes describe its children.
    ''' </summary>
    <Serializable>
    Public Class Export
        ''' <summary>
        ''' Created with an empty root so that prf_Deserialisieren can take its type before any file
        ''' is loaded.
        ''' </summary>
        Public cls_root As root = New root
        <Serializable>
        Public Class root
            <XmlAttribute("sender")>
            Public Property sender As String

            <XmlAttribute("receipient")>
            Public Property receipient As String

            <XmlAttribute("sent")>
            Public Property sent As String

            <XmlAttribute("v")>
            Public Property v As String

            <XmlElement(GetType(driver))>
            Public Property driver As driver

            <XmlElement(GetType(cmd))>
            Public Property cmd As cmd

            ''' <summary>
            ''' XmlElement on an array maps each shipment element directly under the root, without a
            ''' wrapping element.
            ''' </summary>
            <XmlElement(GetType(shipment))>
            Public Property shipment As shipment()

            ''' <summary>
            ''' The id attribute and text of the message element are used by prf_message_to_device.
            ''' </summary>
            <XmlElement("message")>
            Public Property message As message
        End Class


        <Serializable>
        Public Class shipment

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("drv")>
            Public Property drv As String

            <XmlAttribute("vhc")>
            Public Property vhc As String

            <XmlAttribute("list")>
            Public Property list As String

            ''' <summary>
            ''' Kept as text; prf_Tour_Create converts it to a number and compares it with 128.
            ''' </summary>
            <XmlAttribute("type")>
            Public Property type As String

            <XmlAttribute("action")>
            Public Property action As String

            <XmlElement("Note")>
            Public Property note As String

            <XmlElement(GetType(station))>
            Public Property station As station()

            <XmlElement(GetType(cargo))>
            Public Property cargo As cargo()

            <XmlElement(GetType(barcodes))>
            Public Property barcodes As barcodes

            <XmlElement(GetType(state))>
            Public Property state As state()
        End Class

        <Serializable>
        Public Class state
            <XmlAttribute("val")>
            Public Property val As String

            <XmlAttribute("tmf")>
            Public Property tmf As String

            <XmlAttribute("bcs")>
            Public Property bcs As String

            <XmlElement("note")>
            Public Property note As String


            <XmlElement(GetType(data))>
            Public Property data As data()

            <XmlElement(GetType(cargo))>
            Public Property cargo As cargo()
        End Class

        ''' <summary>
        ''' A stop of a shipment. Setting m, tmf or loc, as XmlSerializer does while reading, fills
        ''' the XmlIgnore fields further down, so those derived values only exist after
        ''' deserialization or an explicit set.
        ''' </summary>
        <Serializable>
        Public Class station

            Dim _station As String

            ''' <summary>
            ''' The element text holds the address as lines separated by line feeds.
            ''' </summary>
            <XmlText()>
            Public Property m As String
                Get
                    Return _station
                End Get
                Set(value As String)
                    _station = value
                    ps_split_station()
                End Set
            End Property
            ''' <summary>
            ''' Splits the address text at line feeds after trimming line feeds from both ends. With
            ''' five lines, lines one and two are joined by a space as company, followed by street,
            ''' a "country postcode" line and town. Example: lines A, B, S, "DE 12345" and T give
            ''' company "A B", street "S", country "DE", postcode "12345" and town "T". Any other
            ''' count maps line one to company, line two to street, line three to the country and
            ''' postcode and line four to town. Carriage returns are not removed, so CRLF text keeps
            ''' a trailing CR on each part.
            ''' </summary>
            Private Sub ps_split_station()
                ' Empty text counts as Nothing here, so it sets no address parts.
                If _station <> Nothing Then
                    Dim strus() As String = _station.Trim(vbLf).Split(vbLf)
                    If strus.Count = 5 Then
                        company = strus(0)
                        company = company + " " + strus(1)
                        street = strus(2)
                        ' Only the first two space-separated parts count: "D 123 45" gives country
                        ' "D" and postcode "123". A single part becomes the postcode, and country
                        ' stays unset.
                        Dim ctr() As String = strus(3).Split(" ")
                        If ctr.Count > 1 Then
                            postcode = ctr(1)
                            country = ctr(0)
                        Else
                            postcode = ctr(0)
                        End If
                        town = strus(4)
                    Else
                        If strus.Count > -1 Then
                            company = strus(0)
                        End If
                        If strus.Count > 1 Then
                            street = strus(1)
                        End If
                        If strus.Count > 2 Then
                            Dim ctr() As String = strus(2).Split(" ")
                            If ctr.Count > 1 Then
                                postcode = ctr(1)
                                country = ctr(0)
                            Else
                                postcode = ctr(0)
                            End If
                        End If
                        If strus.Count > 3 Then
                            town = strus(3)
                        End If

                    End If
                End If

            End Sub

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("name")>
            Public Property name As String

            <XmlAttribute("type")>
            Public Property type As String

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("nr")>
            Public Property nr As String

            ''' <summary>
            ''' Raw tmf text; its setter derives tmf_from and tmf_to.
            ''' </summary>
            Dim _tmf As String

            <XmlAttribute("tmf")>
            Public Property tmf As String
                Get
                    Return _tmf
                End Get
                Set(value As String)
                    _tmf = value
                    'eigenes Sub, um Datum und Uhrzeit korrekt auszulesen
                    ps_split_time()
                End Set
            End Property

            <XmlAttribute("tel")>
            Public Property tel As String

            Dim _loc As String

            ''' <summary>
            ''' The loc value is read as "x;y". Example: "8.68;50.11" gives geox "8.68" and geoy
            ''' "50.11". A value without ';' throws inside the setter, which makes the whole
            ''' deserialization fail and prf_Deserialisieren return Nothing.
            ''' </summary>
            <XmlAttribute("loc")>
            Public Property loc As String
                Get
                    Return _loc
                End Get
                Set(value As String)
                    _loc = value
                    ps_split_location()
                End Set
            End Property

            <XmlAttribute("contact")>
            Public Property contact As String

            <XmlAttribute("email")>
            Public Property email As String

            <XmlElement("note")>
            Public Property note As String

            ''' <summary>
            ''' The derived fields are XmlIgnore, so they are never read from or written to XML
            ''' directly.
            ''' </summary>
            <XmlIgnore()>
            Public Property company As String

            <XmlIgnore()>
            Public Property street As String

            <XmlIgnore()>
            Public Property postcode As String

            <XmlIgnore()>
            Public Property town As String

            <XmlIgnore()>
            Public Property country As String

            <XmlIgnore()>
            Public Property geox As String

            <XmlIgnore()>
            Public Property geoy As String

            <XmlIgnore()>
            Public Property tmf_from As String

            <XmlIgnore()>
            Public Property tmf_to As String

            Private Sub ps_split_location()
                If _loc <> Nothing Then
                    Dim strus() As String = _loc.Split(";")

                    If strus.Count > -1 Then
                        geox = strus(0)
                        geoy = strus(1)
                    End If
                End If
            End Sub
            ''' <summary>
            ''' One part sets only tmf_from, and two parts set tmf_from and tmf_to; more parts set
            ''' neither. The getter of tmf works because the setter stores _tmf before calling this.
            ''' An empty tmf gives a single empty part, which throws in ps_convert_to_gpstime.
            ''' </summary>
            Private Sub ps_split_time()

                Dim strus() As String = tmf.Split(";")

                If strus.Count > -1 Then
                    If strus.Count = 1 Then
                        tmf_from = ps_convert_to_gpstime(strus(0))
                    ElseIf strus.Count = 2 Then
                        tmf_from = ps_convert_to_gpstime(strus(0))
                        tmf_to = ps_convert_to_gpstime(strus(1))
                    End If
                End If

            End Sub
            ''' <summary>
            ''' Expects "YYYYMMDDThhmm". Inserting at index 6 before index 4 keeps the second
            ''' position valid: "YYYYMMDD" becomes "YYYYMM-DD" and then "YYYY-MM-DD", and "hhmm"
            ''' becomes "hhmm:00" and then "hh:mm:00", which gives "YYYY-MM-DD hh:mm:00". A value
            ''' without "T" has no second part and throws.
            ''' </summary>
            Private Function ps_convert_to_gpstime(time As String) As String
                Dim strus() As String = time.Split("T")
                If strus.Count > 0 Then
                    Dim date_str As String = strus(0).Insert(6, "-").Insert(4, "-")
                    Dim time_str As String = strus(1).Insert(4, ":00").Insert(2, ":")
                    Return date_str + " " + time_str
                Else
                    Return Nothing
                End If
            End Function
        End Class

        <Serializable>
        Public Class data

            <XmlAttribute("key")>
            Public Property key As String

            <XmlAttribute("value")>
            Public Property value As String

            ''' <summary>
            ''' Element text of the data entry, read next to its key and value attributes.
            ''' </summary>
            <XmlText>
            Public l As String
        End Class

        <Serializable>
        Public Class address

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("name1")>
            Public Property name1 As String

            <XmlAttribute("name2")>
            Public Property name2 As String

            <XmlAttribute("name3")>
            Public Property name3 As String

            <XmlAttribute("street")>
            Public Property street As String

            <XmlAttribute("country")>
            Public Property country As String

            <XmlAttribute("zip")>
            Public Property zip As String

            <XmlAttribute("city")>
            Public Property city As String

        End Class

        <Serializable>
        Public Class cargo

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("from")>
            Public Property from As String

            ''' <summary>
            ''' The brackets are needed because To is a Visual Basic keyword; the XML attribute is
            ''' still named "to".
            ''' </summary>
            <XmlAttribute("to")>
            Public Property [to] As String

            <XmlElement(GetType(item))>
            Public Property item As item()
        End Class

        <Serializable>
        Public Class message
            <XmlAttribute("id")>
            Public Property id As String

            <XmlText>
            Public Property n As String
        End Class

        <Serializable>
        Public Class item

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("cnt")>
            Public Property cnt As String

            <XmlAttribute("lm")>
            Public Property lm As String

            <XmlAttribute("bcs")>
            Public Property bcs As String

            <XmlElement(GetType(data))>
            Public Property data As data()

        End Class
        <Serializable>
        Public Class barcodes
            <XmlAttribute("itm")>
            Public Property itm As String

            <XmlAttribute("cgo")>
            Public Property cgo As String

            <XmlAttribute("nve")>
            Public Property nve As String

            <XmlElement(GetType(bc))>
            Public Property bc As bc()
        End Class

        <Serializable>
        Public Class bc

            <XmlAttribute("itm")>
            Public Property itm As String

            <XmlAttribute("cgo")>
            Public Property cgo As String

            <XmlAttribute("nve")>
            Public Property nve As String

        End Class

        <Serializable>
        Public Class cmd
            ''' <summary>
            ''' The brackets are needed because Do is a Visual Basic keyword; the XML attribute is
            ''' still named "do".
            ''' </summary>
            <XmlAttribute("do")>
            Public Property [do] As String

            <XmlAttribute("param")>
            Public Property param As String

            <XmlAttribute("value")>
            Public Property value As String
        End Class

        <Serializable>
        Public Class vehicle
            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("param")>
            Public Property param As String
            <XmlAttribute("km")>
            Public Property km As String
        End Class

        <Serializable>
        Public Class driver
            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("name")>
            Public Property name As String

        End Class
    End Class

    ''' <summary>
    ''' XML model written for each message read from a device; prs_Serialisieren renames its root
    ''' element to mtp-com.
    ''' </summary>
    <Serializable>
    Public Class Import
        ''' <summary>
        ''' Not created here; prs_message_from_device sets a new root for every message.
        ''' </summary>
        Public cls_root As root

        <Serializable>
        Public Class root

            <XmlAttribute("sender")>
            Public Property sender As String

            <XmlAttribute("receipient")>
            Public Property receipient As String

            <XmlAttribute("sent")>
            Public Property sent As String

            <XmlAttribute("v")>
            Public Property v As String

            <XmlAttribute("loc")>
            Public Property loc As String

            <XmlElement(GetType(state))>
            Public Property state As state()

            <XmlElement(GetType(driver))>
            Public Property driver As driver

            <XmlElement(GetType(vehicle))>
            Public Property vehicle As vehicle


            <XmlElement(GetType(track))>
            Public Property track As track

            ''' <summary>
            ''' Plain text element that receives the decoded message text.
            ''' </summary>
            <XmlElement("message")>
            Public Property message As String

        End Class

        <Serializable>
        Public Class shipment

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("action")>
            Public Property action As String

            <XmlElement(GetType(state))>
            Public Property state As state()

            <XmlElement(GetType(station))>
            Public Property station As station()

            <XmlElement(GetType(cargo))>
            Public Property cargo As cargo()

        End Class

        <Serializable>
        Public Class station

            ''' <summary>
            ''' Unlike Export.station, the text is kept as one string and is not split into address
            ''' parts.
            ''' </summary>
            <XmlText>
            Public Property p As String

            <XmlAttribute("type")>
            Public Property type As String

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("nr")>
            Public Property nr As String

            <XmlAttribute("tmf")>
            Public Property tmf As String

            <XmlAttribute("tel")>
            Public Property tel As String

            <XmlAttribute("loc")>
            Public Property loc As String

            <XmlAttribute("contact")>
            Public Property contact As String

            <XmlAttribute("email")>
            Public Property email As String

            <XmlElement("note")>
            Public Property note As String

        End Class

        <Serializable>
        Public Class state

            <XmlAttribute("val")>
            Public Property val As String

            <XmlAttribute("tmf")>
            Public Property tmf As String

            <XmlAttribute("bcs")>
            Public Property bcs As String

            <XmlElement("note")>
            Public Property note As String

            <XmlElement(GetType(data))>
            Public Property data As data()

            <XmlElement(GetType(cargo))>
            Public Property cargo As cargo()

        End Class


        <Serializable>
        Public Class data

            <XmlAttribute("key")>
            Public Property key As String

            <XmlAttribute("value")>
            Public Property value As String

            <XmlAttribute("tm")>
            Public Property tm As String

            <XmlAttribute("cost")>
            Public Property cost As String

            <XmlAttribute("currency")>
            Public Property currency As String
        End Class


        <Serializable>
        Public Class cargo

            <XmlAttribute("edit")>
            Public Property edit As String

            <XmlAttribute("tm")>
            Public Property tm As String

            <XmlElement(GetType(item))>
            Public Property item As item()

        End Class

        <Serializable>
        Public Class item

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("cnt")>
            Public Property cnt As String

            <XmlAttribute("vp")>
            Public Property vp As String

            <XmlAttribute("lm")>
            Public Property lm As String

            <XmlAttribute("bcs")>
            Public Property bcs As String

            <XmlAttribute("desc")>
            Public Property desc As String

            <XmlAttribute("kg")>
            Public Property kg As String

            <XmlElement(GetType(data))>
            Public Property data As data()
        End Class

        <Serializable>
        Public Class vehicle
            '<VEHICLE mc="L111" km="0">
            '  <DATA key="unitstate"  value="tanken" tm="2022-03-01T18:14:09.344" />
            '</VEHICLE>

            <XmlAttribute("mc")>
            Public Property mc As String

            <XmlAttribute("km")>
            Public Property km As String

            ''' <summary>
            ''' Only one data element is mapped for each vehicle, as in the example above.
            ''' </summary>
            <XmlElement(GetType(data))>
            Public Property data As data
        End Class

        <Serializable>
        Public Class driver
            <XmlAttribute("mc")>
            Public Property mc As String
        End Class

        <Serializable>
        Public Class track

            <XmlAttribute("id")>
            Public Property id As String

            <XmlAttribute("drv")>
            Public Property drv As String

            <XmlAttribute("vhc")>
            Public Property vhc As String

            <XmlAttribute("shp")>
            Public Property shp As String

            <XmlElement(GetType(trkseg))>
            Public Property trkseg As trkseg()
        End Class


        <Serializable>
        Public Class trkseg ' die einzelnen Wegpunkte

            ''' <summary>
            ''' XmlIgnore, so positions is never filled from XML or written to it; the segment text
            ''' itself is kept in q.
            ''' </summary>
            <XmlIgnore()>
            Public Property positions As position

            <XmlText()>
            Public Property q As String

            <XmlAttribute("tf")>
            Public Property tf As String

            <XmlAttribute("shps")>
            Public Property shps As String

            <XmlAttribute("drvstate")>
            Public Property drvstate As String

            <XmlAttribute("vhcstate")>
            Public Property vhcstate As String

            <XmlAttribute("vhckm")>
            Public Property vhckm As String

            <XmlAttribute("vhctraile")>
            Public Property vhctraile As String

            <XmlAttribute("dist")>
            Public Property dist As String

            <XmlAttribute("from")>
            Public Property from As String

            ''' <summary>
            ''' The brackets are needed because To is a Visual Basic keyword; the attribute is still
            ''' named "to".
            ''' </summary>
            <XmlAttribute("to")>
            Public Property [to] As String


        End Class

        <Serializable>
        Public Class position



            Private _position_str As String
            Public Property position_str() As String
                Get
                    Return _position_str
                End Get
                Set(ByVal value As String)
                    _position_str = value
                End Set
            End Property
            Public Property lon As String
            Public Property lat As String
            Public Property time As String
            Public Property kmh As String
            Public Property handling As String
            Public Property quality As String
            Public Property status As String
            Public Property sats As String
            Public Property alt As String

            Private Sub split_pos_string(value As String)
                Try

                    Dim stru_Pos() As String = value.Split(";")
                    If stru_Pos IsNot Nothing Then
                        lon = stru_Pos(0).Trim("{").Trim("}")
                        lat = stru_Pos(1).Trim("{").Trim("}")
                        time = stru_Pos(2).Trim("{").Trim("}")

                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Sub

        End Class

    End Class
End Class
