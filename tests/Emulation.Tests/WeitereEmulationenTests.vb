''' <summary>
''' Emulationen 2, 5, 8, 9, 12 und 99 wie in EmulationTests: Eingaben, Threads gegen den Gateway-Stand-in,
''' dann Dateien, Archive und Gateway-Zustand.
''' </summary>
Public Class WeitereEmulationenTests
    Private Const Zwei As String = "{""devices"":[{""id"":""11"",""name"":""LKW 1"",""lat"":""4807.5000"",""lon"":""01131.0000""}," &
        "{""id"":""12"",""name"":""LKW 2"",""lat"":""5233.0000"",""lon"":""01323.0000""}]"

    Private Shared Sub Schreibe(u As Umgebung, name As String, text As String)
        File.WriteAllText(Path.Combine(u.P("ToGPS"), name), text)
    End Sub

    <Fact>
    Public Sub TelematikLite_jede_Zeile_wird_ein_job_save()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "auftraege.txt", "Kunde A;Weg 1;80331;Muenchen;Baustelle Nord;Ring 5;85748;Garching;Kies 16t;Zufahrt Tor 2" & vbCrLf &
                     "Kunde B;Weg 2;90402;Nuernberg;Baustelle Sued;Allee 9;91052;Erlangen;Beton C25;ab 7 Uhr" & vbCrLf)
            Schreibe(u, "kaputt.txt", "Kunde C;Weg 3;10115;Berlin;Bau & Co;Str 1;10117;Berlin;Sand;x" & vbCrLf)
            u.Lade("9", "TelematikLite")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").SequenceEqual({"auftraege.txt"}) AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_kaputt.txt"})))
            Dim jobs = u.State()("jobs").ToList
            Assert.Equal({"Kies 16t job/save", "Beton C25 job/save"}, jobs.Select(Function(j) j("name").ToString & " " & j("action").ToString))
            Assert.Contains("<city>Garching</city><street>Ring 5</street>", jobs(0)("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub TachoPlus_NFC_Eintraege_werden_RFID_Dateien()
        Dim f = Function(id As String, name As String, dev As String, zeit As String, data As String) _
            "{""id"":""" & id & """,""deviceid"":""" & dev & """,""filename"":""" & name & """,""writetime"":""" & zeit & """,""data"":""" & data & """,""read"":""0""}"
        Using u As New Umgebung(Zwei & ",""files"":[" & f("1", "nfc_1.txt.user_raw", "11", "15.12.2026 10:00:01", "04A1B2C3") & "," &
                f("2", "nfcjson_2.txt.user_raw", "12", "", "{\""tag\"":\""04D5E6F7\"",\""ts\"":\""15.12.2026 10:05:02\""}") & "," &
                f("4", "bericht.pdf", "11", "15.12.2026 10:00:00", "x") & "]}")
            u.Lade("8", "TachoPlus")
            u.Starte("pus_Filewatcher")
            Try
                Assert.True(u.Warte(Function() u.Dateien("ToEmu").Length = 2), u.Protokoll())
                Assert.Equal({"RFID_20261215_100001.CSV", "RFID_20261215_100502.CSV"}, u.Dateien("ToEmu"))
                Assert.Equal("04A1B2C3;15.12.2026;10:00:01;11", File.ReadAllText(Path.Combine(u.P("ToEmu"), "RFID_20261215_100001.CSV")).Trim)
                Assert.Equal("04D5E6F7;15.12.2026;10:05:02;12", File.ReadAllText(Path.Combine(u.P("ToEmu"), "RFID_20261215_100502.CSV")).Trim)
                Assert.Equal("110", String.Concat(u.State()("files").Select(Function(x) x("read").ToString)))
            Finally
                For Each leer In Directory.GetFiles(Environment.CurrentDirectory, "RFID_20261215_*.CSV")
                    File.Delete(leer)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NorviFen_mtp_com_Nachricht_und_Sendung_und_Antwort_vom_Geraet()
        Using u As New Umgebung(Zwei & ",""messages"":[{""id"":""5"",""deviceid"":""12"",""data"":""Ware ist da"",""dir"":""from"",""read"":""0"",""ts"":""15.12.2026 10:00:00""}]}")
            Schreibe(u, "msg.xml", "<mtp-com sender=""dispo"" receipient=""11;"" sent=""20261215T0900"" v=""1""><message id=""M1"">Bitte anrufen</message></mtp-com>")
            Schreibe(u, "ship.xml", "<mtp-com sender=""dispo"" receipient=""12;"" v=""1""><shipment mc=""SH-7"" type=""1"">" &
                     "<station nr=""1"" type=""load"" tmf=""20261216T0800"">Lager Nord" & vbLf & "Hafenstr. 1" & vbLf & "D 20457" & vbLf & "Hamburg</station>" &
                     "<station nr=""2"" type=""unload"" tmf=""20261216T1400"">Kunde Sued" & vbLf & "Marktplatz 3" & vbLf & "D 30159" & vbLf & "Hannover</station></shipment></mtp-com>")
            Schreibe(u, "kaputt.xml", "<mtp-com receipient=""12;""><shipment mc=""SH-8"" /></mtp-com>")
            u.Lade("2", "NorviFen")
            u.Starte("pus_Filewatcher", "pus_From_Device")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_kaputt.xml"}) AndAlso u.Dateien("ToEmu").Length = 1), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS").Concat(u.Dateien("Success")).Concat(u.Dateien("ToEmu"))))
            Dim st = u.State()
            Assert.Equal("11 Bitte anrufen", st("messages").Where(Function(m) m("dir").ToString = "to").Select(Function(m) m("deviceid").ToString & " " & m("data").ToString).Single)
            Dim job = st("jobs").Single
            Assert.Equal({"SH-7", "12", "tour/send"}, {job("uniqueid").ToString, job("deviceid").ToString, job("action").ToString})
            Assert.Contains("<code>20457</code><street>Hafenstr. 1</street><city>Hamburg</city>", job("gpxpackage").ToString)
            Dim antwort = File.ReadAllText(Path.Combine(u.P("ToEmu"), u.Dateien("ToEmu")(0)))
            Assert.StartsWith("Freitext_12_", u.Dateien("ToEmu")(0))
            Assert.Contains("<mtp-com", antwort)
            Assert.Equal("1", st("messages")(0)("read").ToString)
        End Using
    End Sub
End Class
