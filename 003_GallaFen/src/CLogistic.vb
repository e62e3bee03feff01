' Connects an exchange directory of XML files with a vehicle gateway reached through the pusf_
' helper functions. The constructor and the puf_Load_ methods fill the shared state: cls_EMU for
' directories, intervals and archive switches, dir_debug, and the vehicle, tour, station and FMS
' lists used for translations. The pus_ methods then run as polling loops. Files found in
' dir_to_gps are deserialized into Export and turned into gateway requests. Messages, positions,
' status changes, FMS values and driver time balances read from the gateway are written as Import
' objects to .imp files in dir_to_emu.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
''' <summary>
''' Holds the emulation class together with the two document shapes. Export is what arrives in
''' dir_to_gps, and Import is what is written to dir_to_emu.
''' </summary>
<Serializable()> Public Class CLogistic
    ''' <summary>
    ''' Holds one emulation's configuration and polling logic. The code relies on an order of calls:
    ''' the constructor, then puf_Load_EmulationConfig (which sets cls_EMU and dir_debug, both read
    ''' everywhere else), then puf_Load_EmulationDirectory and the list loaders, and only then the
    ''' pus_ loops. Several of those loops run forever.
    ''' </summary>
    <Serializable()> Public Class cls_CLogistic
        Implements IEmulation
        Private Const dateFormat = "yyyy-MM-ddTHH:mm:ss"
        ''' <summary>
        ''' Scratch export object. prs_tour_create and prs_message_to_device replace it with each
        ''' file they deserialize. prf_tour_send reads the tour's FahrzeugID and TourID from it, so
        ''' it must still hold the tour being sent when that function runs.
        ''' </summary>
        Public cls_Export As New Export
        ''' <summary>
        ''' Scratch import object. Each producer here assigns a fresh Import, sets one member and
        ''' serializes it. prs_get_FMSStatus builds its files in a local variable instead.
        ''' </summary>
        Public cls_Import As New Import
        ''' <summary>
        ''' Full path of the debug log, built by puf_Load_EmulationConfig from dir_log and
        ''' filename_debug. Until that method succeeds it is Nothing, and every logging call
        ''' receives Nothing.
        ''' </summary>
        Private dir_debug As String = Nothing

        ''' <summary>
        ''' Milliseconds that prs_add_Files sleeps before each file; the constructor sets it to 100.
        ''' XmlIgnore keeps it out of XML serialization.
        ''' </summary>
        <XmlIgnore()> Public Property delayTime As Integer Implements IEmulation.delayTime

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        ''' <summary>
        ''' The constructor does not set this name. puf_Load_Status passes on whatever value has
        ''' been assigned to it by then.
        ''' </summary>
        Public Property filename_status As String Implements IEmulation.filename_status
        Public Property fileexception As New FileExceptionList Implements IEmulation.fileexception
        Public Property user As New Account Implements IEmulation.user
        Public Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Public Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Public Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        Public Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
        Public Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type

        Public Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Public Property Appliancelist As New List(Of Appliance) Implements IEmulation.Appliancelist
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
        Public Property name As String Implements IEmulation.name
        Public Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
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

        ''' <summary>
        ''' Stores the shared objects through pus_New, then fixes the file names the loaders use and
        ''' the 100 ms file delay. An exception is written only to the debug output. If pus_New
        ''' throws, the file names and name stay unset, yet the instance is still constructed.
        ''' </summary>
        Public Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try
                pus_New(user, fileexceptions, applianceList)
                filename_vehicle = "TALNOTIX_EMU_CLogistic_Devices.xml"
                filename_stationstate = "TALNOTIX_EMU_CLogistic_Stationsstatus.xml"
                filename_tourstate = "TALNOTIX_EMU_CLogistic_Tourstatus.xml"
                filename_fmsstatus = "TALNOTIX_EMU_CLogistic_FMSStatus.xml"
                filename_emulation = "TALNOTIX_EMU_CLogistic.xml"
                ' Stays Nothing. puf_Load_OrderStateList reads no file and only returns True.
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_CLogistic_Debug.xml"

                name = "CLogistic"
                delayTime = 100
            Catch ex As Exception
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try

        End Sub


        ''' <summary>
        ''' Replaces cls_Status with the list read from filename_status. If the read throws, the
        ''' assignment never happens and the old value stays; the error is logged and False is
        ''' returned. The other puf_Load_ list loaders follow this same pattern.
        ''' </summary>
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Try
                cls_Status = pusf_get_Status(user, filename_status)
                puss_log_data(cls_EMU, "Status-Liste geladen.", dir_debug, False)

                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Numbers weekdays from Monday as 1 through Saturday as 6. Sunday falls to Case Else and
        ''' gets 7, whereas DayOfWeek gives Sunday 0. Wednesday, for example, returns 3.
        ''' </summary>
        Private Function GetDayCountFromMonday(ByVal dow As DayOfWeek) As Integer
            Select Case dow
                Case DayOfWeek.Monday
                    Return 1
                Case DayOfWeek.Tuesday
                    Return 2
                Case DayOfWeek.Wednesday
                    Return 3
                Case DayOfWeek.Thursday
                    Return 4
                Case DayOfWeek.Friday
                    Return 5
                Case DayOfWeek.Saturday
                    Return 6
                Case Else
                    Return 7
            End Select
        End Function

        ''' <summary>
        ''' Endless loop with two jobs. Once per interval it writes one driver time balance file per
        ''' appliance, and once a day it deletes all gateway jobs of the appliances. The inner Try
        ''' swallows errors of the balance pass, and the outer Try swallows those of the deletion
        ''' and the sleep. Only the Exit While for an Appliancelist of Nothing ends the loop, and
        ''' that also stops the daily deletion.
        ''' </summary>
        Public Sub pus_Status() Implements IEmulation.pus_Status
            ' Armed flag for the daily job deletion. Starting True lets the deletion run on the
            ' first pass if the loop starts inside the configured hour.
            Dim AutomaticJobDeleted As Boolean = True

            While True

                Try
                    Try

                        ' A Status_interval of 0 skips the balances entirely. The deletion check
                        ' below still runs, and the loop then sleeps the fixed 15 minutes.
                        If cls_EMU.Status_interval = 0 Then
                        Else

                            If Appliancelist IsNot Nothing Then


                                For i As Integer = 0 To Appliancelist.Count - 1
                                    Dim aktuelleWochentagNr = GetDayCountFromMonday(Now.DayOfWeek)
                                    Dim einsatzzeitArbeitszeit As Integer = 0
                                    Dim einsatzzeitRuhezeit As Integer = 0
                                    Dim einsatzzeitLenkzeit As Integer = 0
                                    Dim einsatzzeitPausenzeit As Integer = 0
                                    Dim timesheet As JsonGpsReturnClass.JSON_Return.Timesheet
                                    Dim SumRestTotal As Integer = 0
                                    Dim SumWorkTotal As Integer = 0
                                    Dim SumDriveTotal As Integer = 0
                                    Dim SumPauseTotal As Integer = 0
                                    Dim SumRestToday As Integer = 0
                                    Dim SumWorkToday As Integer = 0
                                    Dim SumDriveToday As Integer = 0
                                    Dim SumPauseToday As Integer = 0


                                    ' An appliance whose timesheet call fails or returns nothing gets no
                                    ' balance file; the others still get theirs.
                                    Try
                                        timesheet = pusf_get_timesheet(user, Nothing, Nothing, Appliancelist.Item(i).id(), "fms")
                                    Catch ex As Exception
                                        timesheet = Nothing
                                        puss_log_data(cls_EMU, ex, dir_debug)
                                    End Try
                                    If timesheet Is Nothing Then Continue For
                                    ' Today's four values come from the detail whose date is
                                    ' today; a later such detail overwrites an earlier one. The
                                    ' totals add every detail. A date that CDate cannot parse is
                                    ' ignored for today's values but still counted in the totals,
                                    ' because the sums come after the inner Try.
                                    For Each timedetail As JsonGpsReturnClass.JSON_Return.TimesheetDetail In timesheet.TimesheetDetail
                                        Try
                                            If Today = CDate(timedetail.Date).Date Then
                                                SumDriveToday = timedetail.Drive
                                                SumWorkToday = timedetail.Work
                                                SumRestToday = timedetail.Rest
                                                SumPauseToday = timedetail.Pause
                                            End If

                                        Catch ex As Exception

                                        End Try

                                        SumDriveTotal += timedetail.Drive
                                        SumWorkTotal += timedetail.Work
                                        SumRestTotal += timedetail.Rest
                                        SumPauseTotal += timedetail.Pause
                                    Next

                                    ' Each balance is a fixed limit minus what was used, times 60.
                                    ' With 120 driven today, available today is (540 - 120) * 60 =
                                    ' 25200. With 120 driven, 30 pause and 60 work, unavailable
                                    ' today is (900 - 210) * 60 = 41400. Usage beyond a limit
                                    ' gives a negative value, which is written as is.
                                    Dim onDutyAvailableToday As Integer = (540 - SumDriveToday) * 60
                                    Dim onDutyUnavailableToday As Integer = (900 - SumDriveToday - SumPauseToday - SumWorkToday) * 60
                                    ' The limits 2700 and 3600 are compared with the sums over all
                                    ' details the timesheet returned, whatever range of days those
                                    ' cover.
                                    Dim onDutyAvailableTotal As Integer = (2700 - SumDriveTotal) * 60
                                    Dim onDutyUnavailableTotal As Integer = (3600 - SumDriveTotal - SumPauseTotal - SumWorkTotal) * 60

                                    ' A new Import is made per appliance, so every balance file
                                    ' holds only that appliance's Fahrerzeitkonto.
                                    cls_Import = New Import
                                    cls_Import.Fahrerzeitkonto = New Import.cls_Fahrerzeitkonto
                                    cls_Import.Fahrerzeitkonto.Werte = New List(Of Import.Element)


                                    Dim appliance As String = Appliancelist.Item(i).id()

                                    With cls_Import.Fahrerzeitkonto
                                        .KontoID = 0
                                        ' The appliance's gateway id is mapped to the emulation's
                                        ' vehicle id through cls_Vehiclelist. Account id, driver
                                        ' id and card number are written as fixed zeros.
                                        .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(appliance, cls_Vehiclelist.List)

                                        .FahrerID = "0"
                                        .Fahrerkartennummer = "0"
                                        .Zeitstempel_Server = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss")
                                        Dim item As New Import.Element
                                        With item
                                            ' Typ 1 to 4 mark the four balances in this order:
                                            ' available today, unavailable today, available total,
                                            ' unavailable total.
                                            .Typ = 1
                                            .Wert = onDutyAvailableToday
                                        End With
                                        cls_Import.Fahrerzeitkonto.Werte.Add(item)
                                        item = New Import.Element
                                        With item
                                            .Typ = 2
                                            .Wert = onDutyUnavailableToday
                                        End With
                                        cls_Import.Fahrerzeitkonto.Werte.Add(item)
                                        item = New Import.Element
                                        With item
                                            .Typ = 3
                                            .Wert = onDutyAvailableTotal
                                        End With
                                        cls_Import.Fahrerzeitkonto.Werte.Add(item)
                                        item = New Import.Element
                                        With item
                                            .Typ = 4
                                            .Wert = onDutyUnavailableTotal
                                        End With
                                        cls_Import.Fahrerzeitkonto.Werte.Add(item)
                                    End With

                                    ' The name is the appliance id plus date and time to the
                                    ' second. Only the base name goes through
                                    ' pusf_replace_invalid_characters_filename; ".imp" is appended
                                    ' afterwards, so the extension is not passed through it. Two
                                    ' passes for one appliance within the same second produce the
                                    ' same name.
                                    Dim f_name_fahrerzeitkonto As String = "Fahrerzeitkonto" & Appliancelist.Item(i).id() & "_" & Date.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss")
                                    f_name_fahrerzeitkonto = pusf_replace_invalid_characters_filename(f_name_fahrerzeitkonto) & ".imp"
                                    pusf_default_Serialisieren(Path.Combine(cls_EMU.dir_to_emu, f_name_fahrerzeitkonto), cls_Import)
                                Next

                            Else
                                puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. Standard Statusabfrage beendet.", dir_debug, False)
                                Exit While
                            End If

                        End If

                    Catch ex As Exception

                    End Try

                    ' The daily deletion is rearmed outside the configured hour and disarmed
                    ' once it has run, so it runs once per day at that hour, also at hour 0.
                    If Hour(Now) <> cls_EMU.AutomaticJobDeleteTime Then
                        AutomaticJobDeleted = True
                    End If
                    ' Runs only when the hour matches, the option is on and the flag is armed. The
                    ' flag is cleared afterwards even when Appliancelist is Nothing and no
                    ' deletion was sent.
                    If Hour(Now) = cls_EMU.AutomaticJobDeleteTime AndAlso cls_EMU.AutomaticJobDelete = True AndAlso AutomaticJobDeleted Then
                        If Appliancelist IsNot Nothing Then
                            ' Joins all appliance ids into one comma list, so three appliances
                            ' give "id1,id2,id3". The list is handed to pusf_Job_delete_all in a
                            ' single call.
                            Dim ApplianceString As String = ""
                            For i As Integer = 0 To Appliancelist.Count - 1
                                If i = 0 Then
                                    ApplianceString = Appliancelist(i).id
                                Else
                                    ApplianceString = ApplianceString & "," & Appliancelist(i).id
                                End If
                            Next
                            pusf_Job_delete_all(user, ApplianceString)
                        End If
                        AutomaticJobDeleted = False
                    End If

                    ' Status_interval counts minutes. A value of 15 gives 15 * 60 * 1000 = 900000
                    ' ms, the same as the fixed sleep used when it is 0.
                    If cls_EMU.Status_interval = 0 Then
                        System.Threading.Thread.Sleep(900000) '15 Minuten
                    Else
                        System.Threading.Thread.Sleep(cls_EMU.Status_interval * 60 * 1000)
                    End If
                Catch ex As Exception

                End Try
            End While
        End Sub

        ''' <summary>
        ''' Moves a date back to the most recent given weekday and keeps its time of day; a date
        ''' already on that weekday comes back unchanged. Adding 7 before Mod 7 keeps the difference
        ''' non-negative. Thursday (4) aligned to Monday (1) gives (4 + 7 - 1) Mod 7 = 3 days back;
        ''' Sunday (0) aligned to Monday gives 6 days back.
        ''' </summary>
        Private Function AlignDate(ByVal dt As Date, ByVal alignTo As DayOfWeek) As Date
            Dim difference As Integer = dt.DayOfWeek + 7 - alignTo
            difference = difference Mod 7
            Return dt.AddDays(-1 * difference)
        End Function


        ''' <summary>
        ''' applianceList is a List, so only the reference is stored. Later changes made through the
        ''' caller's list are seen by the loops, which read Appliancelist on every pass.
        ''' </summary>
        Public Sub pus_New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance)) Implements IEmulation.pus_New
            Try
                Me.user = user
                Me.fileexception = fileexceptions
                Me.Appliancelist = applianceList
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Polls dir_to_gps forever, sleeping Filewatcher_interval between passes. prs_add_Files
        ''' catches its own errors, and On Error Resume Next carries the loop past any other failing
        ''' statement.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            On Error Resume Next
            While True
                prs_add_Files(cls_EMU.dir_to_gps)
                System.Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            End While
        End Sub

        ''' <summary>
        ''' Each pass asks every appliance for new messages (Mode "0", NewOnly "1", at most 1000),
        ''' then sleeps Devicewatcher_interval. An Appliancelist of Nothing is logged and ends the
        ''' loop for good.
        ''' </summary>
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
            On Error Resume Next
            While True
                Dim MaxCount As String = "1000"
                If Appliancelist IsNot Nothing Then

                    For i As Integer = 0 To Appliancelist.Count - 1
                        prs_message_from_device(Appliancelist.Item(i).id, "0", "1", MaxCount)
                    Next


                Else
                    puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. Nachrichtenabfrage beendet.", dir_debug, False)
                    Exit While
                End If
                System.Threading.Thread.Sleep(cls_EMU.Devicewatcher_interval)
            End While
        End Sub

        ''' <summary>
        ''' Returns at once with a log entry when there is no appliance list. Otherwise it hands
        ''' over to prs_position, which loops forever, so this call does not return.
        ''' </summary>
        Public Sub pus_Position() Implements IEmulation.pus_Position


            If Appliancelist IsNot Nothing Then
                prs_position()
            Else
                puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. Positionsabfrage beendet.", dir_debug, False)
            End If

        End Sub

        ''' <summary>
        ''' Polls status changes forever, Statewatcher_interval apart. On Error Resume Next keeps a
        ''' failing statement from ending the loop.
        ''' </summary>
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
            On Error Resume Next
            While True
                prs_get_orderstate()
                System.Threading.Thread.Sleep(cls_EMU.Statewatcher_interval)
            End While
        End Sub

        ''' <summary>
        ''' Returns True without reading any order state file.
        ''' </summary>
        Public Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList
            Return True

        End Function

        ''' <summary>
        ''' A Fmswatcher_interval of 0 turns FMS polling off, and with no appliance list only a log
        ''' entry is written. Otherwise prs_get_FMSStatus runs its endless loop, so this method does
        ''' not return.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            If cls_EMU.Fmswatcher_interval = 0 Then
                Exit Sub
            Else
                If Appliancelist IsNot Nothing Then
                    prs_get_FMSStatus()
                Else
                    puss_log_data(cls_EMU, "Es wurden keine Geräte gefunden. FMSStatusabfrage beendet.", dir_debug, False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' cls_Stationlist maps the gateway's status names to station status numbers in
        ''' prs_get_orderstate.
        ''' </summary>
        Public Function puf_Load_StationStateList() As Boolean Implements IEmulation.puf_Load_StationStateList
            Try
                cls_Stationlist = pusf_get_StationStateList(user, filename_stationstate)
                puss_log_data(cls_EMU, "Stationsliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' cls_Tourlist maps the gateway's status names to tour status numbers in
        ''' prs_get_orderstate.
        ''' </summary>
        Public Function puf_Load_TourStateList() As Boolean Implements IEmulation.puf_Load_TourStateList
            Try
                cls_Tourlist = pusf_get_TourStateList(user, filename_tourstate)
                puss_log_data(cls_EMU, "Tourliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' cls_FMSStatuslist supplies the TaltaBex keys sent to the gateway in prs_get_FMSStatus.
        ''' It also translates each returned key back into an element type.
        ''' </summary>
        Public Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
            Try
                cls_FMSStatuslist = pusf_get_FMSStatusList(user, filename_fmsstatus)
                puss_log_data(cls_EMU, "FMS-Liste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' cls_Vehiclelist maps vehicle ids in both directions: emulation to gateway for tours, and
        ''' gateway to emulation for every .imp file written.
        ''' </summary>
        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Try
                cls_Vehiclelist = pusf_get_VehicleList(user, filename_vehicle)
                puss_log_data(cls_EMU, "Fahrzeugliste geladen.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Loads cls_EMU and derives dir_debug from it. A missing dir_log falls back to the
        ''' account's debug directory. If both are Nothing, Path.Combine throws: the method returns
        ''' False and dir_debug keeps its old value, while cls_EMU already holds the new
        ''' configuration.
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
        ''' Creates every configured directory that does not exist yet and skips settings that are
        ''' Nothing. Directory.CreateDirectory also creates missing parent folders. The method needs
        ''' cls_EMU from puf_Load_EmulationConfig; otherwise it reads the Emulation created with the
        ''' field.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory

            Try
                With cls_EMU
                    If .art_to_gps IsNot Nothing AndAlso Not Directory.Exists(.art_to_gps) Then
                        Directory.CreateDirectory(.art_to_gps)
                    End If

                    If .dir_to_gps IsNot Nothing AndAlso Not Directory.Exists(.dir_to_gps) Then
                        Directory.CreateDirectory(.dir_to_gps)
                    End If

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

                puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Makes one pass over the top level of the export directory. It lists the files first,
        ''' then for each file waits delayTime, cleans it with pusf_replace_invalid_data_utf_8,
        ''' parses it and dispatches on the element found under Export. The message and tour
        ''' handlers archive, delete or fail their file themselves. An error outside the per-file
        ''' parse, such as a missing directory, is logged and ends the pass; the next call starts
        ''' over from a fresh listing.
        ''' </summary>
        Private Sub prs_add_Files(ByVal sourceDirectory As String)
            Try
                Dim lst_fileinfos As New List(Of FileInfo)
                ' The listing is collected before any file is handled, so files arriving during
                ' the pass wait for the next one.
                For Each datei As String In My.Computer.FileSystem.GetFiles(sourceDirectory, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim fileinfos As New FileInfo(datei)
                    lst_fileinfos.Add(fileinfos)
                Next

                For Each fileinfos As FileInfo In lst_fileinfos

                    'delayTime ist ein eigener Parameter in der Emulationskonfiguration. Hauptsächlich beim 
                    'Senden an das Fahrzeuggateway benötigt. Die Speicherung kam dort zu spät, wodurch die 
                    'Nachricht nicht an das gerät gesendet werden konnte.
                    'Mit diesem Delay sollte diese Situation ausreichen.
                    System.Threading.Thread.Sleep(delayTime)


                    'Utf-8 e instand und e aktuel ersetzen wenns e regex usdruck bruich = neu regx https://regex101.com/r/a1laoj/1
                    pusf_replace_invalid_data_utf_8(fileinfos)

                    Dim doc As New XmlDocument
                    ' A file that is not well-formed XML is logged and handed to puss_fail_file
                    ' here, and the pass goes on with the next file.
                    Try
                        doc.Load(fileinfos.FullName)
                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)
                        puss_fail_file(fileinfos, user, cls_EMU)
                        Continue For
                    End Try

                    Dim root As XmlNode = doc.DocumentElement

                    ' The XPath starts at the document root, so only files whose root element is
                    ' Export match. The first match wins, in the order message, position request,
                    ' tour; the position request branch takes no action.
                    If root.SelectSingleNode("/Export/Freitext_zum_Fahrzeug") IsNot Nothing Then
                        prs_message_to_device(fileinfos.FullName)

                    ElseIf root.SelectSingleNode("/Export/Positionsabfrage") IsNot Nothing Then


                    ElseIf root.SelectSingleNode("/Export/Tour") IsNot Nothing Then
                        prs_tour_create(fileinfos.FullName, fileinfos)

                    Else
                        ' Any other content is logged as an error. With active_archiv_error set to
                        ' "1", the file is copied to dir_archiv_error and deleted; otherwise it
                        ' stays and is read again on the next pass.
                        puss_log_data(cls_EMU, "Die Datei konnte nicht verarbeitet werden.", dir_debug, True)
                        If cls_EMU.active_archiv_error = "1" Then
                            FileCopy(fileinfos.FullName, Path.Combine(cls_EMU.dir_archiv_error, fileinfos.Name))
                            fileinfos.Delete()
                        End If
                    End If


                Next
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try

        End Sub

        ''' <summary>
        ''' Fetches the device's messages and turns each into a Freitext_vom_Fahrzeug file with a
        ''' position, then marks the message read on the gateway. Marking comes after the file is
        ''' written, so a message whose write throws is not marked read. The outer Catch then also
        ''' skips the remaining messages of that list.
        ''' </summary>
        Private Sub prs_message_from_device(ByVal _appliance As String, ByVal _Mode As String, Optional _NewOnly As String = "1", Optional ByVal _MaxCount As String = "1000")
            Try
                Dim messages As List(Of Send) = pusf_Message_From_Device(user, _appliance, _Mode, _NewOnly, _MaxCount)
                Dim position As New Send

                If messages IsNot Nothing Then
                    For Each item As Send In messages

                        cls_Import = New Import
                        cls_Import.Freitext_vom_Fahrzeug = New Import.cls_Freitext_vom_Fahrzeug
                        cls_Import.Freitext_vom_Fahrzeug.GeoPosition = New Import.cls_GeoPosition

                        ' The position is fetched again for every message. Each file therefore
                        ' carries what pusf_get_position reports at the time the message is
                        ' handled.
                        position = pusf_get_position(_appliance, user, False)

                        With cls_Import.Freitext_vom_Fahrzeug
                            ' MMddHHmmss has ten digits and is at most 1231235959, which still
                            ' fits the Integer NachrichtID. Messages handled within the same
                            ' second get the same ID. If the file name is then already taken,
                            ' the message id is appended so the earlier file is kept.
                            .NachrichtID = Date.Now.ToString("MMddHHmmss")
                            .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(_appliance, cls_Vehiclelist.List)

                            .Text = item.data
                            .GeoPosition.Latitude = position.lat
                            .GeoPosition.Longitude = position.lon
                            ' Both timestamps come from the local clock when the message is
                            ' handled; no time from the message itself is used.
                            .Zeitstempel_Fahrzeug = Date.Now.ToString("yyyy-MM-ddT" & Date.Now.ToString("HH:mm:ss"))

                            .Zeitstempel_Server = Date.Now.ToString("yyyy-MM-ddT" & Date.Now.ToString("HH:mm:ss"))


                            puss_log_data(cls_EMU, "Eine neue Nachricht vom Gerät (" & _appliance & " / " & .FahrzeugID & ") empfangen.", dir_debug, False)
                            pusf_default_Serialisieren(pusf_path_with_id_if_taken(Path.Combine(cls_EMU.dir_to_emu, "Freitext_" & _appliance & "_" & .NachrichtID & ".imp"), item.messageid), cls_Import)

                            pusf_message_set_read(item.messageid, user)
                        End With
                    Next


                End If


            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Endless position loop. Each round writes one GeoPos file per appliance with position,
        ''' speed and direction, then sleeps Positionwatcher_interval. An exception for one
        ''' appliance is logged and skips the rest of that round; the next round starts again with
        ''' the first appliance.
        ''' </summary>
        Private Sub prs_position()
            While True
                Try
                    For i As Integer = 0 To Appliancelist.Count - 1
                        Dim positon As Send = pusf_get_position(Appliancelist.Item(i).id(), user, False)

                        cls_Import = New Import
                        cls_Import.Position = New Import.cls_Position
                        cls_Import.Position.GeoPosition = New Import.cls_GeoPosition

                        ' The vehicle id is translated from the device id in the gateway's answer,
                        ' while the file name uses the appliance id from the list.
                        Dim device As String = positon.deviceid
                        With cls_Import.Position
                            .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(device, cls_Vehiclelist.List)
                            ' PositionsID is the ten-digit local MMddHHmmss stamp, stored as text.
                            ' It also forms part of the file name, so two rounds in the same
                            ' second for one appliance produce the same name.
                            .GeoPosition.PositionsID = Date.Now.ToString("MMddHHmmss")
                            .GeoPosition.Longitude = positon.lon
                            .GeoPosition.Latitude = positon.lat
                            .GeoPosition.Zeitstempel_GPS = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss")
                            .Zeitstempel_Fahrzeug = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss")
                            .Zeitstempel_Server = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss")
                        End With

                        ' Only the "speed" and "direction" keys are copied, and any other keys are
                        ' ignored. A dictionary of Nothing leaves both fields unset.
                        Dim dataPos As Dictionary(Of String, String) = pusf_info_from_device(device, user, False)
                        If dataPos IsNot Nothing Then

                            For Each item As KeyValuePair(Of String, String) In dataPos
                                If item.Key = "speed" Then cls_Import.Position.GeoPosition.Geschwindigkeit = item.Value
                                If item.Key = "direction" Then cls_Import.Position.GeoPosition.Richtung = item.Value
                            Next
                        End If

                        pusf_default_Serialisieren(Path.Combine(cls_EMU.dir_to_emu, "GeoPos" & Appliancelist.Item(i).id() & "_" & cls_Import.Position.GeoPosition.PositionsID & ".imp"), cls_Import)
                    Next

                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                End Try
                System.Threading.Thread.Sleep(cls_EMU.Positionwatcher_interval)
            End While

        End Sub

        ''' <summary>
        ''' Handles one tour export. A Storno of 1 cancels the gateway job found for the TourID.
        ''' Anything else builds a GPX route from the stations and the send position, sends it
        ''' through prf_tour_send and writes a Tourstatus file. In Finally, success decides the
        ''' source file's fate: puss_fail_file when False, otherwise an optional copy to the success
        ''' archive and then deletion. Any exception sets success to False.
        ''' </summary>
        Private Sub prs_tour_create(ByVal _pfad As String, Optional _fileinfos As FileInfo = Nothing)
            Dim success As Boolean = True
            Try

                ' Nothing in this method changes jobid1, so it stays 0. The via marker is never
                ' written, and every station's text goes into the route comment.
                Dim jobid1 As Integer = 0
                Dim cmt As String = Nothing
                Dim endCheck As String = Nothing
                Dim via As String = Nothing
                Dim desc As String = Nothing
                Dim Wegbeschreibung As String = Nothing


                cls_Export = New Export
                cls_Export = pusf_default_Deserialisieren(_pfad, cls_Export)

                ' A cancellation writes no Tourstatus file. If no job or job id is found, success
                ' stays True and the file is archived and deleted as handled.
                If cls_Export.Tour.Storno = 1 Then

                    puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.Tour.TourID & " im Fileverzeichnis erkannt.", dir_debug, False)
                    Dim sendingObject As Send = pusf_get_JobID(cls_Export.Tour.TourID, user)
                    If sendingObject IsNot Nothing Then
                        If sendingObject.jobid IsNot Nothing Then
                            sendingObject = pusf_Job_delete(sendingObject.jobid, user)
                            ' The gateway signals success with return -1. Any other value counts
                            ' as failure and is logged with the gateway's reason.
                            If sendingObject.return = -1 Then
                                puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.Tour.TourID & " erfolgreich ausgeführt.", dir_debug, False)
                                success = True
                            Else
                                puss_log_data(cls_EMU, "Stornierungsauftrag der Tour mit der Nummer " & cls_Export.Tour.TourID & " konnte nicht ausgeführt werden. Grund: " & sendingObject.reason, dir_debug, True)
                                success = False
                            End If

                        End If
                    End If
                Else

                    ' At least one station is required: without stations this line throws, and the
                    ' Catch marks the file as failed. The first station's Abfahrt becomes the due
                    ' time of the whole tour.
                    Dim ZielDatum As String = cls_Export.Station(0).Abfahrt
                    Dim tourId As String = cls_Export.Station(0).TourID
                    ' The emulation's vehicle id is translated to the gateway device id, and this
                    ' value fills every DeviceID element.
                    Dim fahrzeugId As String = pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.Tour.FahrzeugID, cls_Vehiclelist.List)

                    puss_log_data(cls_EMU, "Tour mit der Nummer " & tourId & " im Fileverzeichnis erkannt.", dir_debug, False)

                    ' The GPX text is built by concatenation in four parts. cmt opens the document
                    ' and the route comment; via closes the comment and adds route metadata; desc
                    ' collects one rtept per station; endCheck closes the route and adds the send
                    ' position extensions. Field values are inserted unescaped.
                    cmt = "<gpx>" &
                    "<name>" &
                    cls_Export.Tour.Tournummer &
                    "</name>" &
                    "<desc>TOUR</desc>" &
                    "<author>" &
                    "<name>Beispiel Telematik GmbH</name>" &
                    "<email>support@telematik.example</email>" &
                    "<link>www.telematik.example</link>" &
                    "</author>" &
                    "<copyright>Beispiel Telematik GmbH</copyright>" &
                    "<rte>" &
                    "<name>" &
                    cls_Export.Tour.Tournummer &
                    "</name>" &
                    "<cmt>===Neue Tour mit Nummer: " & cls_Export.Tour.Tournummer & vbCrLf

                    via = "</cmt>" &
                    "<src>" & user.account() & "</src>" &
                    "<number>1</number>" &
                    "<type>tour</type>"

                    For i As Integer = 0 To cls_Export.Station.Count() - 1
                        With cls_Export.Station(i)

                            ' GeoY is written as lat and GeoX as lon. The description joins
                            ' address, street, postal code and town.
                            desc = desc &
                            "<rtept lat=" & Chr(34) & .GeoY & Chr(34) & " lon=" & Chr(34) & .GeoX & Chr(34) & ">" &
                            "<description>" & .Adresse & " / " & .Strasse & " " & .PLZ & " " & .Ort & "</description>" &
                            "<extensions>"

                            If jobid1 >= 128 Then
                                desc = desc &
                            "<type>via</type>"
                            End If

                            desc = desc &
                            "<TourID>" & .TourID & "</TourID>" &
                            "<StationID>" & .StationID & "</StationID>" &
                            "<DeviceID>" & fahrzeugId & "</DeviceID>" &
                            "<Typ>" & .Typ & "</Typ>" &
                            "<Nummer>" & .Nummer & "</Nummer>" &
                            "</extensions>" &
                            "</rtept>"

                            If jobid1 < 128 Then
                                cmt = cmt & .Text & vbCrLf
                            End If
                        End With
                    Next

                    ' Every T in the departure value becomes a space, so a "date T time" value is
                    ' sent with a space between date and time. This form goes into duetime and
                    ' into the send request.
                    If ZielDatum <> Nothing Then
                        ZielDatum = ZielDatum.Replace("T", " ")
                    End If

                    ' Only the single Sendpos is used. Its fields fill the closing extensions and
                    ' the summary appended to the route comment, and its LadeStationID also serves
                    ' as uniqueid.
                    With cls_Export.Sendpos
                        endCheck = "</rte>" &
                    "<extensions>" &
                    "<duetime>" & ZielDatum & "</duetime>" &
                    "<uniqueid>" & .LadeStationID & "</uniqueid>" &
                    "<SendposID>" & .SendposID & "</SendposID>" &
                    "<TourID>" & .TourID & "</TourID>" &
                    "<LadeStationID>" & .LadeStationID & "</LadeStationID>" &
                    "<EntladeStationID>" & .EntladeStationID & "</EntladeStationID>" &
                    "<Kundenauftragsnummer>" & .Kundenauftragsnummer & "</Kundenauftragsnummer>" &
                    "<Bezeichnung>" & .Bezeichnung & "</Bezeichnung>" &
                    "<Gewicht>" & .Gewicht & "</Gewicht>" &
                    "<Volumen>" & .Volumen & "</Volumen>" &
                    "<Lademeter>" & .Lademeter & "</Lademeter>" &
                    "<Stellplaetze>" & .Stellplaetze & "</Stellplaetze>" &
                    "<Ladeinfo>" & .Ladeinfo & "</Ladeinfo>" &
                    "<Lieferinfo>" & .Lieferinfo & "</Lieferinfo>" &
                    "<DeviceID>" & fahrzeugId & "</DeviceID>" &
                    "</extensions>" &
                    "</gpx>"

                        cmt = cmt & "=============================" & vbCrLf
                        cmt = cmt & "Kundenauftragsnummer: " & .Kundenauftragsnummer & vbCrLf
                        cmt = cmt & "Bezeichnung: " & .Bezeichnung & vbCrLf
                        cmt = cmt & "Ladestationnr.: " & .LadeStationID & vbCrLf
                        cmt = cmt & "Entladestationnr.: " & .EntladeStationID & vbCrLf
                        cmt = cmt & "Ladeinfo: " & .Ladeinfo & vbCrLf
                        cmt = cmt & "Lieferinfo: " & .Lieferinfo
                    End With

                    ' The comment part comes first, so the summary lines land inside cmt. Every &
                    ' in the finished text, including those in field values, becomes " und ",
                    ' because a bare & would stop the text loading as XML in prf_tour_send.
                    ' Another reserved character such as < in a value still makes that load fail,
                    ' and the tour then ends as failed.
                    Wegbeschreibung = cmt & via & desc & endCheck
                    Wegbeschreibung = System.Text.RegularExpressions.Regex.Replace(Wegbeschreibung, "&", " und ")

                    ' Without a vehicle id the tour is not sent. A Tourstatus with status 4 and no
                    ' FahrzeugID is still written below, and the export file goes to fail
                    ' handling.
                    If cls_Export.Tour.FahrzeugID = Nothing Then
                        cls_Import = New Import
                        cls_Import.Tourstatus = New Import.cls_Tourstatus
                        cls_Import.Tourstatus.GeoPosition = New Import.cls_GeoPosition

                        cls_Import.Tourstatus.TourID = cls_Export.Tour.TourID
                        cls_Import.Tourstatus.Status = 4

                        puss_log_data(cls_EMU, "Die Fahrzeugnummer konnte nicht erkannt werden.", dir_debug, True)

                        success = False
                    Else

                        ' prf_tour_send returns Nothing when loading or sending throws. Reading
                        ' .return then throws here, so the Catch marks the file as failed and no
                        ' Tourstatus file is written for that attempt.
                        Dim senden As Send = prf_tour_send(Wegbeschreibung, ZielDatum)
                        If senden.return = -1 Then
                            Dim position As Send = pusf_get_position(fahrzeugId, user, False)

                            cls_Import = New Import
                            cls_Import.Tourstatus = New Import.cls_Tourstatus
                            cls_Import.Tourstatus.GeoPosition = New Import.cls_GeoPosition

                            cls_Import.Tourstatus.TourID = cls_Export.Tour.TourID
                            cls_Import.Tourstatus.FahrzeugID = cls_Export.Tour.FahrzeugID
                            cls_Import.Tourstatus.GeoPosition.Latitude = position.lat
                            cls_Import.Tourstatus.GeoPosition.Longitude = position.lon
                            ' These timestamps use the culture's short time format. Unlike the
                            ' other files, they carry no seconds wherever that pattern has none.
                            cls_Import.Tourstatus.GeoPosition.Zeitstempel_GPS = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()
                            cls_Import.Tourstatus.Zeitstempel_Fahrzeug = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()
                            cls_Import.Tourstatus.Zeitstempel_Server = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()
                            cls_Import.Tourstatus.Status = 1

                            puss_log_data(cls_EMU, "Die Tour mit der Nummer " & cls_Import.Tourstatus.TourID & " wurde erfolgreich an das Gateway gesendet.", dir_debug, False)
                            success = True
                        Else
                            cls_Import = New Import
                            cls_Import.Tourstatus = New Import.cls_Tourstatus
                            cls_Import.Tourstatus.GeoPosition = New Import.cls_GeoPosition

                            cls_Import.Tourstatus.TourID = cls_Export.Tour.TourID
                            cls_Import.Tourstatus.FahrzeugID = cls_Export.Tour.FahrzeugID

                            cls_Import.Tourstatus.GeoPosition.Latitude = ""
                            cls_Import.Tourstatus.GeoPosition.Longitude = ""
                            cls_Import.Tourstatus.Status = 4

                            success = False
                            puss_log_data(cls_EMU, "Die Tour mit der Nummer " & cls_Import.Tourstatus.TourID & " konnte nicht an das Gateway gesendet werden. Grund: " & senden.reason, dir_debug, True)
                        End If
                    End If

                    ' Runs for all three outcomes of a non-cancellation. The name comes from the
                    ' sanitized TourID, so a later status for the same tour uses the same name.
                    pusf_default_Serialisieren(Path.Combine(cls_EMU.dir_to_emu, "Tourstatus" & pusf_replace_invalid_characters_filename(cls_Import.Tourstatus.TourID) & ".imp"), cls_Import)
                End If
            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                success = False
            Finally

                ' File.Exists skips a file that is already gone. Archiving on success reads the
                ' name from _fileinfos, so that argument is needed when active_archiv_success is
                ' "1"; prs_add_Files always passes it.
                If success = False Then
                    If File.Exists(_pfad) Then
                        Dim fileinfos As New FileInfo(_pfad)
                        puss_fail_file(fileinfos, user, cls_EMU)
                    End If
                Else
                    If File.Exists(_pfad) Then
                        If cls_EMU.active_archiv_success = "1" Then
                            FileCopy(_pfad, pusf_archive_success_path(cls_EMU, _fileinfos.Name))
                        End If
                        Kill(_pfad)
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sends one tour as a GPX package and parses the gateway's reply. Loading the text into an
        ''' XmlDocument first rejects text that is not well-formed, and the parsed OuterXml is what
        ''' gets sent. Device id and unique id come from cls_Export, so the call must happen while
        ''' that field holds the tour being sent. Any exception is logged and gives Nothing.
        ''' </summary>
        Private Function prf_tour_send(ByVal _xmlText As String, ByVal _datumBis As String) As Send
            Dim sending As New Send
            Try

                Dim GpxPackage As New XmlDocument
                GpxPackage.Load(New StringReader(_xmlText))

                With sending
                    .module = "tour"
                    .action = "send"
                    .mode = "manual"
                    .user = user.account
                    .pwd = user.key
                    .deviceid = pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.Tour.FahrzeugID, cls_Vehiclelist.List)
                    .uniqueid = cls_Export.Tour.TourID
                    .gpxpackage = GpxPackage.OuterXml
                    .duetime = _datumBis
                    .nozlib = user.zip
                End With

                Dim cmdReturn As String = pusf_send(user.url_www, sending)
                ' The reply is a ;-separated list of key:=value pairs, and unknown keys are
                ' ignored. "return:=-1;jobid1:=7" sets return to -1 and job1 to 7. A known key
                ' without := has no values(1) and throws, giving Nothing; a reply of Nothing
                ' already throws at Split.
                Dim returns As String() = cmdReturn.Split(";")
                For j As Integer = 0 To returns.Count - 1
                    Dim values As String()
                    values = Split(returns(j), ":=")
                    If values(0) = "return" Then sending.return = values(1)
                    If values(0) = "reason" Then sending.reason = values(1)
                    If values(0) = "jobid1" Then sending.job1 = values(1)
                Next

                Return sending

            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Sends one text message export to the device named by its FahrzeugID and writes a
        ''' Freitextbestaetigung. A return of -1 gives status 1 with the device position; anything
        ''' else gives status 2 with the gateway's reason. In Finally a failure sends the export
        ''' file to fail handling, while success optionally archives the file and then deletes it.
        ''' </summary>
        Private Sub prs_message_to_device(ByVal _path As String)
            Dim success As Boolean = True

            Dim filePath As String = _path

            Try
                cls_Export = New Export
                cls_Export = pusf_default_Deserialisieren(filePath, cls_Export)

                puss_log_data(cls_EMU, "Eine neue Nachricht (Nachrichten-Nr.: " & cls_Export.Freitext_zum_Fahrzeug.NachrichtID & ") an das Gerät (" & cls_Export.Freitext_zum_Fahrzeug.FahrzeugID & ") wurde erkannt.", dir_debug, False)

                Dim sending As New Send
                Dim zeit As String = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()

                'Senden
                With sending
                    .module = "message"
                    .action = "send"
                    .user = user.account
                    .pwd = user.key
                    ' The FahrzeugID is passed to the gateway exactly as it appears in the export,
                    ' without the vehicle list translation that tours go through.
                    .deviceid = cls_Export.Freitext_zum_Fahrzeug.FahrzeugID
                    .data = cls_Export.Freitext_zum_Fahrzeug.Text
                    ' The text is sent both plain and as Base64 of its UTF-8 bytes; "Hi", for
                    ' example, gives data64 "SGk=".
                    .data64 = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(cls_Export.Freitext_zum_Fahrzeug.Text))
                    .nozlib = user.zip
                End With

                Dim cmdReturn As String = pusf_send(user.url_www, sending)
                If cmdReturn <> Nothing Then
                    ' Empty pieces from a trailing or doubled ; are dropped here, unlike in
                    ' prf_tour_send.
                    Dim returns As String() = cmdReturn.Split(";".ToCharArray(0, 1), StringSplitOptions.RemoveEmptyEntries)
                    For j As Integer = 0 To returns.Count - 1
                        Dim values As String()
                        values = Split(returns(j), ":=")
                        For i As Integer = 0 To values.Count - 1
                            If values(0) = "return" Then sending.return = values(1)
                            If values(0) = "reason" Then sending.reason = values(1)
                            If values(0) = "anzahl" Then sending.anzahl = values(1)
                            If values(0) = "template" Then sending.template = values(1)
                            If values(0) = "job1" Then sending.job1 = values(1)
                        Next
                    Next
                End If

                cls_Import = New Import
                cls_Import.cls_Freitextbestaetigung = New Import.Freitextbestaetigung

                If sending.return = -1 Then
                    Dim position As Send = pusf_get_position(sending.deviceid, user, False)

                    With cls_Import.cls_Freitextbestaetigung
                        .Status = 1
                        .NachrichtID = cls_Export.Freitext_zum_Fahrzeug.NachrichtID
                        .GeoPosition = New Import.cls_GeoPosition
                        .GeoPosition.Latitude = position.lat
                        .GeoPosition.Longitude = position.lon
                        .Zeitstempel_Fahrzeug = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()
                        .Zeitstempel_Server = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToShortTimeString()
                    End With

                    puss_log_data(cls_EMU, "Nachricht mit der Nachrichtennummer: " & cls_Export.Freitext_zum_Fahrzeug.NachrichtID & " wurde an das Gerät (" & cls_Export.Freitext_zum_Fahrzeug.FahrzeugID & ") gesendet.", dir_debug, False)

                Else
                    With cls_Import.cls_Freitextbestaetigung
                        .Status = 2
                        .NachrichtID = cls_Export.Freitext_zum_Fahrzeug.NachrichtID
                        .Fehlertext = sending.reason
                    End With
                    ' The export file goes to fail handling even though a confirmation file with
                    ' status 2 is written just below.
                    success = False
                    puss_log_data(cls_EMU, "Nachricht mit der Nachrichtennummer: " & cls_Export.Freitext_zum_Fahrzeug.NachrichtID & " konnte nicht an das Gerät (" & cls_Export.Freitext_zum_Fahrzeug.FahrzeugID & ") gesendet werden.", dir_debug, False)
                End If

                ' The confirmation, sent or failed, carries the message's own NachrichtID.
                pusf_default_Serialisieren(Path.Combine(cls_EMU.dir_to_emu, "Freitextmeldung_" & cls_Import.cls_Freitextbestaetigung.NachrichtID & ".imp"), cls_Import)

            Catch ex As Exception
                puss_log_data(cls_EMU, ex, dir_debug)
                success = False

            Finally

                If success = False Then
                    If File.Exists(filePath) Then
                        Dim fileinfos As New FileInfo(filePath)
                        puss_fail_file(fileinfos, user, cls_EMU)
                    End If
                Else
                    If File.Exists(filePath) Then
                        Dim successFile As New FileInfo(filePath)
                        If cls_EMU.active_archiv_success = "1" Then
                            FileCopy(filePath, pusf_archive_success_path(cls_EMU, successFile.Name))
                        End If
                        Kill(filePath)
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reads the gateway's new status changes and writes one Tourstatus or Stationsstatus file
        ''' per change, then marks that change read. A change with a pos is a station change. A
        ''' change without pos is a tour change when it has a tourID, and with neither it is only
        ''' marked read. An exception ends the poll and leaves the failing change and the ones after
        ''' it unread.
        ''' </summary>
        Private Sub prs_get_orderstate()
            Dim counter As Integer = 0
            Try

                Dim returnJson As JsonGpsReturnClass.JSON_Return = pusf_get_orderstate("new", user, cls_EMU, dir_debug, Nothing)

                Dim orderstate As String = Nothing

                Dim Datum As DateTime

                Dim dateFormatString As String = "yyyy-MM-dd HH:mm:ss"


                If returnJson IsNot Nothing Then
                    For Each item As JsonGpsReturnClass.JSON_Return.cls_statuschanges In returnJson.statuschanges
                        counter += 1
                        If item.extensions.pos = Nothing Then
                            If item.tourID Is Nothing Then
                                pusf_mark_order_as_read(item.extensions.jobstatusid, user)
                                Continue For
                            Else
                                orderstate = "Tour"
                            End If
                        Else
                            orderstate = "Station"
                        End If

                        ' The change time goes through pusf_Date_to_UTC and is formatted as
                        ' "yyyy-MM-dd HH:mm:ss" with the space turned into T. That one value fills
                        ' all three timestamps.
                        Datum = pusf_Date_to_UTC(item.time)
                        Dim test As String = Datum.ToString(dateFormatString)

                        ' The device's position as reported now is used for both tour and station
                        ' files.
                        Dim tourStart As Send = pusf_get_position(item.deviceid, user, False)
                        cls_Import = New Import
                        Dim uniqueID As String = Nothing
                        Dim fname As String


                        If orderstate = "Tour" Then
                            cls_Import.Tourstatus = New Import.cls_Tourstatus
                            cls_Import.Tourstatus.GeoPosition = New Import.cls_GeoPosition
                            With cls_Import.Tourstatus
                                .GeoPosition.Longitude = tourStart.lon
                                .GeoPosition.Latitude = tourStart.lat
                                .GeoPosition.Zeitstempel_GPS = test.Replace(" ", "T")
                                .Zeitstempel_Fahrzeug = test.Replace(" ", "T")
                                .Zeitstempel_Server = test.Replace(" ", "T")
                                ' Status is the tour status number that cls_Tourlist assigns to
                                ' the change's name.
                                .Status = pusf_Translate_TourID_GPS_to_EMU(item.name, cls_Tourlist.List)
                                .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(item.deviceid, cls_Vehiclelist.List)
                                .TourID = item.tourID
                            End With
                            puss_log_data(cls_EMU, "Tourstatus für die Tour " & cls_Import.Tourstatus.TourID & " erhalten. Status = " & item.name & " / " & cls_Import.Tourstatus.Status, dir_debug, False)


                        ElseIf orderstate = "Station" Then
                            cls_Import.Stationsstatus = New Import.cls_Stationsstatus
                            cls_Import.Stationsstatus.GeoPosition = New Import.cls_GeoPosition

                            ' The station is found by fetching the job's GPX route and taking the
                            ' point at pos - 1, because pos counts from 1: pos 3 gives rtept index
                            ' 2. A pos outside the route, or one that cannot be converted to
                            ' Integer, leaves rtept Nothing. StationID then stays unset, but the
                            ' file is still written.
                            Dim gpx As GpxPackage.gpx = pusf_get_gpx_from_tour(user, item.jobid)
                            Dim rtept As rtept = Nothing


                            If gpx IsNot Nothing Then
                                If gpx.rte.rtept IsNot Nothing Then
                                    If gpx.rte.rtept.Count > 0 Then
                                        Try
                                            rtept = gpx.rte.rtept.Item(CType(item.extensions.pos, Integer) - 1)
                                            uniqueID = gpx.extensions.uniqueid

                                        Catch ex As Exception
                                            rtept = Nothing
                                        End Try
                                    End If
                                End If
                            End If

                            With cls_Import.Stationsstatus
                                .GeoPosition.Longitude = tourStart.lon
                                .GeoPosition.Latitude = tourStart.lat
                                .GeoPosition.Zeitstempel_GPS = test.Replace(" ", "T")
                                .Zeitstempel_Fahrzeug = test.Replace(" ", "T")
                                .Zeitstempel_Server = test.Replace(" ", "T")
                                ' The station status number comes from cls_Stationlist, looked up
                                ' by the change's name.
                                .Status = pusf_Translate_StationID_GPS_to_EMU(item.name, cls_Stationlist.List, Nothing)
                                .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(item.deviceid, cls_Vehiclelist.List)
                                If rtept IsNot Nothing Then .StationID = rtept.extensions.StationID
                            End With
                            puss_log_data(cls_EMU, "Stationsstatus für die Station " & cls_Import.Stationsstatus.StationID & " mit der Tournummer (" & item.extensions.TourID & ") erhalten. Status = " & item.name & " / " & cls_Import.Stationsstatus.Status, dir_debug, False)
                        End If

                        If uniqueID = Nothing Then uniqueID = Now.ToShortTimeString
                        If item.tourID IsNot Nothing Then
                            fname = Regex.Replace(item.tourID, "[\/.,!?;:]", "#")
                        Else

                            fname = Regex.Replace(uniqueID, "[\/.,!?;:]", "#")
                        End If

                        ' The file is named by the kind plus the gateway's jobstatusid, for
                        ' example Station_<jobstatusid>.imp. The same id is marked read below.
                        fname = Path.Combine(cls_EMU.dir_to_emu, orderstate & "_" & item.extensions.jobstatusid & ".imp")
                        pusf_default_Serialisieren(fname, CObj(cls_Import))

                        'ACHTUNG NUR NACH SERIALSIERUNG DEN STATUS ÄNDERN, WENN DIER SERIALISIERUNG NICHT KLAPPT; 
                        'SOLLTE DENOCH NOCHMAL DER STATUS ABGEFRAGT WERDEN. 
                        pusf_mark_order_as_read(item.extensions.jobstatusid, user)

                    Next

                End If

            Catch ex As Exception
                ' counter is the 1-based position of the status change that failed. The changes
                ' after it are still unread and come back on the next poll.
                puss_log_data(cls_EMU, counter.ToString + " - " + ex.Message, dir_debug, True)
                puss_log_data(cls_EMU, ex, dir_debug)
            End Try
        End Sub

        ''' <summary>
        ''' Endless FMS loop. Each round asks every appliance for live values of the TaltaBex keys
        ''' and writes one FMSStatus file per appliance, with its position and one Element per
        ''' returned key. An appliance returning Nothing is skipped, and an exception skips the rest
        ''' of the round. The interval counts minutes: 5 gives 5 * 60000 = 300000 ms.
        ''' </summary>
        Private Sub prs_get_FMSStatus()
            If cls_EMU.Fmswatcher_interval = 0 Then
                Exit Sub
            Else
                While True
                    Try
                        Dim deviceString As String = Nothing

                        ' The same comma list of TaltaBex values is sent for every appliance.
                        For i As Integer = 0 To cls_FMSStatuslist.List.Count - 1
                            If i = 0 Then
                                deviceString = cls_FMSStatuslist.List(i).TaltaBex
                            Else
                                deviceString &= "," & cls_FMSStatuslist.List(i).TaltaBex
                            End If
                        Next

                        For i As Integer = 0 To Appliancelist.Count - 1
                            Dim position As Send = pusf_get_position(Appliancelist.Item(i).id(), user, False)

                            Dim values As New Dictionary(Of String, Decimal)
                            values = pusf_get_fms_live(deviceString, Appliancelist.Item(i).id, user)

                            If values Is Nothing Then Continue For

                            Dim status As New Import
                            status.FMSStatus = New Import.cls_FMSStatus
                            status.FMSStatus.GeoPosition = New Import.cls_GeoPosition
                            status.FMSStatus.Werte = New List(Of Import.Element)

                            With status.FMSStatus
                                ' FMSStatusID is the MMddHHmmss stamp and also names the file, so
                                ' two rounds within the same second for one appliance produce the
                                ' same name.
                                .FMSStatusID = Date.Now.ToString("MMddHHmmss")
                                .FahrzeugID = pusf_Translate_VehicleID_GPS_to_EMU(Appliancelist.Item(i).id, cls_Vehiclelist.List)

                                .GeoPosition.Latitude = position.lat
                                .GeoPosition.Longitude = position.lon
                                .GeoPosition.Zeitstempel_GPS = Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss")


                                .Zeitstempel_Fahrzeug = Date.Now.ToString("yyyy-MM-ddT" & Date.Now.ToString("HH:mm:ss"))
                                .Zeitstempel_Server = Date.Now.ToString("yyyy-MM-ddT" & Date.Now.ToString("HH:mm:ss"))

                                For Each item As KeyValuePair(Of String, Decimal) In values
                                    Dim element As New Import.Element
                                    With element
                                        ' Each returned key is mapped back to the emulation's
                                        ' element type through cls_FMSStatuslist. Its Decimal
                                        ' value is stored in the Double Wert.
                                        .Typ = pusf_Translate_FMSStatus_to_EMU(item.Key, cls_FMSStatuslist.List)
                                        .Wert = item.Value
                                    End With
                                    .Werte.Add(element)
                                Next

                                puss_log_data(cls_EMU, "Neue FMS Statusmeldungen vom Gerät (" & Appliancelist.Item(i).id & " / " & .FahrzeugID & ") empfangen.", dir_debug, False)

                                pusf_default_Serialisieren(Path.Combine(cls_EMU.dir_to_emu, "FMSStatus_" & Appliancelist.Item(i).id & "_" & .FMSStatusID & ".imp"), status)

                            End With
                        Next

                    Catch ex As Exception
                        puss_log_data(cls_EMU, ex, dir_debug)

                    End Try

                    System.Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval * 60000)
                End While
            End If
        End Sub

        ''' <summary>
        ''' Returns True without loading any assignment list.
        ''' </summary>
        Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Return True

        End Function

        ''' <summary>
        ''' Returns True without loading a unit translation list.
        ''' </summary>
        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Return True

        End Function
    End Class

    ''' <summary>
    ''' Shape of an exported file. With XmlSerializer, whose attributes these classes carry, the
    ''' root is Export and each field name is also its element name. Renaming a field therefore
    ''' changes which XML it reads.
    ''' </summary>
    <Serializable()> Public Class Export
        ''' <summary>
        ''' XmlElement on an array makes each entry a direct child of Export with no wrapping
        ''' element; Station works the same way.
        ''' </summary>
        <XmlElement(Type:=GetType(cls_Positionsabfrage))> Public Positionsabfrage() As cls_Positionsabfrage
        Public Freitext_zum_Fahrzeug As cls_Freitext_zum_Fahrzeug
        Public Tour As cls_Tour
        <XmlElement(Type:=GetType(cls_Station))> Public Station() As cls_Station
        Public Sendpos As cls_SendPos

        <Serializable()> Public Class cls_Positionsabfrage
            Public AbfrageID As Integer
            Public FahrzeugID As String
        End Class

        <Serializable()> Public Class cls_Freitext_zum_Fahrzeug
            ''' <summary>
            ''' An Integer, so this element must hold a whole number for the file to deserialize.
            ''' </summary>
            Public NachrichtID As Integer
            Public FahrzeugID As String
            Public Text As String
        End Class

        ''' <summary>
        ''' Storno 1 makes the file a cancellation in prs_tour_create. Tournummer names the route
        ''' and heads its comment, and FahrzeugID is translated to the gateway device.
        ''' </summary>
        <Serializable()> Public Class cls_Tour
            Public TourID As String
            Public Storno As Integer
            Public Tournummer As String
            Public FahrzeugID As String
        End Class

        ''' <summary>
        ''' One stop of a tour. prs_tour_create reads GeoY as latitude and GeoX as longitude, uses
        ''' the address fields for the description and Text for the route comment. Only the first
        ''' station's Abfahrt is used, as the due time.
        ''' </summary>
        <Serializable()> Public Class cls_Station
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

        ''' <summary>
        ''' The tour's send position. Its values fill the GPX extensions and the summary at the end
        ''' of the route comment.
        ''' </summary>
        <Serializable()> Public Class cls_SendPos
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
    End Class

    ''' <summary>
    ''' Shape of every written .imp file. The code here sets one member per file, and XmlSerializer
    ''' omits members left Nothing, so each file carries a single kind of message under the Import
    ''' root.
    ''' </summary>
    <Serializable()> Public Class Import
        ''' <summary>
        ''' The field name cls_Freitextbestaetigung is also the XML element name of confirmations.
        ''' </summary>
        Public cls_Freitextbestaetigung As Freitextbestaetigung
        Public Tourstatus As cls_Tourstatus
        Public Stationsstatus As cls_Stationsstatus
        Public Position As cls_Position
        Public Freitext_vom_Fahrzeug As cls_Freitext_vom_Fahrzeug
        Public FMSStatus As cls_FMSStatus
        Public FMSBereichsstatus As cls_FMSBereichsstatus
        Public Ereignis As cls_Ereignis
        Public FahrerStatusWechsel As cls_FahrerStatusWechsel
        Public Fahrerzeitkonto As cls_Fahrerzeitkonto

        ''' <summary>
        ''' Confirmation for a message sent to a device. prs_message_to_device sets Status 1 with a
        ''' position on gateway success, or Status 2 with Fehlertext on failure.
        ''' </summary>
        <Serializable()> Public Class Freitextbestaetigung
            Public NachrichtID As Integer
            Public Status As Integer
            Public Fehlertext As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        <Serializable()> Public Class cls_Freitext_vom_Fahrzeug
            Public NachrichtID As Integer
            Public FahrzeugID As String
            Public Text As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        <Serializable()> Public Class cls_Position
            Public FahrzeugID As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        <Serializable()> Public Class Positionsabfrage_Bestaetigung
            Public AbfrageID As Integer
            Public Status As Integer
            Public Fehlertext As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        <Serializable()> Public Class cls_Tourstatus
            Public TourID As String
            Public FahrzeugID As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
            Public Status As Integer
            Public Fehlertext As String
        End Class

        <Serializable()> Public Class cls_Stationsstatus
            Public StationID As String
            Public FahrzeugID As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
            Public Status As Integer
            Public Fehlertext As String
        End Class

        <Serializable()> Public Class Sendposstatus
            Public SendposID As String
            Public FahrzeugID As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
            Public Status As Integer
            Public Fehlertext As String
        End Class

        <Serializable()> Public Class cls_FahrerStatusWechsel
            Public StatusID As Integer
            Public FahrzeugID As String
            Public Fahrernummer As Integer
            Public Fahrerkartennummer As String
            Public Status As Integer
            Public Fehlertext As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Status As String
            Public Zeitstempel_Server As String
        End Class

        ''' <summary>
        ''' Werte holds one Element per key returned by the live FMS query.
        ''' </summary>
        <Serializable()> Public Class cls_FMSStatus
            Public FMSStatusID As Integer
            Public FahrzeugID As String
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
            Public Werte As New List(Of Element)
        End Class

        <Serializable()> Public Class cls_FMSBereichsstatus
            Public FMSStatusID As Integer
            Public FahrzeugID As String
            Public StartGeoPosition As New cls_GeoPosition
            Public StartZeitstempel_Fahrzeug As String
            Public ZielGeoPosition As New cls_GeoPosition
            Public ZielZeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        <Serializable()> Public Class cls_Ereignis
            Public EreignisID As Integer
            Public FahrzeugID As String
            Public Typ As Integer
            Public GeoPosition As New cls_GeoPosition
            Public Zeitstempel_Fahrzeug As String
            Public Zeitstempel_Server As String
        End Class

        Public Class cls_Werte
            Public Element As New List(Of Element)
        End Class

        ''' <summary>
        ''' Werte holds the four balances from pus_Status as Typ 1 to 4.
        ''' </summary>
        <Serializable()> Public Class cls_Fahrerzeitkonto
            Public KontoID As Integer
            Public FahrzeugID As String
            Public FahrerID As String
            Public Fahrerkartennummer As String
            Public Zeitstempel_Server As String
            Public Werte As New List(Of Element)
        End Class

        ''' <summary>
        ''' A typed value; what Typ means depends on the list holding the element.
        ''' </summary>
        Public Class Element
            Public Typ As Integer
            Public Wert As Double
        End Class

        ''' <summary>
        ''' The coordinate properties store a value as it is set and convert it on every read, so a
        ''' serialized file contains the converted form.
        ''' </summary>
        <Serializable()> Public Class cls_GeoPosition
            Public PositionsID As String
            Private _Longitude As String
            ''' <summary>
            ''' Reading treats the stored value as degrees times 100 plus minutes and returns
            ''' decimal degrees rounded to 6 places: "4807.038" gives 48 + 7.038 / 60 = 48.1173. Fix
            ''' truncates toward zero, so negative values convert symmetrically. The . to , swap
            ''' before CType and the , to . swap after rely on a culture whose decimal separator is
            ''' the comma.
            ''' </summary>
            Public Property Longitude As String
                Get
                    If Not _Longitude = Nothing Then
                        Dim value As Decimal = CType(_Longitude.Replace(".", ","), Decimal)
                        Return Math.Round((Fix(value / 100) + ((value - (Fix(value / 100) * 100)) / 60)), 6).ToString.Replace(",", ".")
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As String)

                    _Longitude = value
                End Set
            End Property

            Private _Latitude As String
            ''' <summary>
            ''' Latitude uses the same conversion; "1130.5", for example, gives 11 + 30.5 / 60 =
            ''' 11.508333 after rounding.
            ''' </summary>
            Public Property Latitude As String
                Get
                    If Not _Latitude = Nothing Then

                        Dim value As Decimal = CType(_Latitude.Replace(".", ","), Decimal)
                        Return Math.Round((Fix(value / 100) + ((value - (Fix(value / 100) * 100)) / 60)), 6).ToString.Replace(",", ".")
                    Else
                        Return Nothing
                    End If

                End Get
                Set(value As String)
                    _Latitude = value
                End Set
            End Property
            ''' <summary>
            ''' Zeitstempel_GPS is filled by several producers, while Richtung and Geschwindigkeit
            ''' are set only by prs_position from the device info.
            ''' </summary>
            Public Zeitstempel_GPS As String
            Public Richtung As String
            Public Geschwindigkeit As String

        End Class
    End Class
End Class
