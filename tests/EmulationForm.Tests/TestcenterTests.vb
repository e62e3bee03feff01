Imports System.Configuration

''' <summary>Das Testcenter, geöffnet wie sein Knopf im Kontoformular es öffnet, gegen den Gateway-Stand-in.</summary>
Public Class TestcenterTests

    ''' <summary>
    ''' Casts whatever Programm.Feld finds under the given name on the form to the control type a
    ''' step needs, so the steps below can reach the grids and editors of the Testcenter.
    ''' </summary>
    Private Shared Function T(Of X)(f As Form, name As String) As X
        Return CType(Programm.Feld(f, name), X)
    End Function

    ' Die Einstellungen des Programms auf diesen Testlauf richten (der Testhost liest die .config des Programms nicht).
    Private Shared Sub Einstellung(name As String, wert As String)
        ' The settings class is looked up by name in the program's assembly and read through
        ' reflection, with NonPublic in the flags, so the test can write to it without a
        ' compile-time reference to the type.
        Dim t = GetType(Start).Assembly.GetType("LandaNex.My.MySettings")
        ' Writes through the SettingsBase indexer on the shared Default instance, so every later
        ' read of that setting in the same process sees the test value.
        CType(t.GetProperty("Default", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), SettingsBase)(name) = wert
    End Sub

    <Fact>
    Public Sub Laden_Position_Dateiliste_gelesen_Download_und_Auftragsanhaenge()
        ' The same hash is both the account key in the JSON state and the second constructor
        ' argument, so only the password "kennwort" loads the account; the step at 54 enters
        ' "falsch" to get the error asserted at 83.
        Dim md5 = GlobalFunctions.pusf_Md5("kennwort")
        Dim anhang = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("JPEG"))
        Using pr As New Programm("{""key"": """ & md5 & """, ""devices"": [{""id"": ""100"", ""name"": ""LKW 1"", ""lat"": ""5230.5000"", ""lon"": ""01322.2500""}, {""id"": ""102186"", ""name"": ""LKW 2""}]," &
                                 """files"": [{""id"": ""1"", ""deviceid"": ""100"", ""filename"": ""auftrag.txt"", ""data"": ""Hallo"", ""read"": ""0""}, {""id"": ""2"", ""deviceid"": ""100"", ""filename"": ""tour.txt"", ""data"": ""Welt"", ""read"": ""0""}]," &
                                 """jobs"": [{""jobid"": ""7"", ""deviceid"": ""102186""}], ""statuschanges"": [{""jobid"": ""7"", ""deviceid"": ""102186"", ""name"": ""erledigt"", ""time"": ""2026-12-15 10:00:00"", ""extensions"": {""jobstatusid"": ""1"", ""read"": ""0"", ""data"": """ & anhang & """}}]}", md5)
            ' Both Testcenter URLs point to the same address, so the test does not depend on which
            ' of them the button code chooses.
            Einstellung("TestcenterUrlWww", pr.Url & "?")
            Einstellung("TestcenterUrlLive", pr.Url & "?")
            ' Every working folder lies under the run's own directory, so the files the buttons
            ' write can be found and checked at 101 to 109.
            Einstellung("TestcenterDirTalnotix", pr.P("TALNOTIX"))
            Einstellung("TestcenterDirTemp", pr.P("temp"))
            Einstellung("TestcenterDirTmp", pr.P("tmp"))
            Einstellung("TestcenterDirSupport", pr.P("support"))
            ' Winsped: die Fahrernachricht aus OUT_20220920114655.TXT, die Quittung kommt nach support/In.
            Directory.CreateDirectory(pr.P("support/In"))
            Directory.CreateDirectory(pr.P("support/Out"))
            File.WriteAllText(pr.P("support/Out/OUT_20220920114655.TXT"), "20|20220920|1146|100|55|Fahrertext=Bitte melden|" & vbCrLf)
            ' C_log. Fahrerzeitkonto: CLogistic schreibt je Gerät ein Zeitkonto nach dir_to_emu und schläft dann Status_interval Minuten.
            Directory.CreateDirectory(pr.P("clog"))
            ' 1440 minutes makes the loop sleep for a day after its first round, so during the
            ' test each device gets exactly one time account file (the two awaited at 77).
            Programm.EmulationsDatei("TALNOTIX_EMU_CLogistic.xml", New GallaFen.Emulation With {.dir_to_emu = pr.P("clog"), .Status_interval = 1440, .FTP_Password = "ftp"})
            Directory.CreateDirectory(pr.P("temp"))
            Directory.CreateDirectory(pr.P("tmp"))
            File.WriteAllText(pr.P("temp/test.bcr"), String.Join(vbCrLf, "[CLIENT]", "REQUEST=PLAN", "ROUTEID=R-1", "ROUTENAME=Tour 1", "STATION1=LOAD,1", "STATION2=UNLOAD,2",
                "[COORDINATES]", "STATION1=842000,4900000", "STATION2=846000,4948000", "[DESCRIPTION]",
                "STATION1=D 76131,1001 / Depot,Durlacher Allee 12,30,x,06:00,08:00", "STATION2=D 68159,1002 / Markt,Marktplatz 1,15,x,09:00,11:00", ""))
            ' The device folder follows the pattern name (id), here for device 100, the device
            ' that owns both files of the state.
            Directory.CreateDirectory(pr.P("TALNOTIX/LKW 1 (100)/IN/TEMPIN"))
            ' Geo Koord.: Aufgaben aus KDRTest2.csv (Dezimalgrad) über die Zuordnungsliste der Aufgaben im Konfigurationsordner.
            File.WriteAllText(pr.P("temp/KDRTest2.csv"), "Nr;Name;Lat;Lon" & vbCrLf & "A1;Kunde Eins;53.55;10.5" & vbCrLf & "A2;Kunde Zwei;54.3167;10.1333" & vbCrLf)
            ' Maps the CSV columns Nr, Name, Lat and Lon onto the task fields uniqueid, name, lat
            ' and lon, which the assertion at 100 reads back.
            File.WriteAllText(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Individual_AssignList_Task.xml"), Zuordnung("2", "Nr=uniqueid", "Name=name", "Lat=lat", "Lon=lon"))
            ' The lambdas capture the variable rather than its value, so klick only works once the
            ' step at 53 has set tc.
            Dim tc As frm_TALNOTIX_Testcenter = Nothing
            ' Written inside UI steps and asserted only after Ablauf returns.
            Dim geraete = 0, dateien = 0
            ' Builds one click step per control name; tc is read when the step runs, not when it
            ' is built.
            Dim klick = Function(name As String) Programm.Tu(Sub() Programm.Klick(Programm.Feld(tc, name)))
            ' BtnCheck "Testcenter" ist nur in der Domäne des Herstellers sichtbar: sein Click läuft hier direkt.
            pr.Ablauf(Programm.Tu(Sub() Programm.Klick(Programm.Feld(pr.StartForm, "btn_config"))),
                      Programm.Sobald(Of frm_TALNOTIX_Account)(Sub(a) Programm.Ausloesen(Programm.Feld(a, "BtnCheck"))),
                      Programm.Sobald(Of frm_TALNOTIX_Testcenter)(Sub(f)
                                                                     ' Keeps the form for the later steps. The wrong
                                                                     ' password makes the first upb_load fail with the
                                                                     ' message checked at 83.
                                                                     tc = f
                                                                     T(Of UltraTextEditor)(tc, "ute_password").Text = "falsch"
                                                                 End Sub),
                      klick("upb_load"), pr.Meldung(),
                      Programm.Tu(Sub()
                                      ' Second load with the correct password; the device count
                                      ' and the first-row selection happen in the same step,
                                      ' before anything else can change the grid.
                                      T(Of UltraTextEditor)(tc, "ute_password").Text = "kennwort"
                                      Programm.Klick(Programm.Feld(tc, "upb_load"))
                                      geraete = T(Of UltraGrid)(tc, "udg_device").Rows.Count
                                      ' Row 0 has to be device 100, because the position message
                                      ' asserted at 85 is device 100's latitude and longitude.
                                      T(Of UltraGrid)(tc, "udg_device").ActiveRow = T(Of UltraGrid)(tc, "udg_device").Rows(0)
                                  End Sub),
                      klick("UltraButton1"), pr.Meldung(), pr.Meldung(), pr.Meldung(),
                      Programm.Tu(Sub()
                                      ' Lists the files, then selects the first one, which the
                                      ' read, unread and read clicks that follow act on.
                                      Programm.Klick(Programm.Feld(tc, "upb_execute"))
                                      dateien = T(Of UltraGrid)(tc, "udg_result").Rows.Count
                                      T(Of UltraGrid)(tc, "udg_result").ActiveRow = T(Of UltraGrid)(tc, "udg_result").Rows(0)
                                  End Sub),
                      klick("upb_set_read"), pr.Meldung(), klick("upb_set_unread"), pr.Meldung(), klick("upb_set_read"), pr.Meldung(),
                      klick("UltraButton3"), klick("upb_TachoPlusExecute"), klick("upb_PTV"), klick("UltraButton2"), klick("UltraButton4"),
                      Programm.Tu(Sub()
                                      ' Der Handler bleibt in der Endlosschleife von pus_Status (wie im Dienst): der Klick läuft
                                      ' darum auf einem eigenen Hintergrund-Thread statt auf dem des Formulars.
                                      Dim knopf = Programm.Feld(tc, "BtnFahrerzeitkonto")
                                      ' Background thread, so the never-ending handler cannot keep
                                      ' the test process alive once the run ends.
                                      Call New Threading.Thread(Sub() Programm.Ausloesen(knopf)) With {.IsBackground = True}.Start()
                                  End Sub),
                      Function() Directory.GetFiles(pr.P("clog"), "Fahrerzeitkonto*.imp").Length = 2,
                      klick("upb_download_selected"),
                      klick("BtnJobGetstatus"),
                      Programm.KeineMeldung(),
                      Programm.Tu(Sub() tc.Close()),
                      Programm.Tu(Sub() Application.OpenForms.OfType(Of frm_TALNOTIX_Account).First().Close()))
            ' The first message comes from the load with the wrong password.
            Assert.Contains("Fehler beim laden der Accountdaten", pr.Meldungen(0))
            Assert.Equal(2, geraete)
            ' Messages 1 to 3 come from UltraButton1; the first one pairs the two coordinates of
            ' device 100 with " - ".
            Assert.Equal("|5230.5000 - 01322.2500", pr.Meldungen(1))
            Assert.Equal(3, pr.Meldungen.Skip(1).Take(3).Count(Function(m) m.Contains(" - ")))
            Assert.Equal(2, dateien)
            Dim st = pr.Zustand()
            ' The file ends up read because the last of the three clicks was upb_set_read.
            Assert.Equal("1", CStr(st("files")(0)("read")))
            ' Turns each recorded call into "module/action", adding "/mode" only when the call has
            ' a mode; a call with only module tour and action save becomes "tour/save".
            Dim aufrufe As List(Of String) = st("calls").Select(Function(c) CStr(c("module")) & "/" & CStr(c("action")) & If(c("mode") Is Nothing, "", "/" & CStr(c("mode")))).ToList()
            ' Two set_read clicks and one set_unread click must each send exactly one call.
            Assert.Equal(2, Enumerable.Count(aufrufe, Function(a) a = "talnotix/set_read"))
            Assert.Equal(1, Enumerable.Count(aufrufe, Function(a) a = "talnotix/set_unread"))
            ' Exactly two calls of each kind are expected. That is the same number as the devices
            ' in the state and the .imp files awaited in the run.
            Assert.Equal(2, Enumerable.Count(aufrufe, Function(a) a = "timesheet/get/gps"))
            Assert.Equal(2, Enumerable.Count(aufrufe, Function(a) a = "timesheet/get/fms"))
            Assert.Contains("talnotix/list_talnotix", aufrufe)
            ' Die Tourvorlage aus test.bcr geht als tour/save mit ihren beiden Stationen.
            Dim tour = st("calls").Single(Function(c) CStr(c("module")) = "tour" AndAlso CStr(c("action")) = "save")
            Assert.Contains("Durlacher Allee", CStr(tour("gpxpackage")))
            Assert.Contains("Marktplatz", CStr(tour("gpxpackage")))
            ' uniqueid comes back Base64-encoded; the coordinates come back in degrees and
            ' minutes. For example, 53.55 becomes 5333.0000 (0.55 × 60 = 33 minutes) and 54.3167
            ' becomes 5419.0020 (0.3167 × 60 = 19.002).
            Assert.Equal({"A1 5333.0000 01030.0000", "A2 5419.0020 01007.9980"}, st("tasks").Select(Function(a) Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(a("uniqueid")))) & " " & CStr(a("lat")) & " " & CStr(a("lon"))))
            ' After the import the CSV no longer exists.
            Assert.False(File.Exists(pr.P("temp/KDRTest2.csv")))
            Assert.Contains(st("messages"), Function(m) CStr(m("deviceid")) = "100" AndAlso CStr(m("data")) = "Bitte melden")
            Assert.StartsWith("115|", File.ReadAllText(Directory.GetFiles(pr.P("support/In"), "Message_Send_*.txt").Single()))
            Assert.Contains("<FahrzeugID>102186</FahrzeugID>", File.ReadAllText(Directory.GetFiles(pr.P("clog"), "Fahrerzeitkonto102186_*.imp").Single()))
            ' The list of all files is only the failure message for the two Assert.True checks, so
            ' a miss shows where the downloads went.
            Dim alle = String.Join(", ", Directory.GetFiles(pr.Dir, "*", SearchOption.AllDirectories))
            Assert.True(Directory.GetFiles(pr.P("TALNOTIX"), "auftrag.txt", SearchOption.AllDirectories).Length = 1, alle)
            Assert.Equal("Hallo", File.ReadAllText(Directory.GetFiles(pr.P("TALNOTIX"), "auftrag.txt", SearchOption.AllDirectories).Single()))
            ' The attachment file name ends in _7, the job id of the status change.
            Assert.True(Directory.GetFiles(pr.P("tmp"), "Anhang*_7.jpg").Length = 1, alle)
            Assert.Equal("JPEG", File.ReadAllText(Directory.GetFiles(pr.P("tmp"), "Anhang*_7.jpg").Single()))
        End Using
    End Sub
End Class
