''' <summary>
''' Ein Test je Emulation aus Konto.emulation: Eingabedateien in ToGPS, die Threads der Emulation gegen
''' den Gateway-Stand-in, danach Ausgabedateien, Archive (eine fehlerhafte Datei geht den Fehlerweg)
''' und Gateway-Zustand.
''' </summary>
Public Class EmulationTests
    ''' <summary>
    ''' Gateway seed without its closing brace. Each test appends "}" or adds further top-level
    ''' arrays such as messages, jobs or statuschanges before closing it. Its single "]" ends the
    ''' devices array, which the device-21 test replaces.
    ''' </summary>
    Private Const Zwei As String = "{""devices"":[{""id"":""11"",""name"":""LKW 1"",""lat"":""4807.5000"",""lon"":""01131.0000"",""pos"":""0,0,0,0,0,0,40,90""}," &
        "{""id"":""12"",""name"":""LKW 2"",""lat"":""5233.0000"",""lon"":""01323.0000"",""pos"":""0,0,0,0,0,0,10,180""}]"

    Private Shared Sub Schreibe(u As Umgebung, name As String, text As String)
        File.WriteAllText(Path.Combine(u.P("ToGPS"), name), text)
    End Sub

    ''' <summary>
    ''' Builds one Station element of tour T100 with a fixed departure and GeoX 11.5 / GeoY 48.1.
    ''' The id fills StationID, Ort and Text, and nr fills Nummer.
    ''' </summary>
    Private Shared Function Station(id As String, nr As Integer) As String
        Return "<Station><StationID>" & id & "</StationID><TourID>T100</TourID><Typ>1</Typ><Nummer>" & nr & "</Nummer><Ort>Ort " & id &
            "</Ort><Abfahrt>2026-12-16T08:00:00</Abfahrt><GeoX>11.5</GeoX><GeoY>48.1</GeoY><Text>Halt " & id & "</Text></Station>"
    End Function

    <Fact>
    Public Sub CLogistic_Exportdateien_gehen_als_Nachricht_und_Tour_ans_Gateway()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "Freitext_101.xml", "<Export><Freitext_zum_Fahrzeug><NachrichtID>101</NachrichtID><FahrzeugID>12</FahrzeugID><Text>Rampe 3 + 4 = 50%</Text></Freitext_zum_Fahrzeug></Export>")
            Schreibe(u, "Tour_T100.xml", "<Export><Tour><TourID>T100</TourID><Tournummer>100</Tournummer><FahrzeugID>11</FahrzeugID></Tour>" &
                     Station("S1", 1) & Station("S2", 2) & "<Sendpos><SendposID>P1</SendposID><LadeStationID>S1</LadeStationID></Sendpos></Export>")
            Schreibe(u, "Tour_ohne_Station.xml", "<Export><Tour><TourID>T300</TourID><FahrzeugID>11</FahrzeugID></Tour></Export>")
            u.Lade("1", "CLogistic")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").Contains("GPS_1_Tour_ohne_Station.xml")))
            ' Each accepted input leaves a confirmation in ToEmu, named after its message id or
            ' its tour id.
            Assert.Equal({"Freitextmeldung_101.imp", "TourstatusT100.imp"}, u.Dateien("ToEmu"))
            Dim st = u.State()
            ' Text containing "+", "%" and spaces must reach the gateway unchanged.
            Assert.Equal("Rampe 3 + 4 = 50%", st("messages").Single(Function(m) m("deviceid").ToString = "12")("data").ToString)
            ' Single also shows that the tour without stations created no job.
            Dim job = st("jobs").Single()
            Assert.Equal({"T100", "11"}, {job("uniqueid").ToString, job("deviceid").ToString})
            ' The gpx package includes the second station as well.
            Assert.Contains("<StationID>S2</StationID>", job("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_Tour_fuer_zugeordnetes_Fahrzeug_geht_an_sein_Geraet()
        ' Adds device 21 by replacing the closing bracket of the devices array.
        Using u As New Umgebung(Zwei.Replace("]", ",{""id"":""21"",""name"":""LKW 21"",""lat"":""5333.0000"",""lon"":""00959.0000""}]") & "}")
            ' This mapping translates the tour's FahrzeugID "HH-SZ 21" to gateway device 21.
            File.WriteAllText(Path.Combine(u.P("cfg"), "TALNOTIX_EMU_CLogistic_Devices.xml"), "<Vehiclelist><Vehicles><TaltaBex>21</TaltaBex><Emulation>HH-SZ 21</Emulation></Vehicles></Vehiclelist>")
            Schreibe(u, "Tour_T100.xml", "<Export><Tour><TourID>T100</TourID><Tournummer>100</Tournummer><FahrzeugID>HH-SZ 21</FahrzeugID></Tour>" & Station("S1", 1) & "<Sendpos /></Export>")
            u.Lade("1", "CLogistic")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1), u.Protokoll())
            Assert.Equal("21", u.State()("jobs").Single()("deviceid").ToString)
            ' Device 21's lat 5333.0000 becomes 53 + 33/60 = 53.55, written with four decimals.
            Assert.Contains("<Latitude>53.5500</Latitude>", File.ReadAllText(Path.Combine(u.P("ToEmu"), "TourstatusT100.imp")))
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_nicht_lesbare_Tour_geht_ueber_GPS_1_bis_3_ins_Fehlerarchiv()
        ' Differs from the readable T100 tour by lacking Tournummer and by carrying a Sendpos
        ' weight of 1200,5; the test expects every reading attempt to fail.
        Dim tour = "<Export><Tour><TourID>T200</TourID><FahrzeugID>11</FahrzeugID></Tour>" & Station("S1", 1) & "<Sendpos><Gewicht>1200,5</Gewicht></Sendpos></Export>"
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "Tour_kaputt.xml", tour)
            u.Lade("1", "CLogistic")
            u.Starte("pus_Filewatcher")

            ' Waits 400 steps of 200 ms (80 s) instead of the default 20 s. This leaves room for
            ' the attempts that rename the file GPS_1_ up to GPS_3_ before it is moved.
            Assert.True(u.Warte(Function() u.Dateien("Error").Length = 1, 400), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS")))
            Assert.Empty(u.Dateien("ToGPS"))
            ' After the last attempt the file lands in Error under its original name with a
            ' leading underscore, and its content is unchanged.
            Assert.Equal({"_Tour_kaputt.xml"}, u.Dateien("Error"))
            Assert.Equal(tour, File.ReadAllText(Path.Combine(u.P("Error"), "_Tour_kaputt.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_Geraetedaten_werden_Importdateien()
        ' The gpx is embedded in a JSON string, so its attribute quotes are escaped as \".
        Dim gpx = "<gpx><rte><rtept lat=\""48.1\"" lon=\""11.5\""><extensions><StationID>S1</StationID></extensions></rtept><rtept lat=\""48.2\"" lon=\""11.6\""><extensions><StationID>S2</StationID></extensions></rtept></rte><extensions><TourID>T100</TourID><uniqueid>S1</uniqueid></extensions></gpx>"
        ' Each device has one "pos" key, so inserting before it gives both devices an fms block
        ' and a two-day timesheet. Messages, job 5 and one status change on job 5 follow.
        Using u As New Umgebung(Zwei.Replace("""pos""", """fms"":{""ODOMETER_MAX"":""1234.5""},""timesheet"":[{""work"":60,""drive"":240,""rest"":0,""pause"":45,""date"":""15.12.2026""},{""work"":1,""drive"":2,""rest"":3,""pause"":4,""date"":""14.12.2026""}],""pos""") &
                ",""messages"":[{""id"":""7"",""deviceid"":""12"",""data"":""Stau"",""dir"":""from"",""read"":""0""}]" &
                ",""jobs"":[{""jobid"":""5"",""deviceid"":""11"",""uniqueid"":""T100"",""gpxpackage"":""" & gpx & """}]" &
                ",""statuschanges"":[{""name"":""Angekommen"",""time"":""2026-12-15 16:40:00"",""jobid"":""5"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""601"",""read"":""0"",""pos"":""2"",""jobid"":""5""}}]}")
            ' Maps the gateway status name Angekommen to 5. The next file maps the FMS key
            ' ODOMETER_MAX to 1.
            File.WriteAllText(Path.Combine(u.P("cfg"), "TALNOTIX_EMU_CLogistic_Stationsstatus.xml"), "<Stationlist><Station><TaltaBex>Angekommen</TaltaBex><Emulation>5</Emulation></Station></Stationlist>")
            File.WriteAllText(Path.Combine(u.P("cfg"), "TALNOTIX_EMU_CLogistic_FMSStatus.xml"), "<FMSStatuslist><FMSStatus><TaltaBex>ODOMETER_MAX</TaltaBex><Emulation>1</Emulation></FMSStatus></FMSStatuslist>")
            u.Lade("1", "CLogistic")
            ' Five threads are started, each on its own result of pusf_DeepClone, and all of them
            ' write into ToEmu.
            u.Starte("pus_Position", "pus_From_Device", "pus_Order_State", "pus_FMSStatus", "pus_Status")

            ' Prefixes are used because most names carry a varying suffix; Station_601.imp is
            ' named after jobstatusid 601.
            Dim praefixe = {"GeoPos11_", "GeoPos12_", "Freitext_12_", "Station_601.imp", "FMSStatus_11_", "Fahrerzeitkonto11_"}
            Assert.True(u.Warte(Function() praefixe.All(Function(p) u.Dateien("ToEmu").Any(Function(f) f.StartsWith(p)))), String.Join(" ", u.Dateien("ToEmu")))
            ' With extensions pos "2", the expected StationID is S2, the second rtept of job 5's
            ' gpx.
            Dim station = File.ReadAllText(Path.Combine(u.P("ToEmu"), "Station_601.imp"))
            Assert.Contains("<StationID>S2</StationID>", station)
            Assert.Contains("<Status>5</Status>", station)
            ' Device 11's 4807.5000 gives 48 + 7.5/60 = 48.125.
            Assert.Contains("<Latitude>48.1250</Latitude>", File.ReadAllText(Path.Combine(u.P("ToEmu"), u.Dateien("ToEmu").First(Function(f) f.StartsWith("GeoPos11_")))))
            ' The status change and the message must both be marked read on the gateway once they
            ' are processed.
            Assert.True(u.Warte(Function() u.State()("statuschanges")(0)("extensions")("read").ToString = "1" AndAlso u.State()("messages")(0)("read").ToString = "1"))
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_unlesbare_Datei_haelt_die_folgenden_nicht_auf()
        Using u As New Umgebung(Zwei & "}")
            For Each n In {"101", "102"}
                Schreibe(u, "Freitext_" & n & ".xml", "<Export><Freitext_zum_Fahrzeug><NachrichtID>" & n & "</NachrichtID><FahrzeugID>12</FahrzeugID><Text>Rampe 3</Text></Freitext_zum_Fahrzeug></Export>")
            Next
            ' Truncates whichever file GetFiles lists first, which need not be Freitext_101.xml.
            File.WriteAllText(Directory.GetFiles(u.P("ToGPS"))(0), "<Export><Freitext_zum_Fahrzeug>")
            u.Lade("1", "CLogistic")
            u.Starte("pus_Filewatcher")

            ' The broken file is renamed GPS_1_, and the intact one is archived.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1 AndAlso u.Dateien("ToGPS").Single().StartsWith("GPS_1_")), u.Protokoll())
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_abgelehnte_Nachricht_wird_mit_ihrer_Nummer_bestaetigt()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "Freitext_101.xml", "<Export><Freitext_zum_Fahrzeug><NachrichtID>101</NachrichtID><FahrzeugID>12</FahrzeugID><Text>Rampe 3</Text></Freitext_zum_Fahrzeug></Export>")
            u.Lade("1", "CLogistic")
            ' url_www ends in "?", so trimming it yields the gateway base. Posting {"fail":…} to
            ' its _state path sets up the rejection after Lade and before any thread starts.
            Call New Net.WebClient().UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Konto gesperrt""}")
            u.Starte("pus_Filewatcher")

            ' The rejected input is renamed (Like "GPS_?_" allows any single-character count), and
            ' a confirmation still appears in ToEmu.
            Assert.True(u.Warte(Function() u.Dateien("ToEmu").Length = 1 AndAlso u.Dateien("ToGPS").Length = 1 AndAlso u.Dateien("ToGPS")(0) Like "GPS_?_Freitext_101.xml"), u.Protokoll())
            Assert.Equal("Freitextmeldung_101.imp", u.Dateien("ToEmu").Single)
            ' The confirmation carries the gateway's rejection text.
            Assert.Contains("Konto gesperrt", File.ReadAllText(Path.Combine(u.P("ToEmu"), "Freitextmeldung_101.imp")))
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_Zeitkonto_ohne_Antwort_eines_Geraets_haelt_die_anderen_nicht_auf()
        ' Device 11's timesheet holds non-numeric work values.
        Using u As New Umgebung(Zwei.Replace("""name"":""LKW 1""", """name"":""LKW 1"",""timesheet"":[{""work"":""x""},{""work"":""x""}]") & "}")
            u.Lade("1", "CLogistic")
            u.Starte("pus_Status")

            Assert.True(u.Warte(Function() u.Dateien("ToEmu").Any(Function(f) f.StartsWith("Fahrerzeitkonto12_"))), u.Protokoll())
            ' This is checked only at the moment device 12's file has appeared.
            Assert.DoesNotContain(u.Dateien("ToEmu"), Function(f) f.StartsWith("Fahrerzeitkonto11_"))
        End Using
    End Sub

    <Fact>
    Public Sub CLogistic_zwei_Nachrichten_einer_Abfrage_werden_zwei_Dateien()
        ' Builds one unread incoming message for device 12.
        Dim m = Function(id As String, text As String) "{""id"":""" & id & """,""deviceid"":""12"",""data"":""" & text & """,""dir"":""from"",""read"":""0""}"
        Using u As New Umgebung(Zwei & ",""messages"":[" & m("7", "Stau") & "," & m("8", "Abfahrt") & "]}")
            u.Lade("1", "CLogistic")
            u.Starte("pus_From_Device")

            Assert.True(u.Warte(Function() u.State()("messages").All(Function(x) x("read").ToString = "1")))
            ' One Freitext_12_ file is written per message, not one per query.
            Assert.Equal(2, u.Dateien("ToEmu").Count(Function(f) f.StartsWith("Freitext_12_")))
        End Using
    End Sub

    <Fact>
    Public Sub SAP_Auftragszeile_wird_Job_und_Status_wird_Statusdatei()
        ' Seeds job 9, whose gpx carries TourID 4700 and StationID 0005, together with a
        ' Zugestellt status change on that job.
        Using u As New Umgebung(Zwei & ",""jobs"":[{""jobid"":""9"",""gpxpackage"":""<gpx><extensions><TourID>4700</TourID><StationID>0005</StationID></extensions></gpx>""}]" &
                ",""statuschanges"":[{""name"":""Zugestellt"",""time"":""2026-12-15 09:10:00"",""jobid"":""9"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""701"",""read"":""0"",""pos"":"""",""jobid"":""9""}}]}")
            ' Pipe-separated order line. The first three fields form the job key, and fields four
            ' and five hold date and time; the NL_kaputt line has only three fields.
            Schreibe(u, "NL_4711.txt", "4711|0010|0001|20261215|073000|50667|Koeln|Domkloster|4|Herr|Max|Kiosk|EG|Zeitung|A1|25|Klingeln|GP-100|Nachlieferung" & vbCrLf)
            Schreibe(u, "NL_4712.txt", "4712|0020|0001|20261215|080000|40213|Duesseldorf|Koenigsallee|12|Frau|Erika|Laden|OG|Blatt|B2|10|Hof|GP-200|Nachlieferung" & vbCrLf)
            Schreibe(u, "NL_kaputt.txt", "4713|0030|0001" & vbCrLf)
            u.Lade("3", "SAP")
            u.Starte("pus_Filewatcher", "pus_Order_State")

            ' The short file is renamed GPS_1_, and the status change produces the single ToEmu
            ' file.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_NL_kaputt.txt"}) AndAlso u.Dateien("ToEmu").Length = 1))
            ' The file name joins 4700, 0005 and 0001. The content adds 20261215 and 091000 taken
            ' from "2026-12-15 09:10:00", then the status name.
            Assert.Equal("4700|0005|0001|20261215|091000|Zugestellt|", File.ReadAllText(Path.Combine(u.P("ToEmu"), "470000050001.txt")))
            Dim st = u.State()
            ' Skip(1) drops the seeded job 9 on the assumption that new jobs are appended after
            ' it. 20261215 and 073000 become "2026-12-15 07:30:00".
            Assert.Equal({"4711 0010 0001 2026-12-15 07:30:00", "4712 0020 0001 2026-12-15 08:00:00"}, st("jobs").Skip(1).Select(Function(j) j("uniqueid").ToString & " " & j("duetime").ToString).OrderBy(Function(s) s))
            ' The processed status change must be marked read.
            Assert.Equal("1", st("statuschanges")(0)("extensions")("read").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub SAP_Auftrag_mit_spitzer_Klammer_im_Freitext_wird_gesendet()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "NL_4711.txt", "4711|0010|0001|20261215|073000|50667|Koeln|Domkloster|4|Herr|Max|Kiosk|EG|Zeitung|A1|25|Menge < 30|GP-100|Nachlieferung" & vbCrLf)
            u.Lade("3", "SAP")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1), u.Protokoll())
            ' The "<" is removed, leaving the two spaces that surrounded it.
            Assert.Contains("Menge  30", u.State()("jobs").Single()("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub SAP_abgelehnter_Auftrag_geht_den_Fehlerweg()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "NL_4711.txt", "4711|0010|0001|20261215|073000|50667|Koeln|Domkloster|4|Herr|Max|Kiosk|EG|Zeitung|A1|25|Klingeln|GP-100|Nachlieferung" & vbCrLf)
            u.Lade("3", "SAP")
            ' Sets up the same rejection as in the CLogistic test.
            Call New Net.WebClient().UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Konto gesperrt""}")
            u.Starte("pus_Filewatcher")

            ' Unlike the CLogistic test, no confirmation is asserted, only the GPS_1_ rename and
            ' an empty Success.
            Assert.True(u.Warte(Function() u.Dateien("ToGPS").SequenceEqual({"GPS_1_NL_4711.txt"})), u.Protokoll())
            Assert.Empty(u.Dateien("Success"))
        End Using
    End Sub

    <Fact>
    Public Sub Transdata_Textnachrichten_hin_und_zurueck()
        Using u As New Umgebung(Zwei & ",""messages"":[{""id"":""1"",""deviceid"":""11"",""data"":""Beladen"",""dir"":""from"",""read"":""0""}]}")
            For Each n In {"31", "32"}
                ' vehicleExternalId is "1" plus the second digit of n, so "31" gives 11 and "32"
                ' gives 12.
                Schreibe(u, "tm_" & n & ".xml", "<data><vehicleExternalId>1" & n.Substring(1) & "</vehicleExternalId><registrationNo>HH-" & n & "</registrationNo><textmessage><message>Text " & n & "</message></textmessage></data>")
            Next
            ' The textmessage element is empty, so this file is expected to fail.
            Schreibe(u, "tm_kaputt.xml", "<data><vehicleExternalId>12</vehicleExternalId><textmessage /></data>")
            u.Lade("4", "Transdata")
            u.Starte("pus_Filewatcher", "pus_From_Device")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_tm_kaputt.xml"}) AndAlso u.Dateien("ToEmu").Length = 1))
            Dim st = u.State()
            ' Messages sent to devices have dir "to", while the seeded one has "from".
            Assert.Equal({"11:Text 31", "12:Text 32"}, st("messages").Where(Function(m) m("dir").ToString = "to").Select(Function(m) m("deviceid").ToString & ":" & m("data").ToString).OrderBy(Function(s) s))
            Dim antwort = File.ReadAllText(Path.Combine(u.P("ToEmu"), u.Dateien("ToEmu")(0)))
            ' The single ToEmu file is device 11's reply "Beladen", together with its latitude
            ' 4807.5000 written as 48.1250.
            Assert.Contains("Beladen</text>", antwort)
            Assert.Contains("<latitude>48.1250</latitude>", antwort)
            Assert.True(u.Warte(Function() u.State()("messages")(0)("read").ToString = "1"))
        End Using
    End Sub

    <Fact>
    Public Sub Transdata_abgelehnte_Nachricht_geht_den_Fehlerweg()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "tm_31.xml", "<data><vehicleExternalId>11</vehicleExternalId><registrationNo>HH-31</registrationNo><textmessage><message>Text 31</message></textmessage></data>")
            u.Lade("4", "Transdata")
            Dim wc As New System.Net.WebClient
            ' Makes the gateway refuse the message before the watcher starts.
            wc.UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Geraet nicht erreichbar""}")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("ToGPS").SequenceEqual({"GPS_1_tm_31.xml"})), u.Protokoll())
            Assert.Empty(u.Dateien("Success"))
        End Using
    End Sub

    <Fact>
    Public Sub Transdata_drei_Nachrichten_einer_Abfrage_werden_drei_Dateien()
        Dim m = Function(id As String, text As String) "{""id"":""" & id & """,""deviceid"":""11"",""data"":""" & text & """,""dir"":""from"",""read"":""0""}"
        ' Three unread messages for device 11 come back in one gateway answer.
        Using u As New Umgebung(Zwei & ",""messages"":[" & m("1", "Beladen") & "," & m("2", "Abfahrt") & "," & m("3", "Entladen") & "]}")
            u.Lade("4", "Transdata")
            u.Starte("pus_From_Device")

            Assert.True(u.Warte(Function() u.State()("messages").All(Function(x) x("read").ToString = "1")))
            ' Counts files, so each message must yield its own file.
            Assert.Equal(3, u.Dateien("ToEmu").Length)
        End Using
    End Sub

    <Fact>
    Public Sub Transdata_unlesbare_Datei_haelt_die_folgenden_nicht_auf()
        Using u As New Umgebung(Zwei & "}")
            For Each n In {"31", "32"}
                Schreibe(u, "tm_" & n & ".xml", "<data><vehicleExternalId>11</vehicleExternalId><textmessage><message>Text " & n & "</message></textmessage></data>")
            Next
            ' Die zuerst gelistete Datei wird noch geschrieben und ist darum unvollständig.
            File.WriteAllText(Directory.GetFiles(u.P("ToGPS"))(0), "<data><vehicleExternalId>11</vehicleExternalId><textmess")
            u.Lade("4", "Transdata")
            u.Starte("pus_Filewatcher")

            ' Only the intact file is archived, and the truncated one is left for another attempt.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1), u.Protokoll())
        End Using
    End Sub

    <Fact>
    Public Sub Transporeon_Touren_gehen_als_tour_send()
        Using u As New Umgebung(Zwei & "}")
            For Each t In {"TR-1|11", "TR-2|12"}
                ' "TR-1|11" splits into the tour id and the vehicle id.
                Dim a = t.Split("|"c)
                ' Station A has a full address, while B has only a city.
                Schreibe(u, a(0) & ".xml", "<tisys><tour id=""" & a(0) & """><vehicle_id>" & a(1) & "</vehicle_id><start_date>2026-12-16</start_date><start_time>06:00</start_time><shipments><shipment id=""S"">" &
                         "<station id=""A""><address>Werkstr. 3</address><zip>01067</zip><city>Dresden</city><country_id>DE</country_id></station><station id=""B""><city>Hamburg</city></station></shipment></shipments></tour></tisys>")
            Next
            ' TR-3 has no shipments and is expected to fail.
            Schreibe(u, "TR-3.xml", "<tisys><tour id=""TR-3""><vehicle_id>12</vehicle_id></tour></tisys>")
            u.Lade("6", "Transporeon")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_TR-3.xml"})))
            Dim jobs = u.State()("jobs").OrderBy(Function(j) j("uniqueid").ToString).ToList
            ' Both tours become tour/send jobs, keyed by tour id and addressed to their vehicle.
            Assert.Equal({"TR-1 11 tour/send", "TR-2 12 tour/send"}, jobs.Select(Function(j) j("uniqueid").ToString & " " & j("deviceid").ToString & " " & j("action").ToString))
            ' start_date and start_time are merged into the duetime "2026-12-16 06:00".
            Assert.Equal("2026-12-16 06:00", jobs(0)("duetime").ToString)
            ' The whole address "Werkstr. 3" becomes station A's street, followed directly by
            ' station B's rtept.
            Assert.Contains("<street>Werkstr. 3</street></extensions></rtept><rtept>", jobs(0)("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub Transporeon_unlesbare_Datei_geht_den_Fehlerweg()
        Using u As New Umgebung(Zwei & "}")
            ' Truncated XML.
            Schreibe(u, "TR-4.xml", "<tisys><tour id=""TR-4""><vehicle_id>11</vehicle_id>")
            u.Lade("6", "Transporeon")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("ToGPS").SequenceEqual({"GPS_1_TR-4.xml"})), u.Protokoll())
        End Using
    End Sub

    <Fact>
    Public Sub PTV_bcr_Dateien_gehen_als_tour_save_und_rtr_werden_entfernt()
        Using u As New Umgebung(Zwei & "}")
            For Each n In {"1", "2"}
                ' Each .bcr is INI-like: CLIENT names the route and its stations, and COORDINATES
                ' and DESCRIPTION hold one line per station.
                Schreibe(u, "R-" & n & ".bcr", String.Join(vbCrLf, "[CLIENT]", "REQUEST=PLAN", "ROUTEID=R-" & n, "ROUTENAME=Tour " & n, "STATION1=LOAD,1", "STATION2=UNLOAD,2",
                    "[COORDINATES]", "STATION1=842000,4900000", "STATION2=846000,4948000", "[DESCRIPTION]",
                    "STATION1=D 76131,1001 / Depot,Durlacher Allee 12,30,x,06:00,08:00", "STATION2=D 68159,1002 / Markt,Marktplatz 1,15,x,09:00,11:00", ""))
            Next
            ' An .rtr file lies beside R-1; the empty ToGPS at the end shows that it was removed.
            Schreibe(u, "R-1.rtr", "berechnet")
            ' Has no ROUTEID and a control character in ROUTENAME.
            Schreibe(u, "R-kaputt.bcr", "[CLIENT]" & vbCrLf & "REQUEST=PLAN" & vbCrLf & "ROUTENAME=Tour" & ChrW(1) & vbCrLf)
            u.Lade("7", "PTV")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("Error").Length = 1))
            Assert.Empty(u.Dateien("ToGPS"))
            ' The failing .bcr goes to Error under its own name, with no GPS_ rename and no
            ' leading underscore.
            Assert.Equal({"R-kaputt.bcr"}, u.Dateien("Error"))
            Dim jobs = u.State()("jobs").OrderBy(Function(j) j("name").ToString).ToList
            ' Job names come from ROUTEID.
            Assert.Equal({"R-1 tour/save", "R-2 tour/save"}, jobs.Select(Function(j) j("name").ToString & " " & j("action").ToString))
            ' "Durlacher Allee 12" is split into street and house number.
            Assert.Contains("<street>Durlacher Allee</street><houseNumber>12</houseNumber>", jobs(0)("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub PTV_Tour_mit_unvollstaendiger_Beschreibung_geht_ins_Fehlerarchiv()
        Using u As New Umgebung(Zwei & "}")
            ' The description line has only postal code and name, without the address and time
            ' fields of a complete line.
            Schreibe(u, "R-3.bcr", String.Join(vbCrLf, "[CLIENT]", "REQUEST=PLAN", "ROUTEID=R-3", "STATION1=LOAD,1", "[DESCRIPTION]", "STATION1=D 76131,1001 / Depot", ""))
            u.Lade("7", "PTV")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Error").Length = 1), u.Protokoll())
            Assert.Empty(u.Dateien("Success"))
            ' No job reaches the gateway.
            Assert.Empty(u.State()("jobs"))
        End Using
    End Sub

    <Fact>
    Public Sub PTV_abgelehnte_Tour_geht_ins_Fehlerarchiv()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "R-4.bcr", String.Join(vbCrLf, "[CLIENT]", "REQUEST=PLAN", "ROUTEID=R-4", "STATION1=LOAD,1", "[DESCRIPTION]", "STATION1=D 76131,1001 / Depot,Durlacher Allee 12,30,x,06:00,08:00", ""))
            u.Lade("7", "PTV")
            ' Sets up the rejection before the watcher starts.
            Call New Net.WebClient().UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Konto gesperrt""}")
            u.Starte("pus_Filewatcher")

            ' A rejected tour goes to Error directly under its original name.
            Assert.True(u.Warte(Function() u.Dateien("Error").SequenceEqual({"R-4.bcr"})), u.Protokoll())
            Assert.Empty(u.Dateien("Success"))
        End Using
    End Sub
End Class
