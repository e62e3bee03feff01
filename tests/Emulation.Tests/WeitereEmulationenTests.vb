''' <summary>
''' Emulationen 2, 5, 8, 9, 12 und 99 wie in EmulationTests: Eingaben, Threads gegen den Gateway-Stand-in,
''' dann Dateien, Archive und Gateway-Zustand.
''' </summary>
Public Class WeitereEmulationenTests
    ''' <summary>
    ''' Gateway state shared by these tests: two devices, 11 and 12, with positions in degree-minute
    ''' form. The JSON object is left open, so every use appends either "}" or further arrays such
    ''' as files, messages, jobs or statuschanges before the closing brace.
    ''' </summary>
    Private Const Zwei As String = "{""devices"":[{""id"":""11"",""name"":""LKW 1"",""lat"":""4807.5000"",""lon"":""01131.0000""}," &
        "{""id"":""12"",""name"":""LKW 2"",""lat"":""5233.0000"",""lon"":""01323.0000""}]"

    ''' <summary>
    ''' Places an input file in the environment's ToGPS directory. Most tests write their inputs
    ''' before Starte. The individual CSV test also writes one while the watcher runs, to see it
    ''' picked up.
    ''' </summary>
    Private Shared Sub Schreibe(u As Umgebung, name As String, text As String)
        File.WriteAllText(Path.Combine(u.P("ToGPS"), name), text)
    End Sub

    ''' <summary>
    ''' Emulation 9 reads semicolon lines of ten fields, and each complete line must become a
    ''' job/save named after field 9. A file with any short line goes to ToGPS with the prefix
    ''' GPS_1_, even when an earlier line of it was already sent.
    ''' </summary>
    <Fact>
    Public Sub TelematikLite_jede_Zeile_wird_ein_job_save()
        Using u As New Umgebung(Zwei & "}")
            ' Both lines are complete: customer, street, postcode and city, then the site name,
            ' street, postcode and city, the load text and a note.
            Schreibe(u, "auftraege.txt", "Kunde A;Weg 1;80331;Muenchen;Baustelle Nord;Ring 5;85748;Garching;Kies 16t;Zufahrt Tor 2" & vbCrLf &
                     "Kunde B;Weg 2;90402;Nuernberg;Baustelle Sued;Allee 9;91052;Erlangen;Beton C25;ab 7 Uhr" & vbCrLf)
            ' Only three fields, so the whole file must fail.
            Schreibe(u, "kaputt.txt", "Kunde C;Weg 3;10115" & vbCrLf)
            ' Die zweite Zeile ist zu kurz: die Datei geht trotz gesendeter erster Zeile den Fehlerweg.
            Schreibe(u, "gemischt.txt", "Kunde D;Weg 4;20095;Hamburg;Lager;Kai 1;21129;Hamburg;Sand 8t;x" & vbCrLf & "Kunde E;Weg 5;10115" & vbCrLf)
            u.Lade("9", "TelematikLite")
            u.Starte("pus_Filewatcher")

            ' Success must hold exactly the good file, and ToGPS the two failing ones, renamed and
            ' listed in name order, before any state is read.
            Assert.True(u.Warte(Function() u.Dateien("Success").SequenceEqual({"auftraege.txt"}) AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_gemischt.txt", "GPS_1_kaputt.txt"})))
            ' The first line of gemischt.txt was sent before its second line failed, so its job
            ' "Sand 8t" is dropped here to compare only the good file's jobs.
            Dim jobs = u.State()("jobs").Where(Function(j) j("name").ToString <> "Sand 8t").ToList
            ' Jobs keep the order of the lines: "Kies 16t" from line one, "Beton C25" from line
            ' two.
            Assert.Equal({"Kies 16t job/save", "Beton C25 job/save"}, jobs.Select(Function(j) j("name").ToString & " " & j("action").ToString))
            ' For line one the gpx address takes the city from field 8 (Garching) and the street
            ' from field 6 (Ring 5).
            Assert.Contains("<city>Garching</city><street>Ring 5</street>", jobs(0)("gpxpackage").ToString)
        End Using
    End Sub

    ''' <summary>
    ''' An eleventh field names the device, here 12, so the job is addressed to that device.
    ''' </summary>
    <Fact>
    Public Sub TelematikLite_Firma_mit_Und_Zeichen_geht_an_das_Geraet_der_Zeile()
        Using u As New Umgebung(Zwei & "}")
            ' The site name holds "&". The label must show it replaced by "und" with two spaces on
            ' each side, followed by street, postcode and city, all joined by single spaces.
            Schreibe(u, "auftrag.txt", "Kunde C;Weg 3;10115;Berlin;Müller & Söhne;Str 1;10117;Berlin;Sand;x;12" & vbCrLf)
            u.Lade("9", "TelematikLite")
            u.Starte("pus_Filewatcher")

            ' The log is passed as the failure message, so a timeout shows what the threads did.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1), u.Protokoll())
            Dim job = u.State()("jobs").Single
            ' "?." makes a missing deviceid compare as Nothing instead of throwing.
            Assert.Equal("12", job("deviceid")?.ToString)
            Assert.Contains("<label>Müller  und  Söhne Str 1 10117 Berlin</label>", job("gpxpackage").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub TelematikLite_abgelehnter_Auftrag_geht_den_Fehlerweg()
        Using u As New Umgebung(Zwei & "}")
            Schreibe(u, "auftrag.txt", "Kunde A;Weg 1;80331;Muenchen;Baustelle Nord;Ring 5;85748;Garching;Kies 16t;Zufahrt Tor 2" & vbCrLf)
            u.Lade("9", "TelematikLite")
            ' Before the watcher starts, a fail reason is posted to the state address, which is
            ' url_www without its trailing "?" plus "_state". The assertions then expect the job
            ' request to be refused.
            Call New Net.WebClient().UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Konto gesperrt""}")
            u.Starte("pus_Filewatcher")

            ' A refused job sends the file to ToGPS with the GPS_1_ prefix and leaves Success
            ' empty.
            Assert.True(u.Warte(Function() u.Dateien("ToGPS").SequenceEqual({"GPS_1_auftrag.txt"})), u.Protokoll())
            Assert.Empty(u.Dateien("Success"))
        End Using
    End Sub

    ''' <summary>
    ''' Emulation 8 turns unread NFC entries of the gateway's file list into one RFID CSV each in
    ''' ToEmu, and marks those entries read.
    ''' </summary>
    <Fact>
    Public Sub TachoPlus_NFC_Eintraege_werden_RFID_Dateien()
        ' f builds one file entry as JSON, always with read set to 0.
        Dim f = Function(id As String, name As String, dev As String, zeit As String, data As String) _
            "{""id"":""" & id & """,""deviceid"":""" & dev & """,""filename"":""" & name & """,""writetime"":""" & zeit & """,""data"":""" & data & """,""read"":""0""}"
        ' There are three entries. The raw nfc_ entry's data is the tag itself. The nfcjson_ entry
        ' has an empty writetime, and its tag and timestamp come from the escaped JSON in data.
        ' The pdf is not an NFC entry.
        Using u As New Umgebung(Zwei & ",""files"":[" & f("1", "nfc_1.txt.user_raw", "11", "15.12.2026 10:00:01", "04A1B2C3") & "," &
                f("2", "nfcjson_2.txt.user_raw", "12", "", "{\""tag\"":\""04D5E6F7\"",\""ts\"":\""15.12.2026 10:05:02\""}") & "," &
                f("4", "bericht.pdf", "11", "15.12.2026 10:00:00", "x") & "]}")
            u.Lade("8", "TachoPlus")
            u.Starte("pus_Filewatcher")
            Try
                Assert.True(u.Warte(Function() u.Dateien("ToEmu").Length = 2), u.Protokoll())
                ' Names are RFID_ plus the timestamp as yyyyMMdd_HHmmss, taken from writetime for
                ' the first entry and from ts for the second.
                Assert.Equal({"RFID_20261215_100001.CSV", "RFID_20261215_100502.CSV"}, u.Dateien("ToEmu"))
                ' Each file holds one line: tag;date;time;device id.
                Assert.Equal("04A1B2C3;15.12.2026;10:00:01;11", File.ReadAllText(Path.Combine(u.P("ToEmu"), "RFID_20261215_100001.CSV")).Trim)
                Assert.Equal("04D5E6F7;15.12.2026;10:05:02;12", File.ReadAllText(Path.Combine(u.P("ToEmu"), "RFID_20261215_100502.CSV")).Trim)
                ' Read flags in list order: both NFC entries become 1 and the pdf stays 0.
                Assert.Equal("110", String.Concat(u.State()("files").Select(Function(x) x("read").ToString)))
            Finally
                ' Runs whether or not the asserts pass, deleting RFID CSV files with this
                ' timestamp from the current directory.
                For Each leer In Directory.GetFiles(Environment.CurrentDirectory, "RFID_20261215_*.CSV")
                    File.Delete(leer)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TachoPlus_Eintraege_werden_erst_nach_dem_Speichern_gelesen()
        ' Both entries come from device 11 with the same writetime; only the second one's data
        ' differs in kind.
        Dim f = Function(id As String, name As String, data As String) "{""id"":""" & id & """,""deviceid"":""11"",""filename"":""" & name & """,""writetime"":""15.12.2026 10:00:01"",""data"":""" & data & """,""read"":""0""}"
        ' The second entry's ts, "morgen", cannot be read as a time.
        Using u As New Umgebung(Zwei & ",""files"":[" & f("1", "nfc_1.txt.user_raw", "04A1B2C3") & "," & f("2", "nfcjson_2.txt.user_raw", "{\""tag\"":\""04D5E6F7\"",\""ts\"":\""morgen\""}") & "]}")
            u.Lade("8", "TachoPlus")
            ' For this emulation the gateway file list is handled by pus_Filewatcher, so no other
            ' thread is started.
            u.Starte("pus_Filewatcher")

            ' Der zweite Eintrag ist nicht lesbar; der erste muss darum bei der nächsten Abfrage wieder kommen.
            Assert.True(u.Warte(Function() u.Protokoll().Split(vbLf).Count(Function(z) z.Contains("(04A1B2C3) wurde vom Gateway empfangen")) >= 2, 150), u.Protokoll())
            ' Both flags must still be 0: the readable entry is not marked while another entry of
            ' the same query fails.
            Assert.Equal("00", String.Concat(u.State()("files").Select(Function(x) x("read").ToString)))
        End Using
    End Sub

    ''' <summary>
    ''' Emulation 2 handles mtp-com XML. Message and shipment files become a gateway message and a
    ''' tour job, and an unread device message becomes a Freitext reply file in ToEmu.
    ''' </summary>
    <Fact>
    Public Sub NorviFen_mtp_com_Nachricht_und_Sendung_und_Antwort_vom_Geraet()
        ' One unread message from device 12, for pus_From_Device.
        Using u As New Umgebung(Zwei & ",""messages"":[{""id"":""5"",""deviceid"":""12"",""data"":""Ware ist da"",""dir"":""from"",""read"":""0"",""ts"":""15.12.2026 10:00:00""}]}")
            ' The receipient list ends in ";"; its single entry, 11, is the target device.
            Schreibe(u, "msg.xml", "<mtp-com sender=""dispo"" receipient=""11;"" sent=""20261215T0900"" v=""1""><message id=""M1"">Bitte anrufen</message></mtp-com>")
            ' Each station's text holds the name, street, "D" plus postcode, and city on separate
            ' lines.
            Schreibe(u, "ship.xml", "<mtp-com sender=""dispo"" receipient=""12;"" v=""1""><shipment mc=""SH-7"" type=""1"">" &
                     "<station nr=""1"" type=""load"" tmf=""20261216T0800"">Lager Nord" & vbLf & "Hafenstr. 1" & vbLf & "D 20457" & vbLf & "Hamburg</station>" &
                     "<station nr=""2"" type=""unload"" tmf=""20261216T1400"">Kunde Sued" & vbLf & "Marktplatz 3" & vbLf & "D 30159" & vbLf & "Hannover</station></shipment></mtp-com>")
            ' A shipment without stations, which must fail.
            Schreibe(u, "kaputt.xml", "<mtp-com receipient=""12;""><shipment mc=""SH-8"" /></mtp-com>")
            u.Lade("2", "NorviFen")
            ' Both threads run at once: the watcher for the files and pus_From_Device for the
            ' waiting message.
            u.Starte("pus_Filewatcher", "pus_From_Device")

            ' Two good files in Success, the bad one in ToGPS and one reply in ToEmu. The failure
            ' text lists all three directories.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_kaputt.xml"}) AndAlso u.Dateien("ToEmu").Length = 1), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS").Concat(u.Dateien("Success")).Concat(u.Dateien("ToEmu"))))
            Dim st = u.State()
            ' Only outgoing messages have dir "to", and there must be exactly one, for device 11.
            Assert.Equal("11 Bitte anrufen", st("messages").Where(Function(m) m("dir").ToString = "to").Select(Function(m) m("deviceid").ToString & " " & m("data").ToString).Single)
            Dim job = st("jobs").Single
            ' mc becomes uniqueid, the receipient becomes the device, and a shipment is sent as
            ' tour/send.
            Assert.Equal({"SH-7", "12", "tour/send"}, {job("uniqueid").ToString, job("deviceid").ToString, job("action").ToString})
            ' From "D 20457" only the postcode stays, and the first station's parts appear in the
            ' order code, street, city.
            Assert.Contains("<code>20457</code><street>Hafenstr. 1</street><city>Hamburg</city>", job("gpxpackage").ToString)
            Dim antwort = File.ReadAllText(Path.Combine(u.P("ToEmu"), u.Dateien("ToEmu")(0)))
            ' The reply name starts with Freitext_ plus the sending device, 12.
            Assert.StartsWith("Freitext_12_", u.Dateien("ToEmu")(0))
            Assert.Contains("<message>Ware ist da</message>", antwort)
            ' The incoming message is marked read once its reply exists.
            Assert.Equal("1", st("messages")(0)("read").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub NorviFen_abgelehnte_Tour_und_unlesbare_Datei_gehen_den_Fehlerweg()
        Using u As New Umgebung(Zwei & "}")
            ' The XML is never closed, so it cannot be parsed.
            Schreibe(u, "kaputt.xml", "<mtp-com receipient=""12;""><shipment mc=""SH-8"">")
            Schreibe(u, "ship.xml", "<mtp-com sender=""dispo"" receipient=""12;"" v=""1""><shipment mc=""SH-7"" type=""1"">" &
                     "<station nr=""1"" type=""load"" tmf=""20261216T0800"">Lager Nord" & vbLf & "Hafenstr. 1" & vbLf & "D 20457" & vbLf & "Hamburg</station></shipment></mtp-com>")
            u.Lade("2", "NorviFen")
            ' Same fail setup as before, here through its own WebClient.
            Dim wc As New System.Net.WebClient
            wc.UploadString(u.User.url_www.TrimEnd("?"c) & "_state", "{""fail"":""Tour abgelehnt""}")
            u.Starte("pus_Filewatcher")

            ' Both files end in ToGPS in name order: the unreadable one and the valid tour that
            ' the gateway refuses.
            Assert.True(u.Warte(Function() u.Dateien("ToGPS").SequenceEqual({"GPS_1_kaputt.xml", "GPS_1_ship.xml"})), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS")))
            Assert.Empty(u.Dateien("Success"))
        End Using
    End Sub

    ''' <summary>
    ''' Two messages from device 12 carry the same timestamp. Each must yield its own file, so the
    ''' reply names may not collide.
    ''' </summary>
    <Fact>
    Public Sub NorviFen_zwei_Nachrichten_derselben_Sekunde_werden_zwei_Dateien()
        Dim m = Function(id As String, text As String) "{""id"":""" & id & """,""deviceid"":""12"",""data"":""" & text & """,""dir"":""from"",""read"":""0"",""ts"":""15.12.2026 10:00:00""}"
        Using u As New Umgebung(Zwei & ",""messages"":[" & m("5", "Ware ist da") & "," & m("6", "Fahre weiter") & "]}")
            u.Lade("2", "NorviFen")
            u.Starte("pus_From_Device")

            ' Waits until both messages are marked read.
            Assert.True(u.Warte(Function() u.State()("messages").All(Function(x) x("read").ToString = "1")))
            Dim texte = u.Dateien("ToEmu").Select(Function(d) File.ReadAllText(Path.Combine(u.P("ToEmu"), d)))
            ' Counts the files holding either text. A count of 2 shows that neither reply
            ' overwrote the other.
            Assert.Equal(2, texte.Count(Function(t) t.Contains("<message>Ware ist da</message>") OrElse t.Contains("<message>Fahre weiter</message>")))
        End Using
    End Sub

    <Fact>
    Public Sub NorviFen_Station_mit_fuenf_Zeilen_und_Sonderzeichen()
        Using u As New Umgebung(Zwei & "}")
            ' A CDATA station of five lines. The last three are street, "D" plus postcode, and
            ' city; the first two are a name and a line with angle brackets.
            Schreibe(u, "ship.xml", "<mtp-com sender=""dispo"" receipient=""12;"" v=""1""><shipment mc=""SH-9"" type=""1""><station nr=""1"" type=""unload"" tmf=""20261216T0800""><![CDATA[" &
                     "Kunde Sued" & vbLf & "Lager <Tor 5>" & vbLf & "Hafenstr. 1" & vbLf & "D 20457" & vbLf & "Hamburg]]></station></shipment></mtp-com>")
            u.Lade("2", "NorviFen")
            u.Starte("pus_Filewatcher")

            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 1), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS")))
            Dim gpx = u.State()("jobs").Single()("gpxpackage").ToString
            ' The address parts come from the last three lines, whatever the line count.
            Assert.Contains("<street>Hafenstr. 1</street><city>Hamburg</city>", gpx)
            ' The first two lines, joined by a space, stay inside CDATA so "<Tor 5>" is kept
            ' verbatim. Then come " / ", street, postcode and city.
            Assert.Contains("<description><![CDATA[Kunde Sued Lager <Tor 5>]]> / Hafenstr. 1 20457 Hamburg</description>", gpx)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a header with message_id id. The vehicle number fzg is used as vehicle_id and
    ''' vehicle_system_id, and after "KFZ " as license.
    ''' </summary>
    Private Shared Function BnsKopf(id As String, fzg As String) As String
        Return "<header><header_data><message_id>" & id & "</message_id><schema_id>1</schema_id><client_id>1</client_id><receiver><vehicle_data><vehicle_id>" & fzg &
            "</vehicle_id><vehicle_system_id>" & fzg & "</vehicle_system_id><license>KFZ " & fzg & "</license></vehicle_data></receiver></header_data></header>"
    End Function

    ''' <summary>
    ''' Builds one stop with fixed street, postcode, country and coordinates and a single
    ''' consignment position. Only company, city, stop id and stop type vary.
    ''' </summary>
    Private Shared Function BnsStopp(id As String, art As String, firma As String, ort As String) As String
        Return "<stop_data><stop_address><address_data><company_name>" & firma & "</company_name><street>Hafenstr. 1</street><postcode>20457</postcode><city>" & ort &
            "</city><country>DE</country><latitude>53.54</latitude><longitude>9.98</longitude></address_data></stop_address><positions><consignment_position_data>" &
            "<consignment_id>7</consignment_id><gross_weight>100.5</gross_weight></consignment_position_data></positions><stop_id>" & id & "</stop_id><stop_type>" & art & "</stop_type></stop_data>"
    End Function

    ''' <summary>
    ''' Emulation 12 takes freetext and trip files in and writes message status, trip, reply,
    ''' position and trip status files, with four threads at once.
    ''' </summary>
    <Fact>
    Public Sub BNS_Freitext_Fahrt_Position_und_Status()
        ' State: an unread message from device 12, job 9 on device 11 whose gpx names tour 500,
        ' and an unread status change for job 9.
        Using u As New Umgebung(Zwei & ",""messages"":[{""id"":""5"",""deviceid"":""12"",""data"":""Stau"",""dir"":""from"",""read"":""0""}]" &
                ",""jobs"":[{""jobid"":""9"",""deviceid"":""11"",""gpxpackage"":""<gpx><extensions><TourID>500</TourID></extensions></gpx>""}]" &
                ",""statuschanges"":[{""name"":""3"",""desc"":""Beladen"",""time"":""2026-12-15 09:10:00"",""jobid"":""9"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""801"",""read"":""0"",""pos"":"""",""jobid"":""9""}}]}")
            ' Freetext with message id 1001 to device 11.
            Schreibe(u, "text.xml", "<freetext>" & BnsKopf("1001", "11") & "<text>Bitte melden</text></freetext>")
            ' Trip 501 to device 12 with two stops, type 1 in one city and type 2 in another.
            Schreibe(u, "fahrt.xml", "<trip>" & BnsKopf("2001", "12") & "<trip_id>501</trip_id><trip_start>2026-12-16T08:00:00</trip_start><stops>" &
                     BnsStopp("1", "1", "Lager", "Hamburg") & BnsStopp("2", "2", "Kunde", "Bremen") & "</stops></trip>")
            ' Trip without stops, which must fail.
            Schreibe(u, "kaputt.xml", "<trip>" & BnsKopf("2002", "12") & "<trip_id>502</trip_id></trip>")
            u.Lade("12", "BNS")
            u.Starte("pus_Filewatcher", "pus_From_Device", "pus_Position", "pus_Order_State")

            ' Required ToEmu outputs: a message status for id 1001, a trip file for device 12, the
            ' freetext reply for device 12's message, positions for both devices and the trip
            ' status for device 11.
            Dim praefixe = {"message_status_1001.xml", "trip_12_", "freetext_12_", "position_11_", "position_12_", "trip_status_11_"}
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").SequenceEqual({"GPS_1_kaputt.xml"}) AndAlso
                praefixe.All(Function(p) u.Dateien("ToEmu").Any(Function(f) f.StartsWith(p)))), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS").Concat(u.Dateien("ToEmu"))))
            Dim st = u.State()
            Assert.Equal("11 Bitte melden", st("messages").Where(Function(m) m("dir").ToString = "to").Select(Function(m) m("deviceid").ToString & " " & m("data").ToString).Single)
            Dim job = st("jobs").Last
            ' The "T" of trip_start becomes a space in duetime.
            Assert.Equal({"501", "12", "2026-12-16 08:00:00"}, {job("uniqueid").ToString, job("deviceid").ToString, job("duetime").ToString})
            ' The second stop's id appears as a StationID in the gpx.
            Assert.Contains("<StationID>2</StationID>", job("gpxpackage").ToString)
            ' The status file refers back to tour 500, taken from the gpx of the job it belongs
            ' to.
            Assert.Contains("<trip_id_reference>500</trip_id_reference>", File.ReadAllText(Directory.GetFiles(u.P("ToEmu"), "trip_status_11_*")(0)))
            ' The reply carries the device's message text.
            Assert.Contains("Stau</text>", File.ReadAllText(Directory.GetFiles(u.P("ToEmu"), "freetext_12_*")(0)))
        End Using
    End Sub

    ''' <summary>
    ''' Emulation 5 reads pipe-separated record files and writes status, signature, message and
    ''' position files.
    ''' </summary>
    <Fact>
    Public Sub Winsped_Satzdateien_Status_mit_Unterschrift_und_Nachrichten_vom_Geraet()
        ' Eight bytes as base64, used as signature data; they must come back unchanged below.
        Dim png = Convert.ToBase64String({137, 80, 78, 71, 13, 10, 26, 10})
        ' The device text holds CR LF and "|", the record's field separator. The third status
        ' change carries a signature with the base64 data.
        Using u As New Umgebung(Zwei & ",""messages"":[{""id"":""5"",""deviceid"":""12"",""data"":""Bin da\r\nTor 2|Rampe 4"",""dir"":""from"",""read"":""0""}]" &
                ",""jobs"":[{""jobid"":""9"",""deviceid"":""11"",""gpxpackage"":""<gpx><extensions><TourID>T100</TourID><ReferenzId>R-1</ReferenzId></extensions></gpx>""}]" &
                ",""statuschanges"":[{""name"":""110"",""time"":""2026-12-15 09:10:00"",""jobid"":""9"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""901"",""read"":""0"",""jobid"":""9""}}," &
                "{""name"":""220"",""time"":""2026-12-15 09:15:00"",""jobid"":""9"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""903"",""read"":""0"",""jobid"":""9"",""StationID"":""S-1"",""Typ"":""1""}}," &
                "{""name"":""60"",""desc"":""Anhang"",""time"":""2026-12-15 09:20:00"",""jobid"":""9"",""deviceid"":""11"",""extensions"":{""jobstatusid"":""902"",""read"":""0"",""jobid"":""9"",""type"":""signature"",""lastName"":""Muster"",""data"":""" & png & """}}]}")
            ' Record type 20: type, date, time, device 11, id, then key=value fields, each closed
            ' by "|".
            Schreibe(u, "nachricht.txt", "20|20261215|1000|11|M-100|Fahrertext=Bitte Rampe 4|" & vbCrLf)
            ' Record type 40: one station of device 12 with its number, type and address fields.
            Dim station = Function(nr As String, art As String, ort As String) "40|20261215|1000|12|" & nr & "|StationArt=" & art & "|StationLStName1=Firma " & nr &
                "|StationLStStrasseName=Hafenstr.|StationLStStrasseNummer=1|StationPlz=20457|StationOrt=" & ort & "|StationLkz=D|" & vbCrLf
            ' Record type 60 opens tour T-200 with a due date and time, followed by two station
            ' records.
            Schreibe(u, "tour.txt", "60|20261215|1000|12|T-200|TourNr=T200|EntBisDat=20261216|EntBisZeit=1800|" & vbCrLf & station("S-1", "10", "Hamburg") & station("S-2", "20", "Bremen"))
            ' Record type 99 is not handled, so this file must fail.
            Schreibe(u, "kaputt.txt", "99|20261215|1000|12|X-1|" & vbCrLf)
            u.Lade("5", "Winsped")
            u.Starte("pus_Filewatcher", "pus_Order_State", "pus_From_Device", "pus_Position")

            Dim praefixe = {"Message_Send_", "Sign_9_", "Message_5_", "GeoPos_"}
            ' ToGPS must hold only the bad file, and "?" in Like matches the single counter
            ' character. Two ToEmu files must start with T100, the tour id from the job's gpx, and
            ' two with GeoPos_. The longer timeout of 150 is passed to Warte.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 2 AndAlso u.Dateien("ToGPS").Length = 1 AndAlso u.Dateien("ToGPS")(0) Like "GPS_?_kaputt.txt" AndAlso
                praefixe.All(Function(p) u.Dateien("ToEmu").Any(Function(f) f.StartsWith(p))) AndAlso
                {"T100", "GeoPos_"}.All(Function(p) u.Dateien("ToEmu").Count(Function(f) f.StartsWith(p)) = 2), 150), u.Protokoll() & String.Join(" ", u.Dateien("ToGPS").Concat(u.Dateien("ToEmu"))))
            Dim st = u.State()
            Assert.Equal("11 Bitte Rampe 4", st("messages").Where(Function(m) m("dir").ToString = "to").Select(Function(m) m("deviceid").ToString & " " & m("data").ToString).Single)
            Dim job = st("jobs").Last
            ' uniqueid is the record id of type 60, not TourNr. duetime is EntBisDat and
            ' EntBisZeit joined by a space.
            Assert.Equal({"T-200", "12", "20261216 1800"}, {job("uniqueid").ToString, job("deviceid").ToString, job("duetime").ToString})
            ' The last station record gives S-2.
            Assert.Contains("<StationID>S-2</StationID>", job("gpxpackage").ToString)
            ' The decoded signature is written under PIX byte for byte.
            Assert.Equal({137, 80, 78, 71, 13, 10, 26, 10}, File.ReadAllBytes(Directory.GetFiles(Path.Combine(u.P("ToEmu"), "PIX"), "Sign_9_*.png").Single))
            ' The status text points to that picture by a path relative to ToEmu.
            Assert.Contains("|SIGNFILE=PIX\Sign_9_", File.ReadAllText(Directory.GetFiles(u.P("ToEmu"), "Sign_9_*.txt").Single))
            Dim antwort = Directory.GetFiles(u.P("ToEmu"), "Message_5_*.txt").Single
            ' CR LF and "|" in the device text each become " / ", so the message cannot break the
            ' record.
            Assert.Contains("|Fahrertext=Bin da / Tor 2 / Rampe 4|", File.ReadAllText(antwort))
            ' All three status changes are marked read.
            Assert.Equal({"1", "1", "1"}, st("statuschanges").Select(Function(s) s("extensions")("read").ToString))
        End Using
    End Sub

    <Fact>
    Public Sub Winsped_mehr_als_1000_Nachrichten_eines_Fensters_kommen_alle_an()
        ' 1001 unread messages in one query. Every one must yield a ToEmu file, with timeout 500.
        Dim m = String.Join(",", Enumerable.Range(1, 1001).Select(Function(i) "{""id"":""" & i & """,""deviceid"":""12"",""data"":""N" & i & """,""dir"":""from"",""read"":""0""}"))
        Using u As New Umgebung(Zwei & ",""messages"":[" & m & "]}")
            u.Lade("5", "Winsped")
            u.Starte("pus_From_Device")

            Assert.True(u.Warte(Function() u.Dateien("ToEmu").Length = 1001, 500), u.Dateien("ToEmu").Length & " " & u.Protokoll())
        End Using
    End Sub

    <Fact>
    Public Sub Nachrichtentext_ohne_Kopfzeile_bleibt_ganz()
        ' A leading "utf8" line is removed, and text without it is returned whole.
        Assert.Equal("Bin da", GlobalFunctions.TextFromMessagetext("utf8" & vbCrLf & "Bin da"))
        Assert.Equal("Bin da", GlobalFunctions.TextFromMessagetext("Bin da"))
    End Sub

    <Fact>
    Public Sub Versionsdienst_speichert_die_uebergebene_Version()
        Using u As New Umgebung(Zwei & "}")
            ' url_version is pointed at the same server, so the posted update lands in its state.
            u.User.url_version = u.User.url_www.TrimEnd("?"c)
            Dim neu = pusf_talnotix(u.User, New Updater With {.ftp_version = "2.0", .ftp_art = "voll", .ftp_url = "ftp://127.0.0.1/", .ftp_user = "upd", .ftp_key = "geheim"})
            ' The returned record keeps ftp_version, and the server state stores ftp_user as
            ' username.
            Assert.Equal({"2.0", "upd"}, {neu.ftp_version, u.State()("version")("username").ToString})
        End Using
    End Sub

    ''' <summary>
    ''' Emulation 99 reads CSV files from one ToGPS subfolder per selected type, mapped through
    ''' assign lists. With AutomaticJobDelete, old tasks are removed first.
    ''' </summary>
    <Fact>
    Public Sub Individual_CSV_werden_Touren_und_Aufgaben_und_alte_Aufgaben_fallen_weg()
        ' One old task, which must be deleted.
        Using u As New Umgebung(Zwei & ",""tasks"":[{""geoobjectid"":""77"",""name"":""alt""}]}")
            Dim cfg = u.P("cfg")
            ' Two selected types, numbered 1 and 2. Their names are the subfolder names created
            ' below.
            File.WriteAllText(Path.Combine(cfg, "TALNOTIX_EMU_Individual_Type.xml"), "<ArrayOfEmulation_type><emulation_type><number>1</number><name>Touren</name><selected>true</selected></emulation_type>" &
                "<emulation_type><number>2</number><name>Aufgaben</name><selected>true</selected></emulation_type></ArrayOfEmulation_type>")
            ' Each assign list maps CSV header names to gateway fields, one list for type 1 and
            ' one for type 2.
            File.WriteAllText(Path.Combine(cfg, "TALNOTIX_EMU_Individual_AssignList_Tour.xml"), Zuordnung("1", "Tour=TourID", "Fahrzeug=DeviceID", "Station=StationID", "Strasse=street", "Ort=city", "Termin=due"))
            File.WriteAllText(Path.Combine(cfg, "TALNOTIX_EMU_Individual_AssignList_Task.xml"), Zuordnung("2", "Nr=uniqueid", "Name=name", "Ort=city", "Lat=lat", "Lon=lon"))
            Directory.CreateDirectory(Path.Combine(u.P("ToGPS"), "Touren"))
            Directory.CreateDirectory(Path.Combine(u.P("ToGPS"), "Aufgaben"))
            ' With a device column, T1 is sent to device 11; S2 is its second station.
            File.WriteAllText(Path.Combine(u.P("ToGPS"), "Touren", "t1.csv"), "Tour;Fahrzeug;Station;Strasse;Ort;Termin" & vbCrLf & "T1;11;S1;Ring 1;Hamburg;16.12.2026 08:00" & vbCrLf & "T1;11;S2;Weg 2;Bremen;16.12.2026 10:00" & vbCrLf)
            ' No device column, so T2 can only be saved.
            File.WriteAllText(Path.Combine(u.P("ToGPS"), "Touren", "t2.csv"), "Tour;Station;Ort;Termin" & vbCrLf & "T2;S3;Kiel;16.12.2026 09:00" & vbCrLf)
            ' Lat and lon stay in degree-minute form.
            File.WriteAllText(Path.Combine(u.P("ToGPS"), "Aufgaben", "a.csv"), "Nr;Name;Ort;Lat;Lon" & vbCrLf & "A1;Kunde Eins;Hamburg;5333.0000;00959.0000" & vbCrLf & "A2;Kunde Zwei;Kiel;5419.0000;01008.0000" & vbCrLf)
            ' The delete hour is set to the current hour, so the deletion is due during this run.
            ' Only pus_Status runs at first.
            u.Lade("99", "Individual", "<AutomaticJobDelete>true</AutomaticJobDelete><AutomaticJobDeleteTime>" & Now.Hour & "</AutomaticJobDeleteTime>")
            u.Starte("pus_Status")
            Assert.True(u.Warte(Function() Not u.State()("tasks").Any), u.Protokoll())
            ' task_set.request liest das Konto aus der festen Kontodatei, nicht aus der Emulation.
            Dim konto = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET", "TALNOTIX_account.xml")
            ' The existing account file is kept so finally can restore it, or delete the file when
            ' there was none.
            Dim alt As String = If(File.Exists(konto), File.ReadAllText(konto), Nothing)
            Directory.CreateDirectory(Path.GetDirectoryName(konto))
            ' url_www points task requests at the same server as the emulation.
            File.WriteAllText(konto, "<Account><account>1234</account><key>geheim</key><url_www>" & u.User.url_www & "</url_www></Account>")
            Try
                u.Starte("pus_Filewatcher")
                ' Both tasks from a.csv must arrive.
                Assert.True(u.Warte(Function() u.State()("tasks").Count = 2))
            Finally
                If alt Is Nothing Then File.Delete(konto) Else File.WriteAllText(konto, alt)
            End Try

            ' Ein Fehler beendet den Durchlauf; die kaputte Datei kommt darum erst nach den guten.
            Dim touren = Path.Combine("ToGPS", "Touren")
            ' Three good files end in Success and nothing stays in Touren.
            Assert.True(u.Warte(Function() u.Dateien("Success").Length = 3 AndAlso u.Dateien(touren).Length = 0), u.Protokoll())
            ' Written while the watcher runs: no device column, and Termin "morgen" cannot be read
            ' as a date.
            File.WriteAllText(Path.Combine(u.P(touren), "kaputt.csv"), "Tour;Station;Termin" & vbCrLf & "T3;S4;morgen" & vbCrLf)
            ' The bad file stays in Touren, renamed with GPS_1_.
            Assert.True(u.Warte(Function() u.Dateien(touren).SequenceEqual({"GPS_1_kaputt.csv"})), u.Protokoll())
            Dim st = u.State()
            ' Sorted: T1 with device 11 as tour/send, and T2 with an empty device, hence two
            ' spaces, as tour/save.
            Assert.Equal({"T1 11 tour/send", "T2  tour/save"}, st("jobs").Select(Function(j) j("name").ToString & " " & j("deviceid")?.ToString & " " & j("action").ToString).OrderBy(Function(s) s))
            Assert.Contains("<StationID>S2</StationID>", st("jobs").Single(Function(j) j("name").ToString = "T1")("gpxpackage").ToString)
            ' Task names come back as base64 of UTF-8 and are decoded before comparison; lat is
            ' kept as given.
            Dim namen = st("tasks").Select(Function(t) Text.Encoding.UTF8.GetString(Convert.FromBase64String(t("name").ToString)) & " " & t("lat").ToString)
            Assert.Equal({"Kunde Eins 5333.0000", "Kunde Zwei 5419.0000"}, namen)
        End Using
    End Sub

    ''' <summary>
    ''' task/set-Antworten laufen durch prsf_apiUnzip, das die zlib-Bytes je ein Zeichen über Encoding.Default
    ''' trägt: das hält nur mit einer Ein-Byte-Codepage, unter Mono durch LC_CTYPE=de_DE.ISO-8859-1 beim Start
    ''' (Encoding.Default wird Windows-1252). Darum läuft der Aufruf in einem eigenen Prozess mit dieser Einstellung.
    ''' </summary>
    <Fact>
    Public Sub TaskSet_Antwort_wird_mit_Einbyte_Codepage_entpackt()
        Using u As New Umgebung(Zwei & "}")
            ' The script builds a task/set request, sends it to url_www and prints the unzipped
            ' answer.
            Dim skript = "var s = new GallaFen.Send(); s.module = ""task""; s.action = ""set""; s.user = ""1234""; s.pwd = ""geheim""; s.name = ""QQ=="";" &
                "print(GallaFen.GlobalFunctions.prsf_apiUnzip(GallaFen.GlobalFunctions.pusf_send(""" & u.User.url_www & """, s)));"
            ' csharp runs the script with a reference to the assembly that holds Account.
            Dim psi As New ProcessStartInfo("csharp", "-r:""" & GetType(Account).Assembly.Location & """ -e '" & skript & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            ' Set only for the child process, not for the test process.
            psi.EnvironmentVariables("LC_CTYPE") = "de_DE.ISO-8859-1"
            Using p = Process.Start(psi)
                ' The output is read to the end before WaitForExit, so a full pipe cannot block
                ' the child.
                Dim ausgabe = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                ' Expected answer: return -1, an empty reason and id 1.
                Assert.Equal("return:=-1;reason:=;id:=1", ausgabe.Trim())
            End Using
            ' The name reaches the state exactly as sent.
            Assert.Equal("QQ==", u.State()("tasks")(0)("name").ToString)
        End Using
    End Sub
End Class
