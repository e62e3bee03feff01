' Polls a gateway for card-reader files, turns each one into a single semicolon-separated CSV
' record, writes these records into the emulation's inbound directory, and then marks the files as
' read on the gateway. cls_TachoPlus implements IEmulation, but most of its load and task members
' only return True or do nothing. The real work runs in pus_Filewatcher, which calls
' prs_get_timedata_from_gateway in an endless loop. That method fetches each file with
' prf_get_file_content, passes the whole batch to prs_save_file, and then calls
' prs_set_message_read for each file. Logging and saving depend on cls_EMU and dir_debug, which
' puf_Load_EmulationConfig fills, so it has to run first. Import derives the output file name and
' line from one read's timestamp, and Json_NFC_Content maps the JSON body of one kind of gateway
' file.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Web.Script.Serialization
Imports zlib
Imports GallaFen.GallaFen
Imports Newtonsoft.Json

Public Class TachoPlus

#Region "Klassendeklarationen"

    ''' <summary>
    ''' Emulation for the card-reader gateway; it is set up through the constructor and then driven
    ''' by the caller through the IEmulation members.
    ''' </summary>
    <Serializable()> _
    Public Class cls_TachoPlus
        Implements IEmulation

        ''' <summary>
        ''' Full path of the debug log, built by puf_Load_EmulationConfig from cls_EMU.dir_log and
        ''' filename_debug; it stays Nothing until that call has run.
        ''' </summary>
        Private dir_debug As String


#Region "Properties"
        ''' <summary>
        ''' Enthält die Informationen des Fahrzeugstatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status

        ''' <summary>
        ''' enthält den Dateinamen des Fahrzeugstatus
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_status As String Implements IEmulation.filename_status

        ''' <summary>
        ''' Häufig verwendete Methode
        ''' Enthält Parameter wie Methode um Ressourcen zu prüfen oder Aufträge zu erstellen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Appliancelist As List(Of Appliance) = New List(Of Appliance) Implements IEmulation.Appliancelist

        ''' <summary>
        ''' Enthält Parameter zur Konfiguration
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property cls_EMU As Emulation = New Emulation Implements IEmulation.cls_EMU

        ''' <summary>
        ''' Enthält den Dateinamen des Emulationstyps
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type

        ''' <summary>
        ''' Enthält Parameter, zb. zu prüfende Ordnerpfade.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type

        ''' <summary>
        ''' Enthält die Parameter der möglichen Emulationstypen
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type

        ''' <summary>
        ''' Enthält die Aufträge
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property cls_Orderlist As Orderlist = New Orderlist Implements IEmulation.cls_Orderlist

        Public Property cls_Stationlist As Stationlist = New Stationlist Implements IEmulation.cls_Stationlist

        Public Property cls_Tourlist As Tourlist = New Tourlist Implements IEmulation.cls_Tourlist

        Public Property cls_Vehiclelist As Vehiclelist = New Vehiclelist Implements IEmulation.cls_Vehiclelist

        ''' <summary>
        ''' Liste, die den Empfang von Daten überwacht
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property fileexception As FileExceptionList = New FileExceptionList Implements IEmulation.fileexception
        ''' <summary>
        ''' Dateiname der Debugdatei
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_debug As String Implements IEmulation.filename_debug

        ''' <summary>
        ''' Dateiname der Emulationseinstellungen.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_emulation As String Implements IEmulation.filename_emulation
        ''' <summary>
        ''' Dateiname der Auftragsstates
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_orderstate As String Implements IEmulation.filename_orderstate
        ''' <summary>
        ''' Dateiname der Stationsstates
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_stationstate As String Implements IEmulation.filename_stationstate
        ''' <summary>
        ''' Dateiname der Tourstates
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_tourstate As String Implements IEmulation.filename_tourstate
        ''' <summary>
        ''' Dateiname der Fahrzeuge
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_vehicle As String Implements IEmulation.filename_vehicle
        ''' <summary>
        ''' Dateiname der Fahrzeug FMS Stats
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus

        Public Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus

        Public Property filename_ereignis As String Implements IEmulation.filename_ereignis

        Public Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel

        Public Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
        ''' <summary>
        ''' Name der Emulation
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property name As String Implements IEmulation.name

        ''' <summary>
        ''' Zugangsdaten zum Leitsystem.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property user As Account = New Account Implements IEmulation.user

        ''' <summary>
        ''' Zugangsdaten zum Leitsystem.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property cls_FileEnableList As FileEnable = New FileEnable Implements IEmulation.cls_FileEnableList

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

        ''' <summary>
        ''' Warte zeit des Threads
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property delayTime As Integer Implements IEmulation.delayTime ''in ms
#End Region

        ''' <summary>
        ''' Stores the shared account, exception list and appliance list through pus_New, then fixes
        ''' the file names and name this emulation uses.
        ''' </summary>
        Public Sub New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal lstAppliance As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, lstAppliance)

                filename_vehicle = "TALNOTIX_EMU_TachoPlus_Devices.xml"

                filename_stationstate = "TALNOTIX_EMU_TachoPlus_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_TachoPlus_Tourstatus.xml"

                filename_emulation = "TALNOTIX_EMU_TachoPlus.xml"

                ' No order-state file is used here; puf_Load_OrderStateList returns True without
                ' reading anything.
                filename_orderstate = Nothing

                filename_debug = "TALNOTIX_EMU_TachoPlus_Debug.txt"

                name = "TachoPlus"

                ' Thread wait time in milliseconds, as the property's own comment states.
                delayTime = 100
            Catch ex As Exception
                ' Failures here go only to Debug output, because dir_debug and the log directory
                ' are not known before the emulation config is loaded.
                Debug.Write(ex.Message + vbNewLine + vbNewLine + "================================" + vbNewLine + "Stacktrace: " + vbNewLine + ex.StackTrace)
            End Try
        End Sub


#Region "TaskDefinitions"
        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub

        ''' <summary>
        ''' Reports success without loading anything, so callers treat the status step as done.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function
        ''' <summary>
        ''' Never returns, so it has to run on its own thread. With On Error Resume Next, an
        ''' exception rethrown by prs_get_timedata_from_gateway resumes at the Sleep, so the loop
        ''' keeps polling after a failed pass.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            On Error Resume Next
            While True
                prs_get_timedata_from_gateway()
                ' The interval comes from the loaded emulation config and is passed to
                ' Thread.Sleep, so it counts in milliseconds.
                System.Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            End While

        End Sub

#End Region


        ''' <summary>
        ''' Assigns the caller's objects by reference, so the account, exception list and appliance
        ''' list are shared with the caller, not copied.
        ''' </summary>
        Public Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal lstAppliance As List(Of Appliance)) Implements IEmulation.pus_New
            Me.user = user

            fileexception = fileexceptions

            Appliancelist = lstAppliance

        End Sub

        ''' <summary>
        ''' Loads cls_EMU through pusf_get_EmulationConfig and derives dir_debug from it. On failure
        ''' it logs and returns False, possibly with dir_debug still Nothing.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)

                ' Falls back to the account's debug directory so that Path.Combine below never
                ' receives Nothing, which would throw.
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
        ''' Creates each configured directory that is missing and skips entries that are Nothing. If
        ''' one creation throws, the error is logged and False is returned, and directories created
        ''' before it stay in place.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    ' The nested single-line If only creates the directory when the path is set
                    ' and it does not exist yet; the same pattern repeats for each directory
                    ' below.
                    If Not .art_to_gps Is Nothing Then If Not Directory.Exists(.art_to_gps) Then Directory.CreateDirectory(.art_to_gps)
                    If Not .dir_to_gps Is Nothing Then If Not Directory.Exists(.dir_to_gps) Then Directory.CreateDirectory(.dir_to_gps)
                    If Not .dir_to_emu Is Nothing Then If Not Directory.Exists(.dir_to_emu) Then Directory.CreateDirectory(.dir_to_emu)
                    If Not .dir_db Is Nothing Then If Not Directory.Exists(.dir_db) Then Directory.CreateDirectory(.dir_db)
                    If Not .dir_log Is Nothing Then If Not Directory.Exists(.dir_log) Then Directory.CreateDirectory(.dir_log)
                    If Not .dir_archiv_success Is Nothing Then If Not Directory.Exists(.dir_archiv_success) Then Directory.CreateDirectory(.dir_archiv_success)
                    If Not .dir_archiv_error Is Nothing Then If Not Directory.Exists(.dir_archiv_error) Then Directory.CreateDirectory(.dir_archiv_error)
                End With

                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)

                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The state and vehicle list loaders below all report success without reading any file.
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

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True
        End Function

        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device

        End Sub

        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
            Return
        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub

#Region "Helper"

        ''' <summary>
        ''' One polling pass. It requests the file listing in JSON format, turns each recognised
        ''' file into an Import, saves all of them, and only then marks them read on the gateway.
        ''' </summary>
        Public Sub prs_get_timedata_from_gateway()
            Try
                Dim snd As New Send
                With snd
                    .module = "talnotix"
                    .action = "list_talnotix"
                    .isread = "0"

                    .user = user.account
                    .pwd = user.key
                    .nozlib = user.zip
                    .format = "json"
                End With

                ' The reply is a plain string. It is parsed only if it contains both "[" and "{";
                ' an empty listing "[]" or any non-JSON text leaves lst empty, and the pass ends
                ' without action.
                Dim response_string As String = pusf_send(user.url_www, snd)
                Dim content As String = Nothing
                Dim lst As New List(Of JSON_Return_Filelist)
                Dim lst_local As New List(Of Import)
                Dim lst_read As New List(Of String)

                If response_string.IndexOf("[") > -1 AndAlso response_string.IndexOf("{") > -1 Then
                    lst = JSONDeserialisieren(Of List(Of JSON_Return_Filelist))(response_string, lst)
                Else
                End If

                If lst.Count > 0 Then

                    For Each json In lst

                        ' Files of this kind carry a JSON body holding the card tag and its own
                        ' timestamp. Files that match neither pattern are neither saved nor marked
                        ' read, so they appear in every later listing.
                        If pusf_check_regex_on_string("nfcjson_.*.txt.user_raw", json.filename) Then

                            Dim nfcfile As New Json_NFC_Content
                            Dim tcp_imp As New Import

                            ' Each matching file costs a second request, which fetches its body by
                            ' id.
                            content = prf_get_file_content(json.id)

                            nfcfile = JSONDeserialisieren(Of Json_NFC_Content)(content, nfcfile)

                            ' CDate parses the ts text. If it cannot be parsed, the exception
                            ' aborts the whole pass before anything is saved or marked read, so
                            ' the same files are listed again on the next poll.
                            Dim writetime = CDate(nfcfile.ts)

                            With tcp_imp
                                ' The JSON tag becomes the card number; the Import.ID getter
                                ' removes its spaces.
                                .ID = nfcfile.tag
                                .Datum_Input = writetime
                                .Terminalname = json.deviceid
                            End With

                            puss_log_data(cls_EMU, "Datei mit der Kartennummer (" + tcp_imp.ID + ") wurde vom Gateway empfangen.", dir_debug, False)

                            lst_local.Add(tcp_imp)

                            ' Each entry is marked read only after the CSV files have been written,
                            ' once the whole listing has been walked.
                            lst_read.Add(json.id)

                        ElseIf pusf_check_regex_on_string("nfc_.*.txt.user_raw", json.filename) Then
                            ' For this file kind the body itself is the card number, and the time
                            ' comes from the listing's writetime, not from the content.
                            Dim tcp_imp As New Import

                            Dim writetime = CDate(json.writetime)

                            With tcp_imp
                                .ID = prf_get_file_content(json.id)
                                .Datum_Input = writetime
                                .Terminalname = json.deviceid
                            End With

                            puss_log_data(cls_EMU, "Datei mit der Kartennummer (" + tcp_imp.ID + ") wurde vom Gateway empfangen.", dir_debug, False)

                            lst_local.Add(tcp_imp)

                            lst_read.Add(json.id)
                        End If

                    Next

                    ' The whole batch is saved before any file is marked read. If saving throws,
                    ' no file is marked and all of them are fetched again next time, so records
                    ' written before the failure are written again.
                    prs_save_file(lst_local)

                    ' Files are marked read one by one in listing order; if one call throws, the
                    ' later files stay unread.
                    For Each fileid In lst_read
                        prs_set_message_read(fileid)
                    Next

                End If

            Catch ex As Exception
                ' Passed on to the caller; in pus_Filewatcher the On Error Resume Next absorbs it.
                Throw ex
            End Try
            Return
        End Sub

        ''' <summary>
        ''' Writes each record into its own file under cls_EMU.dir_to_emu. File names have
        ''' one-second resolution, so two reads with the same timestamp, such as 08:15:30 on the
        ''' same day, both go to RFID_&lt;day&gt;_081530.CSV, and the later one replaces the
        ''' earlier.
        ''' </summary>
        Private Sub prs_save_file(ByVal lst As List(Of Import))
            Try
                For Each tach In lst

                    ' The path here is combined with dir_to_emu.
                    Dim createdFile = File.Create(Path.Combine(cls_EMU.dir_to_emu, tach.Filename))
                    ' Disposing releases the handle File.Create left open (it opens without
                    ' sharing) before the StreamWriter opens the same path; without this the open
                    ' below would fail.
                    createdFile.Dispose()

                    Dim sw As New StreamWriter(Path.Combine(cls_EMU.dir_to_emu, tach.Filename), False)
                    ' Each file holds exactly one record line, followed by a line break.
                    sw.WriteLine(tach.fileContent)
                    sw.Close()

                    puss_log_data(cls_EMU, "Datei mit der Kartennummer (" + tach.ID + ") gespeichert.", dir_debug, False)

                Next
            Catch ex As Exception
                Throw ex
            End Try
            Return
        End Sub


        ''' <summary>
        ''' Requests one file's body by its gateway id and returns the raw reply string unparsed.
        ''' Unlike the listing request, no format is set.
        ''' </summary>
        Private Function prf_get_file_content(ByVal fileid As String) As String
            Try
                Dim snd As New Send
                With snd
                    .module = "talnotix"
                    .action = "get"

                    .user = user.account
                    .pwd = user.key
                    .nozlib = user.zip

                    .dataid = fileid
                End With
                Dim contant As String = Nothing

                contant = pusf_send(user.url_www, snd)

                Return contant
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Tells the gateway, through pusf_SetReadFileFromGateway and the account's credentials,
        ''' that a file has been processed.
        ''' </summary>
        Private Sub prs_set_message_read(ByVal fileid As String)
            Try
                pusf_SetReadFileFromGateway(fileid, user)

            Catch ex As Exception
                Throw ex
            End Try
            Return
        End Sub

#End Region

        Public Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Return True
        End Function

        ''' <summary>
        ''' Returns at once when the FMS interval holds its type's default value. Otherwise it
        ''' sleeps in an endless loop without doing any work and never returns.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            If cls_EMU.Fmswatcher_interval = Nothing Then Exit Sub
            While True
                System.Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval)
            End While

        End Sub

        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True
        End Function

        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True
        End Function
    End Class

#End Region


    ''' <summary>
    ''' One card read. Datum_Input has to be set before Filename is read, because Filename is built
    ''' from _date and shows the default Date value otherwise.
    ''' </summary>
    <Serializable()> _
    Public Class Import
        Dim _date As Date
        Public ReadOnly Property Filename As String
            Get
                ' A read at 08:15:30 gives a name of the form RFID_<yyyyMMdd>_081530.CSV.
                Return String.Format("RFID_{0}_{1}.CSV", _date.ToString("yyyyMMdd"), _date.ToString("HHmmss"))
            End Get
        End Property

        Public Property ID() As String
            Get
                ' Nothing stays Nothing instead of throwing on Replace.
                If _id Is Nothing Then Return Nothing

                ' Every space is removed, so "04 A1 B2" is returned as "04A1B2".
                Return _id.Replace(" ", "")
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property
        Private _id As String

        Public Property Datum() As String
        Public Property Zeit() As String
        Public Property Terminalname() As String
        ''' <summary>
        ''' Write-only: setting it fills _date and also stores the date and time as text for the CSV
        ''' fields, in the forms dd.MM.yyyy and HH:mm:ss.
        ''' </summary>
        Public WriteOnly Property Datum_Input As Date
            Set(value As Date)
                _date = value
                Zeit = value.ToString("HH:mm:ss")
                Datum = value.ToString("dd.MM.yyyy")
            End Set
        End Property
        ''' <summary>
        ''' Builds the record as ID;Datum;Zeit;Terminalname, for example
        ''' "04A1B2;&lt;dd.MM.yyyy&gt;;08:15:30;T1" for card "04 A1 B2" read on terminal T1.
        ''' </summary>
        Public ReadOnly Property fileContent As String
            Get
                Return String.Format("{0};{1};{2};{3}", ID, Datum, Zeit, Terminalname)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Data contract for the JSON body of the nfcjson files; only tag and ts are read here, while
    ''' mode, lat and lon are mapped but not used.
    ''' </summary>
    <System.Runtime.Serialization.DataContract()>
    Public Class Json_NFC_Content
        <System.Runtime.Serialization.DataMember()>
        Public Property tag As String
        <System.Runtime.Serialization.DataMember()>
        Public Property mode As String
        <System.Runtime.Serialization.DataMember()>
        Public Property lat As String
        <System.Runtime.Serialization.DataMember()>
        Public Property lon As String
        <System.Runtime.Serialization.DataMember()>
        Public Property ts As String
    End Class


End Class
