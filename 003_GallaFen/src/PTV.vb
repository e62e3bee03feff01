' Polls an input folder for tour files, turns each file's sectioned KEY=VALUE text into an Export
' object and uploads it as GPX-style route XML. puf_Load_EmulationConfig must run first, because
' it sets cls_EMU and the log path dir_debug that every later step reads;
' puf_Load_EmulationDirectory then creates the configured folders. pus_Filewatcher runs on its own
' thread and calls prs_Add_Files on cls_EMU.dir_to_gps once per pass. prs_Add_Files calls
' prs_Tour_XML_Template_Create for each unlocked file, which runs prs_Load_BCR, builds the XML,
' sends it through prf_Tour_Template_Send, and finally archives and deletes the source file.
' cls_Export is shared instance state rebuilt for each file, and its nested cls_Station converts
' stored Mercator coordinates to decimal-degree strings whenever they are read.
Imports System.IO
Imports System.Text.RegularExpressions

<Serializable()>
Public Class PTV

    <Serializable()>
    Public Class cls_PTV
        Implements IEmulation

        ''' <summary>
        ''' Holds only the file being processed: prs_Tour_XML_Template_Create replaces it with a new
        ''' Export before each parse, and prs_Load_BCR adds stations to it, so without that reset
        ''' the stations of earlier files would pile up in Stationsliste.
        ''' </summary>
        Public cls_Export As New PTV.Export
        ''' <summary>
        ''' Full path of the log file, set only by puf_Load_EmulationConfig from cls_EMU.dir_log and
        ''' filename_debug; until that method succeeds it is Nothing, and that is the path every
        ''' logging call in this class then passes.
        ''' </summary>
        Dim dir_debug As String
        ''' <summary>
        ''' Waited before each file inside prs_Add_Files, so with the constructor's 100 ms a pass
        ''' over 20 files spends at least 2 seconds sleeping; XmlIgnore keeps it out of XML
        ''' serialization.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> Public Property delayTime As Integer Implements IEmulation.delayTime '----- Verzögerung zum nächsten Filestream in  Milisekunden ----

        Public Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
        Public Property filename_status As String Implements IEmulation.filename_status
        Public Property user As New Account Implements IEmulation.user
        Public Property fileexception As New FileExceptionList Implements IEmulation.fileexception

        Public Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
        Public Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
        Public Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
        Public Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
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
        Public Property filename_debug As String Implements IEmulation.filename_debug
        Public Property cls_FileEnableList As New FileEnable Implements IEmulation.cls_FileEnableList

        Public Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
        ''' <summary>
        ''' Unlike cls_IndividualAssignTour, this property and cls_IndividualAssignTask have no New,
        ''' so they stay Nothing until they are assigned from outside.
        ''' </summary>
        Public Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
        Public Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
        Public Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
        Public Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
        Public Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask

#Region " Deklarationen Datenaustausch "

        ' Material ID
        Public Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
        Public Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList

        ' FMS-Status ID
        Public Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist

        ' Koordinatenformat
        Public Property Coordinate_format As String Implements IEmulation.Coordinate_format
        Public Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter

        ' FTP-Einstellungen
        Public Property FTP_Server As String Implements IEmulation.FTP_Server
        Public Property FTP_User As String Implements IEmulation.FTP_User
        Public Property FTP_Password As String Implements IEmulation.FTP_Password
        Public Property FTP_Port As String Implements IEmulation.FTP_Port
        Public Property FTP_Version As String Implements IEmulation.FTP_Version

#End Region

        ''' <summary>
        ''' Stores the caller's objects through pus_New, then fixes the file names this emulation
        ''' uses; filename_orderstate is set to Nothing, and name and delayTime get fixed values.
        ''' </summary>
        Public Sub New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal applianceList As List(Of Appliance))
            Try

                '----- Objekt도rung mit Werten bef黮len ---
                pus_New(user,
                              fileexceptions,
                              applianceList)

                filename_vehicle = "TALNOTIX_EMU_PTV_Devices.xml" '--------- Fahrzeugdaten an System: Koordinaten, ID-Nr.,Funk-Nr.
                filename_stationstate = "TALNOTIX_EMU_PTV_Stationsstatus.xml"   '---- Status der Stationen an GPS (z.B.:angekommen,abgefahren,entladend)
                filename_tourstate = "TALNOTIX_EMU_PTV_Tourstatus.xml"       '---- Status der Touren an GPS (geplant,gestartet,beendet)
                filename_emulation = "TALNOTIX_EMU_PTV.xml"          '---- Emulationsdaten um die Verzeichnisse bereit zu stellen
                filename_orderstate = Nothing
                filename_debug = "TALNOTIX_EMU_PTV_Debug.txt"

                name = "PTV"

                delayTime = 100
            Catch ex As Exception
                ' A failure here reaches only attached debug listeners, because no log path exists
                ' yet; the object is still created, with whatever fields were set before the
                ' error.
                Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
            End Try
        End Sub

        Public Sub pus_Status() Implements IEmulation.pus_Status

        End Sub
        '----- New-Variante - Ziel: Objetk총dentit白 tempor總 kopieren ----
        Public Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
            '----- 1:1 kopie für temporäre Akzess -------

            Me.user = user
            ' Plain assignment, so the List passed as ApplianceList is shared with the caller, and
            ' changes made through either reference are seen by both.
            Me.fileexception = fileexceptions
            Me.Appliancelist = ApplianceList
        End Sub
        '----- Filewatcher muss asyncron sein!! ----
        Public Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
            '----- Wenn es zu eine Exeption (Unterbrechung) in der Software 
            '      kommt, sollte die Software trotzdem weiter laufen: z.B.:
            '      File belegt etc.. :( 
            On Error Resume Next
            ' Never ends, so this method must run on its own thread; On Error Resume Next keeps
            ' the loop going after a failing statement, and prs_Add_Files also catches its own
            ' errors. An interval of 0 makes Sleep only yield, so the passes then run back to
            ' back.
            While (True)
                prs_Add_Files(cls_EMU.dir_to_gps)
                Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
            End While
        End Sub
        Public Sub pus_From_Device() Implements IEmulation.pus_From_Device

        End Sub

        Public Sub pus_Position() Implements IEmulation.pus_Position

        End Sub
        Public Sub pus_Order_State() Implements IEmulation.pus_Order_State

        End Sub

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
        Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
            Return True
        End Function
        '----- Prüfen ob FMS-Datei vorhanden ----
        Public Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
            ' With Fmswatcher_interval 0 the method returns at once; otherwise it only sleeps in
            ' an endless loop and never returns, so it also needs its own thread.
            On Error Resume Next

            If cls_EMU.Fmswatcher_interval = 0 Then Exit Sub

            While (True)
                Threading.Thread.Sleep(cls_EMU.Fmswatcher_interval)
            End While
        End Sub

        Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
            Return True
        End Function

        Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList

            Return True
        End Function

#Region " Function und Sub für den Filewatcherstart "
        '----- Hier wird die Datei geladen: "TALNOTIX_EMU_PTV.xml" -------------------------
        '----- Die Datei muss natürlich vorhanden sein ------------------------------------
        Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
            ' Loads cls_EMU and derives dir_debug; on any exception it returns False and logs with
            ' dir_debug as it stood at that moment, which is Nothing on a first call that fails
            ' before the path is built.
            Try
                ' Replaces cls_EMU as a whole, so the directories, intervals and archive switches
                ' read elsewhere come from this call onward.
                cls_EMU = GlobalFunctions.pusf_get_EmulationConfig(user, filename_emulation)

                ' Falls back to the account's debug directory when the configuration names no log
                ' folder.
                If cls_EMU.dir_log Is Nothing Then
                    cls_EMU.dir_log = user.dir_debug
                End If

                ' For example, a dir_log of "C:\logs" puts the log file directly in that folder
                ' under filename_debug; Path.Combine throws on a Nothing folder, which lands in
                ' the Catch and returns False.
                dir_debug = IO.Path.Combine(cls_EMU.dir_log, filename_debug)
                GlobalFunctions.puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Creates every configured folder that is missing and skips entries left Nothing;
        ''' CreateDirectory also builds missing parent folders. It reads cls_EMU, so it belongs
        ''' after puf_Load_EmulationConfig, and the first folder that fails stops the rest and
        ''' returns False.
        ''' </summary>
        Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
            Try
                With cls_EMU
                    If .art_to_gps IsNot Nothing AndAlso IO.Directory.Exists(.art_to_gps) = False Then IO.Directory.CreateDirectory(.art_to_gps)
                    If .dir_to_gps IsNot Nothing AndAlso IO.Directory.Exists(.dir_to_gps) = False Then IO.Directory.CreateDirectory(.dir_to_gps)
                    If .dir_to_emu IsNot Nothing AndAlso IO.Directory.Exists(.dir_to_emu) = False Then IO.Directory.CreateDirectory(.dir_to_emu)
                    If .dir_db IsNot Nothing AndAlso IO.Directory.Exists(.dir_db) = False Then IO.Directory.CreateDirectory(.dir_db)
                    If .dir_log IsNot Nothing AndAlso IO.Directory.Exists(.dir_log) = False Then IO.Directory.CreateDirectory(.dir_log)
                    If .dir_archiv_success IsNot Nothing AndAlso IO.Directory.Exists(.dir_archiv_success) = False Then IO.Directory.CreateDirectory(.dir_archiv_success)
                    If .dir_archiv_error IsNot Nothing AndAlso IO.Directory.Exists(.dir_archiv_error) = False Then IO.Directory.CreateDirectory(.dir_archiv_error)
                End With

                GlobalFunctions.puss_log_data(cls_EMU, "Emulationsverzeichnis erstellt.", dir_debug)
                Return True
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return False
            End Try
        End Function

#End Region

        '----- Neue Variante zur abfrage, ob die Datei noch im Write prozess ist..... 
        '      Var: 25.02.2008 ----
        Public Function puf_FileInUse(ByVal sFile As String) As Boolean
            ' Probes the file by opening it for binary read/write with an exclusive lock: if
            ' another process still holds it open, for example while writing it, FileOpen throws
            ' and True is returned. The probe also reports True when read/write access is denied
            ' for any other reason. A missing file is logged and reported as not in use.
            If System.IO.File.Exists(sFile) Then
                Try
                    ' FreeFile supplies an unused file number for the FileOpen/FileClose pair, and
                    ' FileClose releases the lock right away.
                    Dim hFile As Integer = FreeFile()
                    FileOpen(hFile, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(hFile)
                Catch
                    Return True
                End Try

                Return False
            Else
                GlobalFunctions.puss_log_data(cls_EMU, "File not found.", dir_debug)
                Return False
            End If
        End Function

        '---- Daten aus dem Standard Excel in die einzelnen Objeckte laden ----
        Public Sub prs_Load_BCR(ByVal pfad As String)
            ' Parses an INI-like file in which "[SECTION]" lines open sections and "KEY=VALUE"
            ' lines follow. [CLIENT] creates the stations, and [COORDINATES] and [DESCRIPTION]
            ' then fill them by line position, not by station number, so [CLIENT] must come first
            ' and the line layouts must match. [VEHICLEDATA] and [UNITS] supply costs and
            ' currency. A missing "=" or comma field raises an index error that aborts the whole
            ' parse.
            Try
                Dim sR As New StreamReader(pfad)
                Dim sText As String = ""
                Dim s_array As New List(Of String)
                Dim s_Array_Line() As String
                Dim i, j As Integer
                Dim s_station As PTV.Export.cls_Station
                i = 0
                j = 0

                Do
                    sText = sR.ReadLine()
                    ' Every "<" and ">" is dropped from each line as it is read, so the values
                    ' cannot form tags once prs_Tour_XML_Template_Create concatenates them into
                    ' XML text.
                    If sText IsNot Nothing Then
                        '------ Sobald der [ aufzeichnen ist wird dieser enfernt
                        s_array.Add(sText.Replace("<", "").Replace(">", ""))
                    End If
                Loop Until (sText Is Nothing)
                sR.Close()

                For i = 0 To s_array.Count - 1

                    If s_array(i) = "[CLIENT]" Then

                        ' j numbers every line after the request line, not only stations: with the
                        ' lines ROUTEID, STATION1, STATION2 the two stations get Nummer "2" and
                        ' "3".
                        j = 1
                        Dim il_i As Integer = i
                        ' The line right below [CLIENT] is taken as the request whatever its key;
                        ' only the text between its first and second "=" is kept, and a line
                        ' without "=" throws.
                        cls_Export.Request = s_array(il_i + 1).Split("=")(1)

                        For il_i = il_i + 2 To s_array.Count - 1
                            ' A "[" anywhere in the line, not only at its start, ends the section.
                            If s_array(il_i).ToString.IndexOf("[") > -1 Then
                                i = il_i - 1
                                Exit For
                            End If

                            s_Array_Line = s_array(il_i).ToString.Split("=")

                            'Eintragen der stationen in die Liste

                            If s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 1) OrElse s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 2) Then
                                s_station = New PTV.Export.cls_Station
                                With s_station
                                    .Nummer = j.ToString
                                    ' The value holds the type and the type number separated by a
                                    ' comma; a value without a comma makes index 1 throw.
                                    .typ = s_Array_Line(1).Split(",")(0)
                                    .typ_number = s_Array_Line(1).Split(",")(1)

                                End With
                                cls_Export.Stationsliste.Add(s_station)

                            ElseIf s_Array_Line(0) = "ROUTEID" Then 'Infos zu Route und Einstellungen zur Routenberechnung           
                                cls_Export.RouteID = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "DEPARTURE" Then
                                cls_Export.Departure = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "TIME" Then
                                cls_Export.Time = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "VEHICLE" Then
                                cls_Export.Vehicle = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "ROUTENAME" Then
                                cls_Export.Routename = s_Array_Line(1)

                            End If

                            ' Counted for every line of the section, including ROUTEID, DEPARTURE
                            ' and the other keys.
                            j += 1
                        Next


                    ElseIf s_array(i) = "[COORDINATES]" Then
                        '----- Eigenschaft X und Y Positionen (Koordinaten) ---
                        '      Wird einfach hinzugefügt 
                        j = 0
                        ' j restarts at 0 and counts every line of this section, so the n-th line
                        ' (counting from 0) writes to station n; one extra or missing line shifts
                        ' all later coordinates, and more lines than stations throw
                        ' ArgumentOutOfRangeException.
                        For il_i = i + 1 To s_array.Count - 1

                            If s_array(il_i).IndexOf("[") > -1 Then
                                i = il_i - 1
                                Exit For
                            End If

                            s_Array_Line = s_array(il_i).Split("=")

                            'Eintragen Coordinaten in die Liste

                            If s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 1) OrElse s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 2) Then
                                ' Stores the raw Mercator text; the conversion to degrees happens
                                ' each time GeoX or GeoY is read.
                                cls_Export.Stationsliste(j).GeoX = s_Array_Line(1).Split(",")(0)
                                cls_Export.Stationsliste(j).GeoY = s_Array_Line(1).Split(",")(1)
                            End If
                            j += 1
                        Next


                    ElseIf s_array(i) = "[DESCRIPTION]" Then
                        '----- Adresse mit Kunde + Infos eintragen ----
                        j = 0
                        ' Uses the same positional pairing as [COORDINATES]: line n describes
                        ' station n.
                        For il_i = i + 1 To s_array.Count - 1

                            If s_array(il_i).IndexOf("[") > -1 Then
                                i = il_i - 1
                                Exit For
                            End If

                            s_Array_Line = s_array(il_i).Split("=")

                            If s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 1) OrElse s_Array_Line(0) = "STATION" & Right(s_Array_Line(0), 2) Then
                                Dim ar_description() As String
                                ' Comma field 0 goes to Land_PLZ, 1 to Kunde, 2 to street and
                                ' house number, 3 to Ruhezeit, and 5 and 6 to Zeitfenster_Von and
                                ' Zeitfenster_Bis; field 4 is skipped, and fewer than seven fields
                                ' throw.
                                ar_description = s_Array_Line(1).Split(",")
                                With cls_Export.Stationsliste(j)
                                    .Land_PLZ = ar_description(0)
                                    .Kunde = ar_description(1)



                                    ' The house number starts at the first digit and keeps the
                                    ' rest of the text, dots stay with the street, and the spaces
                                    ' before the digits are dropped: "Hauptstr. 12a" gives
                                    ' "Hauptstr." and "12a", and "Straße des 17. Juni 5" gives
                                    ' "Straße des" and "17. Juni 5". Text without a digit does not
                                    ' match and is stored whole as the street.
                                    Dim match As Match = Regex.Match(ar_description(2), "(?<strasse>.*?\.*)\s*(?<hausnr>\d+\s*.*)") 'Strasse und Hausnr trennen
                                    If match.Value <> "" Then
                                        .Strasse = match.Groups("strasse").Value
                                        .Strassennummer = match.Groups("hausnr").Value
                                    Else
                                        .Strasse = ar_description(2)
                                    End If

                                    .Ruhezeit = ar_description(3)
                                    .Zeitfenster_Von = ar_description(5)
                                    .Zeitfenster_Bis = ar_description(6)
                                End With

                            End If
                            j += 1
                        Next

                    ElseIf s_array(i) = "[VEHICLEDATA]" Then
                        ' Reads only ROUTECOST, TIMECOST and FIXCOST; other keys are ignored, and
                        ' no station index is involved.
                        For il_i = i + 1 To s_array.Count - 1

                            If s_array(il_i).IndexOf("[") > -1 Then
                                i = il_i - 1
                                Exit For
                            End If
                            s_Array_Line = s_array(il_i).Split("=")
                            If s_Array_Line(0) = "ROUTECOST" Then
                                cls_Export.routecost = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "TIMECOST" Then
                                cls_Export.timecost = s_Array_Line(1)
                            ElseIf s_Array_Line(0) = "FIXCOST" Then
                                cls_Export.fixcost = s_Array_Line(1)
                            End If


                        Next

                    ElseIf s_array(i) = "[UNITS]" Then
                        ' Reads only the CURRENCY key.
                        For il_i = i + 1 To s_array.Count - 1

                            If s_array(il_i).IndexOf("[") > -1 Then
                                i = il_i - 1
                                Exit For
                            End If
                            s_Array_Line = s_array(il_i).Split("=")
                            If s_Array_Line(0) = "CURRENCY" Then
                                cls_Export.currency = s_Array_Line(1)
                            End If

                        Next


                    End If

                Next

            Catch ex As Exception

                ' Any error ends the parse, is logged here and is passed on to the caller.
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Throw

            End Try
        End Sub

        '----- Neue und übernommene Datein übergeben ----
        Public Sub prs_Add_Files(ByVal _dir As String)
            ' Works in two passes: the first lists the top-level files of _dir, deleting ".rtr"
            ' files at once and collecting all others, and the second processes the collected
            ' files. Any exception ends the whole pass after logging, and files not yet reached
            ' stay in place for the next call from pus_Filewatcher.
            Try
                Dim Files As New Dictionary(Of String, String)
                For Each tmp As String In My.Computer.FileSystem.GetFiles(_dir, FileIO.SearchOption.SearchTopLevelOnly)
                    Dim fileinfos As New FileInfo(tmp)
                    ' Extension includes the dot and is compared case-sensitively, so "x.RTR" is
                    ' kept and handled like any other file.
                    If fileinfos.Extension = ".rtr" Then
                        Kill(fileinfos.FullName)
                    Else
                        ' Every file other than ".rtr" is treated as a tour file, whatever its
                        ' extension.
                        Files.Add(fileinfos.FullName, fileinfos.Extension)
                    End If

                Next

                For Each item As KeyValuePair(Of String, String) In Files
                    ' The delay comes before the lock test, which gives a writer that is still
                    ' busy a little more time.
                    Threading.Thread.Sleep(delayTime)
                    Dim fileinfos As New FileInfo(item.Key)
                    ' A locked file is left alone in this pass and tried again in the next one,
                    ' since nothing removes it.
                    If puf_FileInUse(fileinfos.FullName) = False Then
                        '-- delete bad data or characters
                        '-- \xBD = weiger Kasten = ʘ
                        '-- €(EUR)Zeichen aus der Datei entfernen sonst gibt es beim :pusf_send einen Fehler 
                        GlobalFunctions.pusf_replace_invalid_data(fileinfos)
                        ' The full path is passed twice: once as the file to read, and once
                        ' through FileInfo as the file to archive and delete afterwards.
                        prs_Tour_XML_Template_Create(fileinfos.FullName, fileinfos)
                    End If
                Next

            Catch ex As Exception

                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)

            End Try
        End Sub

        ''' <summary>
        ''' Wraps the XML in a Send request that saves a tour, then parses the reply of "key:=value"
        ''' pairs separated by ";". For example, "return:=-1;reason:=ok;jobid1:=42" sets return to
        ''' -1, reason to "ok" and job1 to "42", and parts with any other key are ignored. Returns
        ''' Nothing after logging when the XML does not load, the send fails or the return value is
        ''' not an integer.
        ''' </summary>
        Private Function prf_Tour_Template_Send(_xmlText As String, _fi As FileInfo) As Send
            Dim nSend As New Send
            Try
                Dim xmldoc As New Xml.XmlDocument()
                ' Loading checks that the text is well-formed XML; OuterXml then sends the
                ' document as XmlDocument serializes it again, not the input string.
                xmldoc.Load(New StringReader(_xmlText))


                With nSend

                    .module = "tour"
                    .action = "save"
                    .user = user.account
                    ' Removes every ".bcr" in the name, case-sensitively: "T1.bcr" becomes "T1",
                    ' while "T1.BCR" stays as it is.
                    .name = _fi.Name.Replace(".bcr", "")
                    .pwd = user.key
                    .template = ""
                    .gpxpackage = xmldoc.OuterXml
                    .nozlib = user.zip

                End With

                Dim ergebnis As String = GlobalFunctions.pusf_send(user.url_www, nSend)

                Dim parts() As String = ergebnis.Split(";")
                For x = 0 To parts.Count - 1

                    ' Split with ":=" splits on the whole two-character delimiter, so a value may
                    ' contain ":" or "=" on their own but is cut at a second ":="; a ";" inside a
                    ' value has already been cut by the split above.
                    Dim works() As String = Split(parts(x), ":=")

                    If works(0) = "return" Then

                        ' CInt throws on a non-numeric value, which sends the method into its
                        ' Catch and makes it return Nothing.
                        nSend.[return] = CInt(works(1))

                    End If
                    If works(0) = "reason" Then

                        nSend.reason = works(1)

                    End If
                    If works(0) = "jobid1" Then

                        nSend.job1 = works(1)


                    End If
                Next

                Return nSend
            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                Return Nothing
            End Try
        End Function



        '---- Neue Tourvorlage ins xml abfüllen....    ----
        Public Sub prs_Tour_XML_Template_Create(ByVal _pfad As String, Optional ByVal _fileinfos As FileInfo = Nothing)
            ' erfolg turns False when this method throws, which includes a Nothing result
            ' from the send or a parse error from prs_Load_BCR, and when the reply is other
            ' than -1.
            Dim erfolg As Boolean = True 'Variable um zu sehen ob bei der Verarbeitung alles geklappt hat (kein Fehler). Wenn ja, folgt Verschieben des Files

            ' Rebuilds cls_Export from the file and builds the XML text in four pieces: the head
            ' with its comment, the caption, one rtept per station, and the trailer. It then sends
            ' the text and, in Finally, copies the source file into the error or success archive
            ' when that archive is switched on, then deletes it. _fileinfos is optional in the
            ' signature, but both the send and the Finally read it, so callers pass it.
            Try
                Dim i As Integer = 0  'Haltevariable für Stationsnummer...  
                Dim strgpx, strdata, strTourCaption, strtrailer As String

                strgpx = Nothing : strdata = Nothing
                strTourCaption = Nothing : strtrailer = Nothing


                '----- Daten im Standard Excel in die einzelnen Objekte in der Liste "cls_Export" laden -----------------
                cls_Export = New PTV.Export
                prs_Load_BCR(_pfad)


                Dim strStartZeit As String = ""

                If cls_Export.Stationsliste.Count > 0 Then
                    strStartZeit = cls_Export.Stationsliste(0).Zeitfenster_Von
                End If

                GlobalFunctions.puss_log_data(cls_EMU, "Tour im Fileverzeichnis erkannt.", dir_debug)

                ' The route id appears only inside the cmt text.
                Dim meineTourNr As String = cls_Export.RouteID

                ' The cmt text ends with CR followed by LF.
                strgpx = "<gpx>" +
                       "<name>" & cls_Export.Routename & "</name>" +
                       "<desc>TOUR</desc>" +
                       "<author><name>TaltaBex GmbH</name><email>support@gateway.example</email><link>www.gateway.example</link></author>" +
                       "<copyright>TaltaBex GmbH</copyright>" +
                       "<rte><name>" & cls_Export.Routename & "</name>" +
                       "<cmt>" & "===Neue Tour mit Nummer: " & meineTourNr & vbCrLf


                ' Closes the cmt element opened in strgpx; src is the account, number is always 1
                ' and type is always TOUR.
                strTourCaption = "</cmt>" +
                                 "<src>" & user.account & "</src>" +
                                 "<number>1</number>" +
                                 "<type>TOUR</type>"

                ' Each station becomes one rtept whose description joins the non-empty parts; for
                ' example, Kunde "Müller", Strasse "Hauptstr.", Strassennummer "12a" and PLZ
                ' "12345" give "Müller / Hauptstr. 12a / 12345 ". prs_Load_BCR does not set Ort.
                For i = 0 To cls_Export.Stationsliste.Count - 1
                    With cls_Export.Stationsliste(i)

                        strdata = strdata + " <rtept>"
                        strdata = strdata + "<description>"
                        If .Kunde <> "" And .Kunde <> Nothing Then strdata = strdata + .Kunde + " / "
                        If .Strasse <> "" And .Strasse <> Nothing Then strdata = strdata + .Strasse + " " + .Strassennummer + " / "
                        If .PLZ <> "" And .PLZ <> Nothing Then strdata = strdata + .PLZ + " "
                        If .Ort <> "" And .Ort <> Nothing Then strdata = strdata + .Ort
                        strdata = strdata + "</description>"

                        strdata = strdata + "<extensions>"
                        ' TourID and Nummer both carry the station's position-based Nummer from
                        ' prs_Load_BCR.
                        strdata = strdata + "<TourID>" & .Nummer & "</TourID>"
                        strdata = strdata + "<Nummer>" & .Nummer & "</Nummer>"
                        strdata = strdata + "<country>" & GlobalFunctions.pusf_check_country(GlobalFunctions.pusf_Regex_Replace(.Land)) & "</country>"
                        strdata = strdata + "<code>" & GlobalFunctions.pusf_Regex_Replace(.PLZ) & "</code>"
                        strdata = strdata + "<street>" & GlobalFunctions.pusf_Regex_Replace(.Strasse) & "</street>"
                        strdata = strdata + "<houseNumber>" & .Strassennummer & "</houseNumber>"
                        strdata = strdata + "</extensions></rtept>"

                    End With
                Next

                If strStartZeit <> Nothing Then
                    strStartZeit = strStartZeit.Replace("T", " ")
                End If


                strtrailer = "</rte>" + "</gpx>"


                ' With no stations strdata is still Nothing, which & joins as an empty string, so
                ' the route has no points.
                Dim xmlText As String = strgpx & strTourCaption & strdata & strtrailer

                ' Every "&" in the whole text becomes " und ", so "A&B" becomes "A und B"; an
                ' unescaped "&" would make XmlDocument.Load in prf_Tour_Template_Send reject the
                ' text.
                xmlText = System.Text.RegularExpressions.Regex.Replace(xmlText, "&", " und ")

                Dim sendBCR As Send
                sendBCR = prf_Tour_Template_Send(xmlText, _fileinfos)
                ' Only a reply whose return value is -1 counts as success; any other value marks
                ' the file as failed.
                If sendBCR.[return] = -1 Then
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour wurde erfolgreich ans Gateway gesendet.", dir_debug)
                Else
                    GlobalFunctions.puss_log_data(cls_EMU, "Die Tour konnte nicht ans Gateway gesendet werden. Grund: " & sendBCR.reason, dir_debug, True)
                    erfolg = False
                End If

            Catch ex As Exception
                GlobalFunctions.puss_log_data(cls_EMU, ex, dir_debug)
                erfolg = False

            Finally
                '------ Die Originaldatei bereinigen bzw.. in Archiv speichern ----
                If erfolg = False Then
                    ' A failed file is copied into dir_archiv_error only when that switch is on,
                    ' and it is deleted either way, so the next polling pass does not pick it up
                    ' again. If FileCopy or Kill throws here, the exception leaves this method,
                    ' and prs_Add_Files logs it and ends its pass, which leaves the file for a
                    ' later pass.
                    If System.IO.File.Exists(_fileinfos.FullName) Then

                        If cls_EMU.active_archiv_error_bool = True Then
                            FileCopy(_pfad, IO.Path.Combine(cls_EMU.dir_archiv_error, _fileinfos.Name))
                        End If

                        Kill(_pfad)
                    End If
                Else

                    ' A successful file follows the same pattern with the success archive, whose
                    ' target path comes from pusf_archive_success_path.
                    If System.IO.File.Exists(_fileinfos.FullName) Then

                        If cls_EMU.active_archiv_success_bool = True Then
                            FileCopy(_pfad, pusf_archive_success_path(cls_EMU, _fileinfos.Name))
                        End If

                        Kill(_pfad)
                    End If
                End If
            End Try
        End Sub
        ' --------------------------------------------------------------------------------------------------------------------------

        Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList

            Return True

        End Function

    End Class

#Region "Export"

    ''' <summary>
    ''' Holds one parsed tour file: the request flag, the route fields, costs, currency and the
    ''' ordered station list, all kept as text apart from Request_Bool.
    ''' </summary>
    <Serializable()>
    Public Class Export
        Private _Request As String
        Private _Request_Bool As Boolean

        Public Property Request As String
            Get
                Return _Request
            End Get
            Set(value As String)
                _Request = value

                ' Request_Bool is True only for exactly "TRUE"; "true", "True" and Nothing all
                ' give False.
                If _Request = "TRUE" Then
                    _Request_Bool = True
                Else
                    _Request_Bool = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' Derived from Request and excluded by XmlIgnore, so serialization carries only Request,
        ''' and the flag is rebuilt whenever Request is set.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> Public ReadOnly Property Request_Bool As Boolean
            Get
                Return _Request_Bool
            End Get
        End Property

        Private _RouteID As String
        Private _Departure As String
        Private _time As String

        Public Property RouteID As String
            Get
                Return _RouteID
            End Get
            Set(value As String)
                _RouteID = value
            End Set
        End Property

        Public Property Departure As String
            Get
                Return _Departure
            End Get
            Set(value As String)
                _Departure = value
            End Set
        End Property

        Public Property Time As String
            Get
                Return _time
            End Get
            Set(value As String)
                _time = value
            End Set
        End Property

        Private _vehicle As String

        Public Property Vehicle As String
            Get
                Return _vehicle
            End Get
            Set(value As String)
                _vehicle = value
            End Set
        End Property


        Private _routename As String

        Public Property Routename As String
            Get
                Return _routename
            End Get
            Set(value As String)
                _routename = value
            End Set
        End Property

        Private _routecost As String

        Private _timecost As String

        Private _fixcost As String


        Private _currency As String


        Public Property routecost As String
            Get
                Return _routecost
            End Get
            Set(value As String)
                _routecost = value
            End Set
        End Property


        Public Property timecost As String
            Get
                Return _timecost
            End Get
            Set(value As String)
                _timecost = value
            End Set
        End Property

        Public Property fixcost As String
            Get
                Return _fixcost
            End Get
            Set(value As String)
                _fixcost = value
            End Set
        End Property

        Public Property currency As String
            Get
                Return _currency
            End Get
            Set(value As String)
                _currency = value
            End Set
        End Property
        Private _StationsArray As cls_Station()
        Private _Stationsliste As New List(Of cls_Station)

        ''' <summary>
        ''' Excluded by XmlIgnore, so XML serialization goes through StationsArray instead; the list
        ''' is the working copy, and assigning Nothing here throws at ToArray.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> Public Property Stationsliste As List(Of cls_Station)
            Get
                Return _Stationsliste
            End Get
            Set(value As List(Of cls_Station))
                _StationsArray = value.ToArray
                _Stationsliste = value
            End Set
        End Property

        Public Property StationsArray As cls_Station()
            Get
                ' The array is rebuilt from the list on every read, so stations added to the list
                ' after the last read still show up.
                If _Stationsliste IsNot Nothing Then
                    _StationsArray = _Stationsliste.ToArray
                End If
                Return _StationsArray
            End Get
            Set(value As cls_Station())
                _StationsArray = value
                ' Setting the array replaces the list with a new list built from it, so later
                ' changes to that list do not touch the assigned array; a Nothing array throws.
                _Stationsliste = value.ToList
            End Set
        End Property

        ''' <summary>
        ''' One stop of the route. Most properties store text unchanged, Land_PLZ and Kunde split
        ''' their input into other fields, and GeoX and GeoY convert the stored Mercator values each
        ''' time they are read.
        ''' </summary>
        <Serializable()>
        Public Class cls_Station
            Private _Nummer As String
            Private _typ As String
            Private _typ_number As String
            Private _xPos As String
            Private _yPos As String
            Private _Land_PLZ As String
            Private _Kunde As String
            Private _Land As String
            Private _PLZ As String
            Private _Ort As String
            Private _Strasse As String
            Private _Strassennummer As String
            Private _Zeitfenster_Von As String
            Private _Zeitfenster_Bis As String
            Private _Ruhezeit As String
            Private _Auftragsnummer As String
            ''' <summary>
            ''' PI gets the Double type from its literal; ER, in metres, is the sphere radius that
            ''' both Mercator conversions divide by.
            ''' </summary>
            Const PI = 3.14159265358979
            Const ER As Double = 6371000

            'Mit dieser Methode wird der Mercator-Standard-Datenwert in Grad/Minuten/Hundertstel (dmh) umgewandelt
            ' X=Rechtswert, Y=Hochwert in Mercator-Koordinaten


            Public Property Nummer As String
                Get
                    Return _Nummer
                End Get
                Set(value As String)
                    _Nummer = value
                End Set
            End Property

            Public Property typ As String
                Get
                    Return _typ
                End Get
                Set(value As String)
                    _typ = value
                End Set
            End Property

            Public Property typ_number As String
                Get
                    Return _typ_number
                End Get
                Set(value As String)
                    _typ_number = value
                End Set
            End Property

            Public Property GeoX As String
                Get
                    Dim Datenwert As String = Nothing
                    ' The stored text is converted to Double, packed by mercator2geodmsX and
                    ' unpacked by XBerechnen into decimal degrees, so "1000000" reads as
                    ' "8.993222"; text that is not a number makes the read throw.
                    Datenwert = XBerechnen(mercator2geodmsX(_xPos).ToString)
                    Return Datenwert
                End Get
                Set(value As String)
                    _xPos = value
                End Set
            End Property

            Public Property GeoY As String
                Get
                    Dim Datenwert As String = Nothing
                    ' The stored text goes through mercator2geodmsY, which yields degrees times
                    ' 100000, and then through YBerechnen.
                    Datenwert = YBerechnen(mercator2geodmsY(_yPos).ToString)
                    Return Datenwert
                End Get
                Set(value As String)
                    _yPos = value
                End Set
            End Property

            Public Property Land_PLZ As String
                Get
                    Return _Land_PLZ
                End Get
                Set(value As String)
                    Dim PLZ As Integer
                    ' Splits on spaces: if the first token is an integer it becomes the postcode
                    ' and Land becomes "DE", as in "12345 Berlin"; otherwise the first token is
                    ' Land and the second is the postcode, as in "AT 1010". A single non-numeric
                    ' token throws, and Nothing clears both fields.
                    If value <> Nothing Then

                        Dim ar_plz_land() As String = value.Split(" ")

                        If Integer.TryParse(ar_plz_land(0), PLZ) Then
                            _PLZ = ar_plz_land(0)
                            _Land = "DE"
                        Else
                            _PLZ = ar_plz_land(1)
                            _Land = ar_plz_land(0)
                        End If
                    Else
                        _Land = Nothing
                        _PLZ = Nothing
                    End If
                    _Land_PLZ = value
                End Set
            End Property

            Public Property Kunde As String
                Get
                    Return _Kunde
                End Get
                Set(value As String)
                    Dim ar_kunde_anfuer() As String
                    ' The text before the first "/" becomes Auftragsnummer, and the text after it
                    ' is appended to the existing Kunde, so "4711 / Müller" gives "4711" and
                    ' "Müller". Without a "/" only Auftragsnummer changes, a second assignment
                    ' appends its name directly to the first, text after a second "/" is dropped,
                    ' and Nothing throws.
                    ar_kunde_anfuer = value.Split("/")
                    _Auftragsnummer = ar_kunde_anfuer(0).Trim(" ")
                    If ar_kunde_anfuer.Count > 1 Then
                        _Kunde += ar_kunde_anfuer(1).Trim(" ") + " "
                        _Kunde = _Kunde.Trim(" ")
                    End If
                End Set
            End Property

            Public Property Auftragsnummer As String
                Get
                    Return _Auftragsnummer
                End Get
                Set(value As String)
                    _Auftragsnummer = value
                End Set
            End Property

            Public Property Land As String
                Get
                    Return _Land
                End Get
                Set(value As String)
                    _Land = value
                End Set
            End Property

            Public Property PLZ As String
                Get
                    Return _PLZ
                End Get
                Set(value As String)
                    _PLZ = value
                End Set
            End Property

            Public Property Ort As String
                Get
                    Return _Ort
                End Get
                Set(value As String)
                    _Ort = value
                End Set
            End Property

            Public Property Strasse As String
                Get
                    Return _Strasse
                End Get
                Set(value As String)
                    _Strasse = value
                End Set
            End Property

            Public Property Strassennummer As String
                Get
                    Return _Strassennummer
                End Get
                Set(value As String)
                    _Strassennummer = value
                End Set
            End Property

            Public Property Zeitfenster_Von As String
                Get
                    Return _Zeitfenster_Von
                End Get
                Set(value As String)
                    _Zeitfenster_Von = value
                End Set
            End Property

            Public Property Zeitfenster_Bis As String
                Get
                    Return _Zeitfenster_Bis
                End Get
                Set(value As String)
                    _Zeitfenster_Bis = value
                End Set
            End Property

            Public Property Ruhezeit As String
                Get
                    Return _Ruhezeit
                End Get
                Set(value As String)
                    _Ruhezeit = value
                End Set
            End Property

            Private Function rho() As Double
                ' Degrees per radian, about 57.29578.
                Return 180 / PI
            End Function

            ''' <summary>
            ''' Unpacks a value packed as degrees, two minute digits and three tenth-of-second
            ''' digits into decimal degrees cut to six places: "859356" gives 8 + 59/60 + 356/36000
            ''' = 8.993222. Only six- or seven-character input (one- or two-digit degrees) is read
            ''' this way, and empty input returns "0".
            ''' </summary>
            Private Function XBerechnen(ByVal sIn As String) As String
                Dim sReturn As String
                Dim wertX As Double

                If sIn <> Nothing And sIn <> "" Then
                    Dim strTemp As String
                    Dim dblTemp As Double

                    If Len(sIn) = 7 Then
                        wertX = CDbl(Left(sIn, 2))
                    Else
                        wertX = CDbl(Left(sIn, 1))
                    End If

                    strTemp = Right(sIn, 5)
                    dblTemp = CDbl(Left(strTemp, 2))
                    dblTemp = dblTemp / 60
                    wertX = wertX + dblTemp
                    dblTemp = CDbl(Right(strTemp, 3))
                    dblTemp = dblTemp / 36000
                    wertX = wertX + dblTemp
                    ' Multiplying, truncating with Fix and dividing again cuts the value to six
                    ' decimals without rounding.
                    wertX = wertX * 1000000
                    wertX = Fix(wertX)
                    wertX = wertX / 1000000
                    ' ToString uses the current culture, so a comma decimal separator is replaced
                    ' by a dot.
                    sReturn = Replace(wertX.ToString, ",", ".")


                    Return sReturn

                Else

                    Return 0.0.ToString

                End If


            End Function


            ''' <summary>
            ''' Builds the result as text from the degrees, a dot, the two minute digits and the
            ''' last three digits divided by 0.6 and padded, then parses it back. For example,
            ''' "4812300" gives "48." + "12" + "500" = "48.12500", which is returned as "48.125".
            ''' Empty input returns "0".
            ''' </summary>
            Private Function YBerechnen(ByVal sIn As String) As String
                Dim sReturn As String
                Dim wertY As Double

                If sIn <> Nothing And sIn <> "" Then
                    Dim strTemp As String
                    Dim dblTemp As Double


                    If Len(sIn) = 7 Then
                        sReturn = Left(sIn, 2) & "."
                    Else
                        sReturn = Left(sIn, 1) & "."
                    End If

                    strTemp = Right(sIn, 5)
                    sReturn = sReturn + Left(strTemp, 2)
                    dblTemp = CDbl(Right(strTemp, 3))
                    dblTemp = dblTemp / 0.6


                    ' A result below 100 gets one leading zero and below 10 a second one to
                    ' keep three digits, e.g. "030" / 0.6 = 50 becomes "050".
                    If dblTemp < 100 Then sReturn = sReturn + "0"
                    If dblTemp < 10 Then sReturn = sReturn + "0"
                    ' A fractional result keeps all its digits, with the decimal separator
                    ' removed, e.g. 716.666… is appended as 716666….
                    sReturn = sReturn + Replace(dblTemp.ToString(Globalization.CultureInfo.InvariantCulture), ".", "")
                    ' This string-to-Double conversion uses the invariant culture, so the dot
                    ' is read as the decimal separator whatever the current culture is.
                    wertY = Double.Parse(sReturn, Globalization.CultureInfo.InvariantCulture)
                    ' Cuts the value to six decimals without rounding, as XBerechnen does.
                    wertY = wertY * 1000000
                    wertY = Fix(wertY)
                    wertY = wertY / 1000000

                    ' ToString uses the current culture, so a comma decimal separator is replaced
                    ' by a dot here too.
                    sReturn = wertY.ToString.Replace(",", ".")


                    Return sReturn

                Else

                    Return 0.0.ToString

                End If


            End Function
#Region " Umrechnung mercatorprojektion in gradeinheit dmh (grad, minuten, hundertstel)"
            'Rechnung: 
            'Berechnung der eigentlichen Werte: die Mercatorkoordinaten aus den Koordinaten
            'des Ergebnisformats dmh ergeben sich durch einfache Umkehrung der Formel:
            'y = R*rho*(ln{tan[pi/4 + (x/R)*(rho/2]})
            'x = R*(y/R*rho)
            'X=Rechtswert, Y=Hochwert in Mercator-Koordinaten
            'x,y ist Längen- Breitenangabe
#End Region
            ''' <summary>
            ''' Turns a Mercator easting in metres into degrees, then packs it as degrees,
            ''' two minute digits and three digits of tenths of seconds, as XBerechnen reads
            ''' it. Example: 1000000 m gives 8.99322 degrees, returned as 859356.
            ''' </summary>
            Private Function mercator2geodmsX(ByVal Wert As Double) As Long

                ' Turns metres into tenths of a second of arc, rounded to a whole number by CLng
                ' (halves go to the even neighbour); 1000000 m gives 323756.
                Dim zehntelSek As Long = CLng(Wert * rho() / ER * 36000)
                ' Packs whole degrees × 100000, whole minutes (0–59) × 1000 and the leftover
                ' tenths (0–599), so 323756 gives 8, 59 and 356; for negative input, \ and Mod
                ' give each part the negative sign.
                Return (zehntelSek \ 36000) * 100000 + ((zehntelSek Mod 36000) \ 600) * 1000 + (zehntelSek Mod 600)
            End Function

            Private Function mercator2geodmsY(ByVal Wert As Double) As Long

                ' Inverse Mercator latitude, 2·atan(e^(y/R)) − π/2 in radians, turned into degrees
                ' by rho and scaled by 100000; converting the Double to Long on return rounds to
                ' the nearest unit. Wert 0 gives 0, so YBerechnen receives "0" and returns "0".
                Return 2 * rho() * (Math.Atan(Math.Exp(Wert / ER)) - (PI / 4)) * 100000
            End Function
        End Class
    End Class
#End Region

End Class
