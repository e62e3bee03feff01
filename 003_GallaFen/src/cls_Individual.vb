''' <summary>
''' Reads CSV files dropped into one subfolder per selected emulation type and maps their columns
''' through configurable assignment lists. Each file becomes either an order package per row, one
''' tour package for the whole file, or one task request per row, and is sent to the account's
''' gateway. Callers run puf_Load_EmulationConfig first, because it fills cls_EMU, the coordinate
''' settings, the type list and the log path that every other method reads. The directory,
''' assignment-list and unit-translation loaders come next. pus_Filewatcher and pus_Status then loop
''' without end. On error a handled file goes to puss_fail_file; otherwise it is optionally archived
''' and then deleted.
''' </summary>
<Serializable()>
Public Class Individual

    <Serializable()>
    Public Class cls_Individual
        Implements IEmulation

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Public Property filename_status As String Implements IEmulation.filename_status
        Public Property Appliancelist As List(Of Appliance) = New List(Of Appliance) Implements IEmulation.Appliancelist
        ''' <summary>
        ''' Replaced as a whole by puf_Load_EmulationConfig. The watcher, the status loop, the
        ''' archive steps and all logging read their directories, intervals and switches from it.
        ''' </summary>
        Public Property cls_EMU As Emulation = New Emulation Implements IEmulation.cls_EMU
        Public Property cls_emulation_type As emulation_type = New emulation_type Implements IEmulation.cls_emulation_type
        ''' <summary>
        ''' Each selected entry names a subfolder under dir_to_gps. Its number picks the handler in
        ''' prs_add_Files: "0" for orders, "1" for tours, "2" for tasks.
        ''' </summary>
        Public Property lst_emulation_type As List(Of emulation_type) = New List(Of emulation_type) Implements IEmulation.lst_emulation_type
        Public Property cls_FileEnableList As FileEnable = New FileEnable Implements IEmulation.cls_FileEnableList
        ''' <summary>
        ''' Each entry of the three assignment lists has an Emulation value and a TaltaBex value.
        ''' Emulation is a CSV column name, or for tasks in text-editor mode a template. TaltaBex is
        ''' the target field. prs_send_order reads the station list, prs_send_tour the tour list and
        ''' prs_send_task the task list.
        ''' </summary>
        Public Property cls_IndividualAssignTour As IndividualAssignTotal = New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        Public Property cls_IndividualAssignStation As IndividualAssignTotal = New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Public Property cls_IndividualAssignTask As IndividualAssignTotal = New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
        Public Property cls_Orderlist As Orderlist = New Orderlist Implements IEmulation.cls_Orderlist
        Public Property cls_Stationlist As Stationlist = New Stationlist Implements IEmulation.cls_Stationlist
        Public Property cls_Tourlist As Tourlist = New Tourlist Implements IEmulation.cls_Tourlist
        Public Property cls_Vehiclelist As Vehiclelist = New Vehiclelist Implements IEmulation.cls_Vehiclelist
        ''' <summary>
        ''' Pause in milliseconds before each file in prs_add_Files.
        ''' </summary>
        Public Property delayTime As Integer Implements IEmulation.delayTime
        Public Property fileexception As FileExceptionList = New FileExceptionList Implements IEmulation.fileexception
        Public Property filename_debug As String Implements IEmulation.filename_debug
        Public Property filename_emulation As String Implements IEmulation.filename_emulation
        Public Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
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
        ''' Set through pus_New. Its url_www, account, key and zip values feed every gateway
        ''' request, and it is passed to each loader and to pusf_Task_delete_all.
        ''' </summary>
        Public Property user As Account = New Account Implements IEmulation.user
        Public Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Public Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Public Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask
        Public Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
        ''' <summary>
        ''' Read by prf_convert_unittype and replaced by puf_Load_UnitTranslationList.
        ''' </summary>
        Public Property cls_UnitTranslationList As UnitTranslationList = New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
        Public Property cls_FMSStatuslist As FMSStatuslist = New FMSStatuslist Implements IEmulation.cls_FMSStatuslist
        ''' <summary>
        ''' Passed with Coordinate_delimiter to every coordinate conversion.
        ''' puf_Load_EmulationConfig overwrites both from cls_EMU, so the constructor's "0" only
        ''' holds until then.
        ''' </summary>
        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter
        Public Property FTP_Server As String Implements IEmulation.FTP_Server
        Public Property FTP_User As String Implements IEmulation.FTP_User
        Public Property FTP_Password As String Implements IEmulation.FTP_Password
        Public Property FTP_Port As String Implements IEmulation.FTP_Port
        Public Property FTP_Version As String Implements IEmulation.FTP_Version

        ''' <summary>
        ''' Full path of the log file, built by puf_Load_EmulationConfig from cls_EMU.dir_log and
        ''' filename_debug. It is Nothing until then, and every log call in this class passes it.
        ''' </summary>
        Dim dir_debug As String
        ''' <summary>
        ''' Stores the shared account, exception list and appliance list through pus_New, then fixes
        ''' the names of the configuration and log files this emulation loads. The vehicle, station,
        ''' tour and order state names stay Nothing, since their loaders here only return True. Any
        ''' exception is written to the debug output and swallowed, so the object is still created,
        ''' possibly with only some of these defaults set.
        ''' </summary>
        Public Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
            Try

                pus_New(user, fileexceptions, applianceList)
                filename_vehicle = Nothing
                filename_stationstate = Nothing
                filename_tourstate = Nothing
                ' These names are later passed with the account to the GlobalFunctions loaders in
                ' the puf_Load methods.
                filename_emulation = "TALNOTIX_EMU_Individual.xml"
                filename_emulation_type = "TALNOTIX_EMU_Individual_Type.xml"
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_Individual_Debug.txt"
                filename_individualAssignListTour = "TALNOTIX_EMU_Individual_AssignList_Tour.xml"
                filename_individualAssignListStation = "TALNOTIX_EMU_Individual_AssignList_Station.xml"
                filename_individualAssignListTask = "TALNOTIX_EMU_Individual_AssignList_Task.xml"
                filename_unitTranslation = "TALNOTIX_EMU_Individual_UnitTranslation.xml"
                Coordinate_format = "0"
                name = "Individual"
                ' With 100 ms before each file, a folder holding 20 files takes at least 2 seconds
                ' per pass.
                delayTime = 100
            Catch ex As Exception
                ' Debug.Write only reaches debug listeners. The emulation log cannot be used yet,
                ' because dir_debug is only set by puf_Load_EmulationConfig.
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Runs forever as a housekeeping loop. In the configured hour, and when AutomaticJobDelete
        ''' is on, it deletes all tasks of the account and logs either the count or the error text.
        ''' Each pass then sleeps Status_interval minutes, or 15 minutes when that value is 0.
        ''' Exceptions are logged and the loop goes on, so the method does not return.
        ''' </summary>
        Public Sub pus_Status() Implements IEmulation.pus_Status
            ' Guard for the deletion. It is cleared after a deletion and set again at any wake-up
            ' during hour 0, since Hour(Now) < 1 only holds from 00:00 to 00:59.
            Dim runonce_delete_aufgabe As Boolean = True

            Do
                Try
                    If Hour(Now) < 1 Then
                        runonce_delete_aufgabe = True
                    End If
                    ' The deletion needs a wake-up that lands inside the configured hour. With the
                    ' 15-minute default there are about four wake-ups per hour.
                    If Hour(Now) = cls_EMU.AutomaticJobDeleteTime AndAlso cls_EMU.AutomaticJobDelete AndAlso runonce_delete_aufgabe Then
                        Dim result As New Result
                        result = GlobalFunctions.pusf_Task_delete_all(user)
                        ' -1 counts as success here, like the "return:=-1" gateway reply checked
                        ' in prs_send_gpx_package. The logged count comes from result.anzahl.
                        If result.[return] = -1 Then
                            GlobalFunctions.puss_log_data(cls_EMU, "Es wurden " & result.anzahl.ToString & " Aufgaben gefunden und gelöscht.", dir_debug, False)
                        Else
                            GlobalFunctions.puss_log_data(cls_EMU, "Es ist ein Problem aufgetreten: " & result.result, dir_debug, False)
                        End If

                        runonce_delete_aufgabe = False
                    End If

                    ' Status_interval is in minutes. A value of 0 falls back to 900000 ms (15
                    ' minutes); a value of 5 gives 5 * 60 * 1000 = 300000 ms.
                    If cls_EMU.Status_interval = 0 Then
                        System.Threading.Thread.Sleep(900000)
                    Else
                        System.Threading.Thread.Sleep(cls_EMU.Status_interval * 60 * 1000)
                    End If

                Catch ex As Exception
                    ' Logging and continuing keeps the loop alive. An exception thrown before the
                    ' sleep means the next pass starts at once.
                    GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                End Try
            Loop
        End Sub

        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            ' wird in individual nicht gemacht. In der Funktion pus_Status wird der call gemacht und dort wird ein sleeper eingebaut. Passt schon so.
            Return True
        End Function
        ''' <summary>
        ''' Polls without end. For each selected emulation type it makes sure the subfolder under
        ''' dir_to_gps exists, hands it to prs_add_Files with the type's number, and then sleeps
        ''' Filewatcher_interval. All files are handled one after another on this thread, type by
        ''' type in list order.
        ''' </summary>
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            ' On Error Resume Next makes a failing statement here skip to the next one instead of
            ' ending the loop, for example when Path.Combine throws because dir_to_gps is Nothing.
            On Error Resume Next
            Do

                For Each et In lst_emulation_type
                    If et.selected Then

                        ' A type folder that was deleted is created again on each pass before it
                        ' is read.
                        If Not IO.Directory.Exists(IO.Path.Combine(cls_EMU.dir_to_gps, et.name)) Then IO.Directory.CreateDirectory(IO.Path.Combine(cls_EMU.dir_to_gps, et.name))

                        prs_add_Files(IO.Path.Combine(cls_EMU.dir_to_gps, et.name), et.number)

                    End If
                Next

                ' Unlike Status_interval, this value is used as milliseconds without conversion.
                ' With 0, Sleep(0) only yields, so the folders are polled continuously.
                System.Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            Loop
        End Sub
        ''' <summary>
        ''' Processes every top-level file of one type folder and dispatches on the type number. The
        ''' file list is taken in full before any file is touched. Files that arrive meanwhile wait
        ''' for the next pass, and deletions by the handlers do not disturb the loop. An exception
        ''' rethrown by a handler lands in this method's catch, is logged, and ends the pass for
        ''' this folder. The remaining files are left for the next poll.
        ''' </summary>
        Private Sub prs_add_Files(directory As String, number As String)
            Try

                Dim filelist As New List(Of IO.FileInfo)

                For Each File In My.Computer.FileSystem.GetFiles(directory, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                    Dim objinfo As New System.IO.FileInfo(File)
                    filelist.Add(objinfo)
                Next

                For Each objinfo As IO.FileInfo In filelist

                    ' Waits delayTime before each file, 100 ms by default.
                    Threading.Thread.Sleep(delayTime)

                    ' Every file goes through pusf_replace_invalid_data with UTF-16
                    ' (Encoding.Unicode) before a handler reads it as CSV.
                    GlobalFunctions.pusf_replace_invalid_data(objinfo, Text.Encoding.Unicode)

                    ' The type number is compared as a string. Any value other than "0", "1" or
                    ' "2" is logged as unprocessable.
                    If number = "0" Then
                        prs_send_order(objinfo.FullName)
                    ElseIf number = "1" Then
                        prs_send_tour(objinfo.FullName)
                    ElseIf number = "2" Then
                        prs_send_task(objinfo.FullName)
                    Else
                        GlobalFunctions.puss_log_data(cls_EMU, "Die Datei konnte nicht verarbeitet werden.", dir_debug, True)
                        ' A file of unknown type is only moved when active_archiv_error is "1".
                        ' Otherwise it stays in the folder and is logged again on every pass.
                        If cls_EMU.active_archiv_error = "1" Then
                            FileCopy(objinfo.FullName, IO.Path.Combine(cls_EMU.dir_archiv_error, objinfo.Name))
                            ' Copy first, then delete. If the copy throws, the file stays, and the
                            ' outer catch ends this folder's pass.
                            objinfo.Delete()
                        End If
                    End If

                Next


            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
            End Try


        End Sub
        ''' <summary>
        ''' Returns the TaltaBex targets of every assignment entry whose Emulation equals the given
        ''' column name. Type "0" reads the station list, "1" the tour list and "2" the task list.
        ''' One column can feed several targets: entries Kunde→name and Kunde→description give
        ''' ["name", "description"] for column Kunde, in list order. An unknown type or an unmapped
        ''' column gives an empty list, so the caller skips that column.
        ''' </summary>
        Private Function prf_get_assigned_worth(type As String, column_emu As String) As List(Of String)
            Try
                Dim lst_string As New List(Of String)
                If type = "0" Then
                    Dim xml = cls_IndividualAssignStation.puf_get_IndividualAssignList("0")
                    For Each setting In xml.IndividualAssignList
                        If setting.Emulation = column_emu Then
                            lst_string.Add(setting.TaltaBex)
                        End If
                    Next
                ElseIf type = "1" Then
                    Dim xml = cls_IndividualAssignTour.puf_get_IndividualAssignList("1")
                    For Each setting In xml.IndividualAssignList
                        If setting.Emulation = column_emu Then
                            lst_string.Add(setting.TaltaBex)
                        End If
                    Next
                ElseIf type = "2" Then
                    Dim xml = cls_IndividualAssignTask.puf_get_IndividualAssignList("2")
                    For Each setting In xml.IndividualAssignList
                        If setting.Emulation = column_emu Then
                            lst_string.Add(setting.TaltaBex)
                        End If
                    Next
                End If

                Return lst_string

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Turns each CSV row into its own order package: a gpx with one route point and type and
        ''' desc set to "TOUR", filled column by column through the type "0" list. The route comment
        ''' is then built from that list's Text_template and the row. Rows go out one by one. If a
        ''' later row fails, earlier rows have already been sent, yet the whole file takes the
        ''' failure path.
        ''' </summary>
        Private Sub prs_send_order(_path As String)

            ' Stays True unless the catch runs. The Finally block reads it to choose between
            ' failure handling and the success archive, and it runs even though the catch
            ' rethrows.
            Dim runit = True

            Try


                Dim individual_type = "0"
                Dim lst_fill As List(Of List(Of cls_name_value)) = Nothing

                ' Used only for the CSV_Column_List check. The mapping itself always asks
                ' prf_get_assigned_worth for type "0".
                Dim IndividualAssignListType = cls_IndividualAssignStation.puf_get_IndividualAssignList(cls_IndividualAssignStation.selectedType)

                Dim keys = IndividualAssignListType.CSV_Column_List
                ' With no column list configured nothing is sent, but runit stays True. The file
                ' is therefore still archived (if enabled) and deleted.
                If Not keys Is Nothing Then

                    ' Each row comes back as a list of cls_name_value items. Their names are
                    ' matched against the Emulation values of the assignment entries.
                    lst_fill = GlobalFunctions.pusf_fill_list_name_value_from_csv(_path, True)

                    For Each row In lst_fill

                        Dim gpx As New GpxPackage.gpx

                        ' The one route point must exist first, because the name, address,
                        ' coordinate, amount and unit cases write into rtept(0).
                        gpx.rte.rtept.Add(New rtept)
                        gpx.rte.type = "TOUR"
                        gpx.desc = "TOUR"


                        For Each col In row

                            Dim lst_mapping = prf_get_assigned_worth(individual_type, col.name)
                            For Each xml As String In lst_mapping


                                ' Targets not listed here are ignored. The same column can hit
                                ' several cases through the mapping list.
                                Select Case xml
                                    Case "name"
                                        GlobalFunctions.puss_log_data(cls_EMU, "Auftrag mit der Nummer(" & col.value & ") im Fileverzeichnis erkannt.", dir_debug, False)
                                        gpx.rte.rtept(0).extensions.label = col.value 'sollte da sein.
                                        gpx.rte.name = col.value    'sollte da sein.
                                    Case "number"
                                        gpx.rte.number = col.value   'sollte da sein.
                                    Case "description"
                                        gpx.extensions.description = col.value 'sollte damit hier ohnehin gespeichert werden.
                                    Case "TourID"
                                        gpx.extensions.TourID = col.value
                                    Case "StationID"
                                        gpx.extensions.StationID = col.value
                                    Case "DeviceID"
                                        gpx.extensions.DeviceID = col.value  'sollte da sein. Info für SC .
                                    Case "street"
                                        gpx.extensions.street = col.value
                                        gpx.rte.rtept(0).extensions.street = col.value
                                    Case "houseNumber"
                                        gpx.extensions.houseNumber = col.value  'o.a. gpx und rt
                                        gpx.rte.rtept(0).extensions.houseNumber = col.value  'o.a. gpx und rt
                                    Case "code"
                                        gpx.extensions.code = col.value  'o.a. gpx und rt
                                        gpx.rte.rtept(0).extensions.code = col.value  'o.a. gpx und rt
                                    Case "city"
                                        gpx.extensions.city = col.value  'o.a. gpx und rt
                                        gpx.rte.rtept(0).extensions.city = col.value  'o.a. gpx und rt
                                    Case "country"
                                        gpx.extensions.country = col.value  'o.a. gpx und rt
                                        gpx.rte.rtept(0).extensions.country = col.value  'o.a. gpx und rt
                                    Case "lat"
                                        ' The column value is passed as both latitude and
                                        ' longitude input, and only the matching half of the
                                        ' result is kept. Lat and lon must therefore each come
                                        ' from their own column, converted with the configured
                                        ' format and delimiter.
                                        Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(col.value, col.value, Coordinate_format, Coordinate_delimiter)
                                        gpx.rte.rtept(0).lat = _send.lat
                                    Case "lon"
                                        Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(col.value, col.value, Coordinate_format, Coordinate_delimiter)
                                        gpx.rte.rtept(0).lon = _send.lon
                                    Case "amount"
                                        gpx.rte.rtept(0).extensions.amount = col.value  'o.a. gpx und rt
                                    Case "unitType"
                                        ' A unit with a translation entry is replaced by its
                                        ' TaltaBex unit. Any other unit passes through unchanged.
                                        gpx.rte.rtept(0).extensions.unitType = prf_convert_unittype(col.value)  'o.a. gpx und rt
                                    Case "due"
                                        Dim time As Date = Nothing
                                        ' A non-empty due value is parsed as a DateTime under the
                                        ' current culture and rewritten as yyyy-MM-dd HH:mm:ss, so
                                        ' a quarter past two in the afternoon becomes 14:15:00. A
                                        ' value that cannot be parsed throws and fails the whole
                                        ' file.
                                        If Not col.value Is Nothing AndAlso Not col.value Is "" Then
                                            time = CType(col.value, DateTime)
                                            gpx.extensions.duetime = time.ToString("yyyy-MM-dd HH:mm:ss")
                                        Else
                                            gpx.extensions.duetime = col.value  'o.a. gpx und rt
                                        End If
                                End Select

                            Next

                        Next

                        ' The comment is the type "0" list's Text_template filled with this row's
                        ' values. prs_send_gpx_package later sends it Base64-encoded as the
                        ' description.
                        gpx.rte.cmt = GlobalFunctions.pusf_fill_text_with_value(cls_IndividualAssignStation.puf_get_IndividualAssignList("0").Text_template, row)

                        ' A set DeviceID means action "send" to that device; Nothing means "save"
                        ' on the gateway only. An empty but present DeviceID still counts as set.
                        If Not gpx.extensions.DeviceID Is Nothing Then
                            prs_send_gpx_package(gpx, user.url_www, "tour", "send")
                            GlobalFunctions.puss_log_data(cls_EMU, "Auftrag mit der Nummer(" & gpx.rte.name & ") an das Gerät " & gpx.extensions.DeviceID & " gesendet.", dir_debug, False)
                        Else
                            prs_send_gpx_package(gpx, user.url_www, "tour", "save")
                            GlobalFunctions.puss_log_data(cls_EMU, "Auftrag mit der Nummer(" & gpx.rte.name & ") an das Gateway gesendet.", dir_debug, False)
                        End If

                    Next

                End If


            Catch ex As Exception
                runit = False
                ' The rethrow reaches prs_add_Files, which logs it. The Finally block below runs
                ' first.
                Throw ex
            Finally
                '13.01.2022 Bei einen Fehler wird statt ins Erfolg ins Fehlerverzeichnis kopiert.
                If runit = False Then
                    ' puss_fail_file gets the file on any failure, including a reply rejected in
                    ' prs_send_gpx_package.
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        GlobalFunctions.puss_fail_file(objinfo, user, cls_EMU)
                    End If
                Else
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        ' The success copy is made only when active_archiv_success is "1". The
                        ' input is deleted either way, so the watcher does not pick it up again.
                        If cls_EMU.active_archiv_success = "1" Then
                            FileCopy(_path, pusf_archive_success_path(cls_EMU, objinfo.Name))
                        End If
                        Kill(_path)
                    End If
                End If


            End Try

        End Sub
        ''' <summary>
        ''' Translates a unit name ignoring case, and the first matching entry wins. For example,
        ''' "KG" against an entry with Emulation "kg" and TaltaBex "Kilogramm" gives "Kilogramm".
        ''' Without a match the input comes back unchanged. A Nothing input throws once the list has
        ''' an entry, which fails the file.
        ''' </summary>
        Private Function prf_convert_unittype(unittype_emulation As String) As String
            Try
                For Each setting In cls_UnitTranslationList.List
                    If setting.Emulation.ToLower = unittype_emulation.ToLower Then
                        Return setting.TaltaBex
                    End If
                Next

                Return unittype_emulation
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Wraps a gpx package in a Send request and posts it through pusf_send to url_www. The
        ''' request carries user.account, user.key and user.zip, the module and action chosen by the
        ''' caller, and the package's DeviceID, name, description and due time. Any reply that does
        ''' not start with "return:=-1" becomes an exception, which the calling method treats as a
        ''' failed file.
        ''' </summary>
        Private Sub prs_send_gpx_package(_gpx As GpxPackage.gpx, url_www As String, modul As String, action As String)
            Try

                Dim _Send As New Send
                With _Send
                    .user = user.account
                    .pwd = user.key
                    .nozlib = user.zip
                    .module = modul
                    .action = action
                    .deviceid = _gpx.extensions.DeviceID
                    ' Any doubled rtept opening or closing tag in the serialized XML is collapsed
                    ' to one, so "<rtept><rtept>…</rtept></rtept>" becomes "<rtept>…</rtept>".
                    .gpxpackage = GlobalFunctions.pusf_default_Serialisieren(_gpx) _
                                  .Replace("<rtept><rtept>", "<rtept>") _
                                  .Replace("</rtept></rtept>", "</rtept>")
                    ' The name is only set when the route has one. Orders take it from the "name"
                    ' column, tours from "TourID".
                    If Not _gpx.rte.name Is Nothing Then .name = _gpx.rte.name
                    ' The comment is sent as Base64 of its UTF-8 bytes, so "Ab" becomes "QWI=". A
                    ' Nothing cmt would make GetBytes throw. The tour path always appends at least
                    ' two line breaks, so its cmt is never Nothing.
                    .description = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(_gpx.rte.cmt))
                    .duetime = _gpx.extensions.duetime

                End With

                ' pusf_send returns the reply as text, and only its prefix is checked.
                Dim status As String = GlobalFunctions.pusf_send(url_www, _Send)
                Dim returnvalue As Integer = 0
                ' A reply other than "return:=-1" means the package was not taken. The exception
                ' sends the file to puss_fail_file.
                If Not status.StartsWith("return:=-1") Then Throw New Exception("Der Auftrag konnte nicht an das Gateway gesendet werden. Antwort: " & status)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Turns a whole CSV file into one tour package. Tour-level number, TourID, StationID,
        ''' DeviceID and due come from the first row only. Every row, the first included, then
        ''' becomes one "info" route point with its own address, coordinates, amount, unit and due
        ''' time. The route comment collects each row's filled template. The package is sent once at
        ''' the end.
        ''' </summary>
        Private Sub prs_send_tour(_path As String)

            Dim runit = True

            Try


                Dim individual_type = "1"

                Dim lst_fill As List(Of List(Of cls_name_value)) = Nothing

                ' Type "1" selects the tour list both here and in every prf_get_assigned_worth
                ' call below.
                Dim IndividualAssignListType = cls_IndividualAssignTour.puf_get_IndividualAssignList("1")

                Dim keys = IndividualAssignListType.CSV_Column_List
                If Not keys Is Nothing Then


                    lst_fill = GlobalFunctions.pusf_fill_list_name_value_from_csv(_path, True)


                    ' An empty file sends nothing but still counts as success, so it is archived
                    ' (if enabled) and deleted.
                    If lst_fill.Count > 0 Then

                        Dim gpx As New GpxPackage.gpx

                        gpx.rte.type = "TOUR"
                        gpx.desc = "TOUR"

                        For Each col In lst_fill.Item(0)
                            Dim lst_mapping = prf_get_assigned_worth(individual_type, col.name)
                            For Each xml As String In lst_mapping
                                Select Case xml
                                    ' "name" has no effect at tour level. The tour is named from
                                    ' TourID, while "name" fills each point's label below.
                                    Case "name"
                                    Case "number"
                                        gpx.rte.number = col.value
                                    ' TourID becomes both the route name and the TourID extension,
                                    ' and every point later copies it.
                                    Case "TourID"
                                        GlobalFunctions.puss_log_data(cls_EMU, "Tour mit der Nummer(" & col.value & ") im Fileverzeichnis erkannt.", dir_debug, False)
                                        gpx.extensions.TourID = col.value
                                        gpx.rte.name = col.value
                                    Case "StationID"
                                        gpx.extensions.StationID = col.value
                                    Case "DeviceID"
                                        gpx.extensions.DeviceID = col.value
                                    Case "due"
                                        Dim time As Date = Nothing
                                        If Not col.value Is Nothing AndAlso Not col.value Is "" Then
                                            time = CType(col.value, DateTime)
                                            gpx.extensions.duetime = time.ToString("yyyy-MM-dd HH:mm:ss")
                                        Else
                                            gpx.extensions.duetime = col.value  'o.a. gpx und rt
                                        End If
                                        Exit Select

                                End Select
                            Next
                        Next

                        ' Second pass over all rows, the first one included, building one point
                        ' per row.
                        For Each setting In lst_fill
                            Dim rtept As New rtept
                            For Each col In setting
                                Dim lst_mapping = prf_get_assigned_worth(individual_type, col.name)
                                For x As Integer = 0 To lst_mapping.Count - 1
                                    ' Type, infotext and TourID are set inside this loop, so they
                                    ' are rewritten with the same values for every mapped target.
                                    ' A row none of whose columns map to a target gets a point
                                    ' with none of them set.
                                    Dim xml = lst_mapping.Item(x)

                                    '02.09.2021 Schreiben des Beschreibungsfeldes, welches durch Auftrag überschrieben wird.
                                    rtept.type = "info"
                                    rtept.extensions.infotext = GlobalFunctions.pusf_fill_text_with_value(cls_IndividualAssignTour.puf_get_IndividualAssignList("1").Text_template, setting)
                                    ' Relies on the first pass having set the tour's TourID.
                                    ' Without a TourID mapping, the points get Nothing.
                                    rtept.extensions.TourID = gpx.extensions.TourID

                                    Select Case xml
                                        Case "number"
                                            rtept.extensions.number = col.value
                                        Case "description"
                                            rtept.description = col.value
                                        Case "StationID"
                                            rtept.extensions.StationID = col.value
                                        Case "DeviceID"
                                            rtept.extensions.DeviceID = col.value
                                        Case "name"
                                            rtept.extensions.label = col.value
                                        Case "street"
                                            rtept.extensions.street = col.value
                                        Case "houseNumber"
                                            rtept.extensions.houseNumber = col.value  'o.a. gpx und rt
                                        Case "code"
                                            rtept.extensions.code = col.value  'o.a. gpx und rt
                                        Case "city"
                                            rtept.extensions.city = col.value  'o.a. gpx und rt
                                        Case "country"
                                            rtept.extensions.country = col.value  'o.a. gpx und rt
                                        ' As in prs_send_order, each coordinate needs its own
                                        ' column, and the other half of the converter result is
                                        ' dropped.
                                        Case "lat"
                                            Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(col.value, col.value, Coordinate_format, Coordinate_delimiter)
                                            rtept.lat = _send.lat
                                        Case "lon"
                                            Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(col.value, col.value, Coordinate_format, Coordinate_delimiter)
                                            rtept.lon = _send.lon
                                        Case "amount"
                                            rtept.extensions.amount = col.value  'o.a. gpx und rt
                                        Case "unitType"
                                            rtept.extensions.unitType = prf_convert_unittype(col.value)  'o.a. gpx und rt
                                        ' Uses the same parse-and-reformat rule as the tour-level
                                        ' due, so the first row's due value sets both.
                                        Case "due"
                                            Dim time As Date = Nothing
                                            If Not col.value Is Nothing AndAlso Not col.value Is "" Then
                                                time = CType(col.value, DateTime)
                                                rtept.extensions.duetime = time.ToString("yyyy-MM-dd HH:mm:ss")
                                            Else
                                                rtept.extensions.duetime = col.value  'o.a. gpx und rt
                                            End If
                                            Exit Select
                                    End Select

                                Next


                            Next
                            ' The point is added even when no column mapped, which keeps one point
                            ' per CSV row.
                            gpx.rte.rtept.Add(rtept)
                            ' += on a Nothing cmt starts from an empty string. With three rows the
                            ' comment holds three filled templates, each followed by two line
                            ' breaks.
                            gpx.rte.cmt += GlobalFunctions.pusf_fill_text_with_value(cls_IndividualAssignTour.puf_get_IndividualAssignList("1").Text_template, setting) & vbNewLine & vbNewLine
                        Next

                        ' Only the first row's DeviceID chooses between "send" and "save".
                        ' DeviceIDs on later rows end up only on their points.
                        If Not gpx.extensions.DeviceID Is Nothing Then
                            prs_send_gpx_package(gpx, user.url_www, "tour", "send")
                        Else
                            prs_send_gpx_package(gpx, user.url_www, "tour", "save")
                        End If

                    End If

                End If


            Catch ex As Exception
                runit = False
                ' Goes to prs_add_Files after the Finally block has handled the file.
                Throw ex
            Finally
                '13.01.2022 Bei einen Fehler wird statt ins Erfolg ins Fehlerverzeichnis kopiert.
                If runit = False Then
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        GlobalFunctions.puss_fail_file(objinfo, user, cls_EMU)
                    End If
                Else
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        ' Success path, as in prs_send_order: optional archive copy, then delete.
                        If cls_EMU.active_archiv_success = "1" Then
                            FileCopy(_path, pusf_archive_success_path(cls_EMU, objinfo.Name))
                        End If
                        Kill(_path)
                    End If
                End If
            End Try


        End Sub
        ''' <summary>
        ''' Public wrapper so other code can run the task import for a single file path, with the
        ''' same archive or failure handling.
        ''' </summary>
        Public Sub puss_send_task(_path As String)

            prs_send_task(_path)
        End Sub
        ''' <summary>
        ''' Sends one task request per CSV row. For each entry of the type "2" list, Texteditor
        ''' "True" means Emulation is a template filled from the row; otherwise Emulation is a
        ''' column name whose value is copied as it is. TaltaBex names the request field. When
        ''' several entries target the same field, the later entry wins. Each request is submitted
        ''' before the next row is built.
        ''' </summary>
        Private Sub prs_send_task(_path As String)
            Dim runit = True
            Try

                Dim lst_fill As List(Of List(Of cls_name_value)) = Nothing

                ' Only checked for Nothing. Its contents are not used.
                Dim attributes As List(Of String) = cls_IndividualAssignTask.puf_get_IndividualAssignList("2").CSV_Column_List

                ' Fetched once per file, and the same list is walked for every row.
                Dim field = cls_IndividualAssignTask.puf_get_IndividualAssignList("2")

                If Not attributes Is Nothing Then

                    lst_fill = GlobalFunctions.pusf_fill_list_name_value_from_csv(_path, True)

                    Dim request As task_set.request
                    For Each row In lst_fill

                        request = New task_set.request
                        With request

                            For Each setting In field.IndividualAssignList

                                ' Texteditor is compared with the string "True". Any other value,
                                ' including an empty one, selects column mode.
                                If setting.Texteditor = "True" Then

                                    ' pusf_fill_text_with_value fills the template in Emulation
                                    ' with this row's values, so one field can combine several
                                    ' columns.
                                    If setting.TaltaBex = "taskid" Then .taskid = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "deviceid" Then .deviceid = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "name" Then .name = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    ' In template mode, a failed coordinate conversion sends "0"
                                    ' instead of failing the file. Column mode below has no such
                                    ' fallback.
                                    Try
                                        If setting.TaltaBex = "lat" Then
                                            Dim value = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                            Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(value, value, Coordinate_format, Coordinate_delimiter)
                                            .lat = _send.lat
                                        End If
                                    Catch ex As Exception
                                        .lat = "0"
                                    End Try

                                    Try
                                        If setting.TaltaBex = "lon" Then
                                            Dim value = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                            Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(value, value, Coordinate_format, Coordinate_delimiter)
                                            .lon = _send.lon
                                        End If
                                    Catch ex As Exception
                                        .lon = "0"
                                    End Try

                                    If setting.TaltaBex = "points" Then .points = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "uniqueid" Then .uniqueid = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "address1" Then .address1 = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "address2" Then .address2 = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "street" Then .street = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "housenumber" Then .housenumber = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "code" Then .code = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "city" Then .city = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "country" Then .country = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "category" Then .category = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "phone" Then .phone = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "mobile" Then .mobile = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "email" Then .email = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)
                                    If setting.TaltaBex = "description" Then .description = GlobalFunctions.pusf_fill_text_with_value(setting.Emulation, row)

                                Else

                                    ' Column mode scans every cell of the row. If a column name
                                    ' occurs twice, both cells are written and the last one wins.
                                    For x As Integer = 0 To row.Count - 1

                                        If setting.Emulation = row(x).name Then

                                            If setting.TaltaBex = "taskid" Then .taskid = row(x).value
                                            If setting.TaltaBex = "deviceid" Then .deviceid = row(x).value
                                            If setting.TaltaBex = "name" Then .name = row(x).value
                                            ' A conversion error here propagates and sends the
                                            ' whole file to the failure path, even though earlier
                                            ' rows were already submitted.
                                            If setting.TaltaBex = "lat" Then
                                                Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(row(x).value, row(x).value, Coordinate_format, Coordinate_delimiter)
                                                .lat = _send.lat
                                            End If
                                            If setting.TaltaBex = "lon" Then
                                                Dim _send = GlobalFunctions.pusf_CoordinatesConverterToGPSFormat(row(x).value, row(x).value, Coordinate_format, Coordinate_delimiter)
                                                .lon = _send.lon
                                            End If
                                            If setting.TaltaBex = "points" Then .points = row(x).value
                                            If setting.TaltaBex = "uniqueid" Then .uniqueid = row(x).value
                                            If setting.TaltaBex = "address1" Then .address1 = row(x).value
                                            If setting.TaltaBex = "address2" Then .address2 = row(x).value
                                            If setting.TaltaBex = "street" Then .street = row(x).value
                                            If setting.TaltaBex = "housenumber" Then .housenumber = row(x).value
                                            If setting.TaltaBex = "code" Then .code = row(x).value
                                            If setting.TaltaBex = "city" Then .city = row(x).value
                                            If setting.TaltaBex = "country" Then .country = row(x).value
                                            If setting.TaltaBex = "category" Then .category = row(x).value
                                            If setting.TaltaBex = "phone" Then .phone = row(x).value
                                            If setting.TaltaBex = "mobile" Then .mobile = row(x).value
                                            If setting.TaltaBex = "email" Then .email = row(x).value
                                            If setting.TaltaBex = "description" Then .description = row(x).value

                                        End If

                                    Next

                                End If

                            Next

                        End With

                        ' prf_request submits the filled request. Its result is not checked here,
                        ' so only an exception from it marks the file as failed.
                        request.prf_request()

                    Next

                End If


            Catch ex As Exception
                runit = False
                ' Reaches prs_add_Files after the Finally block has handled the file.
                Throw ex

            Finally
                '13.01.2022 Bei einen Fehler wird statt ins Erfolg ins Fehlerverzeichnis kopiert.
                If runit = False Then
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        GlobalFunctions.puss_fail_file(objinfo, user, cls_EMU)
                    End If
                Else
                    If IO.File.Exists(_path) Then
                        Dim objinfo As New System.IO.FileInfo(_path)
                        ' Success path, as in the other handlers: optional archive copy, then
                        ' delete.
                        If cls_EMU.active_archiv_success = "1" Then
                            FileCopy(_path, pusf_archive_success_path(cls_EMU, objinfo.Name))
                        End If
                        Kill(_path)
                    End If
                End If
            End Try

        End Sub
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device
        End Sub
        ''' <summary>
        ''' Stores the given account, file-exception list and appliance list on this instance. The
        ''' constructor calls it before setting the file names, and any exception is rethrown to the
        ''' caller.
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
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State
        End Sub
        Public Sub pus_Position() Implements IEmulation.pus_Position
        End Sub
        ''' <summary>
        ''' Replaces the translation list used by prf_convert_unittype with the one read for this
        ''' account from filename_unitTranslation. Errors are rethrown, not logged.
        ''' </summary>
        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
            Try
                cls_UnitTranslationList = GlobalFunctions.pusf_get_UnitTranslationList(user, filename_unitTranslation)
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Must run before the other loaders and the loops. It replaces cls_EMU, copies its
        ''' coordinate format and delimiter into this instance, loads the emulation-type list and
        ''' sets dir_debug. Returns False after logging when anything fails.
        ''' </summary>
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            Try
                cls_EMU = GlobalFunctions.pusf_get_EmulationConfig(user, filename_emulation)
                Coordinate_format = cls_EMU.Coordinate_format
                Coordinate_delimiter = cls_EMU.Coordinate_delimiter

                lst_emulation_type = GlobalFunctions.pusf_get_Emulation_Type_Config(user, filename_emulation_type)

                ' Without a configured log folder, the account's dir_debug becomes the base folder
                ' for the log file.
                If cls_EMU.dir_log Is Nothing Then cls_EMU.dir_log = user.dir_debug

                dir_debug = IO.Path.Combine(cls_EMU.dir_log, filename_debug)
                GlobalFunctions.puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, False)
                Return True

            Catch ex As Exception
                ' If the failure came before dir_debug was set, this call gets the earlier value,
                ' which is Nothing on a first load.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Creates each directory in cls_EMU that is set but missing, skipping Nothing entries. It
        ''' then creates one subfolder per selected emulation type under dir_to_gps, the same
        ''' folders pus_Filewatcher polls. Needs puf_Load_EmulationConfig first. Returns False after
        ''' logging on any error, for example when dir_to_gps is Nothing while a type is selected.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If Not IsNothing(.art_to_gps) Then If Not IO.Directory.Exists(.art_to_gps) Then IO.Directory.CreateDirectory(.art_to_gps)
                    If Not IsNothing(.dir_to_gps) Then If Not IO.Directory.Exists(.dir_to_gps) Then IO.Directory.CreateDirectory(.dir_to_gps)
                    If Not IsNothing(.dir_to_emu) Then If Not IO.Directory.Exists(.dir_to_emu) Then IO.Directory.CreateDirectory(.dir_to_emu)
                    If Not IsNothing(.dir_db) Then If Not IO.Directory.Exists(.dir_db) Then IO.Directory.CreateDirectory(.dir_db)
                    If Not IsNothing(.dir_log) Then If Not IO.Directory.Exists(.dir_log) Then IO.Directory.CreateDirectory(.dir_log)
                    If Not IsNothing(.dir_archiv_success) Then If Not IO.Directory.Exists(.dir_archiv_success) Then IO.Directory.CreateDirectory(.dir_archiv_success)
                    If Not IsNothing(.dir_archiv_error) Then If Not IO.Directory.Exists(.dir_archiv_error) Then IO.Directory.CreateDirectory(.dir_archiv_error)
                End With

                For Each togologin In lst_emulation_type
                    If togologin.selected Then
                        If Not IO.Directory.Exists(IO.Path.Combine(cls_EMU.dir_to_gps, togologin.name)) Then IO.Directory.CreateDirectory(IO.Path.Combine(cls_EMU.dir_to_gps, togologin.name))
                    End If
                Next

                GlobalFunctions.puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug, False)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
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
        ''' <summary>
        ''' An interval of 0 returns at once. Any other value keeps the calling thread in an endless
        ''' loop that only sleeps that many milliseconds, so the method does not return.
        ''' </summary>
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            On Error Resume Next
            If cls_EMU.Fmswatcher_interval = 0 Then Return

            Do

                System.Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval)
            Loop
        End Sub
        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True
        End Function
        ''' <summary>
        ''' Replaces the station, tour and task assignment lists from their three files, in that
        ''' order. If one load throws, the lists before it are already replaced, and the exception
        ''' goes to the caller.
        ''' </summary>
        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
            Try
                cls_IndividualAssignStation = GlobalFunctions.pusf_get_IndividualAssignList(user, filename_individualAssignListStation)
                cls_IndividualAssignTour = GlobalFunctions.pusf_get_IndividualAssignList(user, filename_individualAssignListTour)
                cls_IndividualAssignTask = GlobalFunctions.pusf_get_IndividualAssignList(user, filename_individualAssignListTask)
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    End Class
End Class
