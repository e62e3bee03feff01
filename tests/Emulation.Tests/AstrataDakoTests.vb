''' <summary>
''' Emulation 10 (Astrata: Positionen per SOAP) und 11 (Dako: Dateien per REST) gegen ihre Stand-ins
''' (stubs/AstrataPositions, stubs/Dako) und den Gateway-Stand-in; dazu die Verschlüsselung des Passworts.
''' </summary>
Public Class AstrataDakoTests
    ''' <summary>
    ''' Gateway seed with two devices. The tests expect lat 4807.5000 to come out as 48.125 (48 +
    ''' 7.5/60) and lon 01131.0000 as 11.51667 (11 + 31/60); likewise 5233.0000 becomes 52.55 and
    ''' 01323.0000 becomes 13.38333.
    ''' </summary>
    Private Const Zwei As String = "{""devices"":[{""id"":""11"",""name"":""LKW 1"",""lat"":""4807.5000"",""lon"":""01131.0000""}," &
        "{""id"":""12"",""name"":""LKW 2"",""lat"":""5233.0000"",""lon"":""01323.0000""}]}"

    ''' <summary>Startet einen Stand-in als Prozess und wartet auf seine erste Ausgabezeile.</summary>
    Private Shared Function StandIn(programm As String, args As String) As Process
        StandIn = Process.Start(New ProcessStartInfo(programm, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine blocks until the started process writes its first line; if the process exits
        ' without output, ReadLine returns Nothing and the caller continues anyway.
        StandIn.StandardOutput.ReadLine()
    End Function

    ''' <summary>Schreibt TALNOTIX_EMU_name.xml und lädt die Emulation nr wie der Dienst.</summary>
    Private Shared Sub Lade(u As Umgebung, nr As String, name As String, einstellungen As String)
        ' Unlike Umgebung.Lade, this writes no watcher interval elements, and the caller's
        ' einstellungen are appended just before the closing tag.
        File.WriteAllText(Path.Combine(u.P("cfg"), "TALNOTIX_EMU_" & name & ".xml"), "<Emulation><dir_to_gps>" & u.P("ToGPS") & "</dir_to_gps><dir_to_emu>" & u.P("ToEmu") &
            "</dir_to_emu><dir_log>" & u.P("Log") & "</dir_log><dir_archiv_success>" & u.P("Success") & "</dir_archiv_success><dir_archiv_error>" & u.P("Error") &
            "</dir_archiv_error><active_log>1</active_log><active_archiv_success>1</active_archiv_success><active_archiv_error>1</active_archiv_error>" & einstellungen & "</Emulation>")
        ' The emulation number has to be set before pusf_fill_emulationlist, which receives this
        ' User.
        u.User.emulation = nr
        Dim list As New List(Of IEmulation)
        Assert.True(pusf_fill_emulationlist(u.User, New FileExceptionList, pusf_get_ApplianceList(u.User), list))
        Assert.True(New TaltaBex With {.User = u.User, .EmulationList = list}.puf_load_emulation_list())
        ' Both loading steps must report True, and the test then works with the first list entry
        ' alone.
        u.Emulation = list(0)
    End Sub

    Private Shared Function Log(u As Umgebung) As String
        ' Only files whose names contain "Debug" are read, and they are joined by line feeds.
        Return String.Join(vbLf, Directory.GetFiles(u.P("Log"), "*Debug*").Select(Function(f) File.ReadAllText(f)))
    End Function

    ''' <summary>
    ''' Lässt den Positions-Thread in einer eigenen AppDomain laufen, deren Konfiguration die des Dienstes
    ''' ist (002 App.config), mit dem Endpunkt "ssl" auf den Port des Stand-ins; gibt die Zeilen des Stand-ins zurück.
    ''' </summary>
    Private Shared Function Positionen(u As Umgebung, kunde As String, zeilen As Integer) As String()
        Dim port = FreierPort()
        Dim protokoll = u.P("astrata.txt")
        Dim cfg = u.P("dienst.config")
        File.WriteAllText(cfg, File.ReadAllText(Path.Combine(Wurzel(), "002_JaldeTra", "src", "App.config")).Replace("127.0.0.1:8733", "127.0.0.1:" & port))
        ' The process gets the port, the file it records received positions in, and the customer
        ' name it accepts; the rejection test passes a different name.
        Dim stub = StandIn("mono", """" & Path.Combine(Wurzel(), "bin", "AstrataPositionsStandIn.exe") & """ " & port & " """ & protokoll & """ """ & kunde & """")
        ' The new AppDomain reads the rewritten file as its configuration, while it loads
        ' assemblies from the test's own base directory.
        Dim d = AppDomain.CreateDomain("Astrata", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = cfg})
        Try
            ' SetData must come before DoCallBack, because StartePositionen reads "emu" inside the
            ' new domain.
            d.SetData("emu", pusf_DeepClone(u.Emulation))
            d.DoCallBack(AddressOf StartePositionen)
            ' Waits for at least zeilen recorded lines and for the log line of device 12. The
            ' result of Warte is ignored, so after 100 steps of 200 ms the method returns whatever
            ' was recorded, or an empty array.
            u.Warte(Function() File.Exists(protokoll) AndAlso File.ReadAllLines(protokoll).Length >= zeilen AndAlso Log(u).Contains("Positionsstatus 12"))
            Return If(File.Exists(protokoll), File.ReadAllLines(protokoll), {})
        Finally
            ' Unload can throw when a thread in the domain cannot be stopped; swallowing that
            ' exception still lets Kill end the process.
            Try
                AppDomain.Unload(d)
            Catch
            End Try
            stub.Kill()
        End Try
    End Function

    Private Shared Sub StartePositionen()
        ' Der Dienst läuft mit LANG=de_DE (README): Koordinaten mit Dezimalkomma.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("de-DE")
        ' Runs inside the new domain, so GetData sees the object that was stored there by SetData.
        Dim emu = CType(AppDomain.CurrentDomain.GetData("emu"), IEmulation)
        ' As a background thread, it does not keep the process alive.
        Dim t As New Threading.Thread(AddressOf emu.pus_Position) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Const AstrataEinstellungen As String = "<Coordinate_format>1</Coordinate_format><Coordinate_delimiter>,</Coordinate_delimiter>" &
        "<FTP_Server>Spedition Muster</FTP_Server><FTP_User>dispo</FTP_User>"

    <Fact>
    Public Sub Astrata_Position_jedes_Fahrzeugs_geht_an_den_Positionsdienst()
        Using u As New Umgebung(Zwei)
            ' Maps device 11 to 501, so the first line carries 501 as CID and From, while device
            ' 12 has no mapping and keeps 12.
            File.WriteAllText(Path.Combine(u.P("cfg"), "TALNOTIX_EMU_Astrata_Devices.xml"), "<Vehiclelist><Vehicles><TaltaBex>11</TaltaBex><Emulation>501</Emulation></Vehicles></Vehiclelist>")
            Lade(u, "10", "Astrata", AstrataEinstellungen)

            ' Each tab-separated line loses field 0 and field 6: fields f0 to f9 become
            ' f1|f2|f3|f4|f5|f7|f8|f9.
            Dim zeilen = Positionen(u, "Spedition Muster", 2).Select(Function(z) String.Join("|", z.Split(ControlChars.Tab).Skip(1).Take(5).Concat(z.Split(ControlChars.Tab).Skip(7)))).ToArray
            ' Kunde, Benutzer, Passwort (für Astrata nie entschlüsselt), CID (übersetzt), From, Breite, Länge, Status
            Assert.Equal({"Spedition Muster|dispo||501|501|48.125|11.51667|0", "Spedition Muster|dispo||12|12|52.55|13.38333|0"}, zeilen)
            ' "Positionsstatus 12" is also the end condition that Positionen waits for.
            Assert.Contains(vbTab & "Positionsstatus 12 - Status: 0", Log(u))
        End Using
    End Sub

    <Fact>
    Public Sub Astrata_abgelehnte_Position_wird_mit_Meldung_protokolliert()
        Using u As New Umgebung(Zwei)
            Lade(u, "10", "Astrata", AstrataEinstellungen)

            ' The rejected customer still yields two recorded lines, and the log shows that device
            ' 11 was answered with status 3.
            Assert.Equal(2, Positionen(u, "Andere Firma", 2).Length)
            Assert.Contains("Fehler Response: Positionsstatus 11 - Status: 3 - Meldung: Kunde unbekannt", Log(u))
        End Using
    End Sub

    Private Shared Function Dako(u As Umgebung, passwort As String, ParamArray dateien() As String) As String
        Dim port = FreierPort()
        Dim ablage = u.P("dako")
        ' The process accepts user "benutzer" with the given password. Dako always encrypts
        ' "passwort", so passing "anderes" makes the upload fail.
        Dim stub = StandIn("python3", """" & Path.Combine(Wurzel(), "stubs", "Dako", "dako.py") & """ " & port & " """ & ablage & """ benutzer " & passwort)
        Try
            ' Das Passwort steht so in der Datei, wie das Emulationsformular es speichert (FTPEncrypt).
            Dim emu As New GallaFen.Emulation With {.FTP_Password = "passwort"}
            emu.FTPEncrypt()
            ' FTP_Server holds an HTTP URL to the local port. The tests expect uploads under
            ' Auftrag\1 in the storage folder, which are the FTP_Port and FTP_Version values
            ' written here.
            Lade(u, "11", "Dako", "<FTP_Server>http://127.0.0.1:" & port & "</FTP_Server><FTP_User>benutzer</FTP_User><FTP_PasswordCrypt>" & emu.FTP_PasswordCrypt &
                 "</FTP_PasswordCrypt><FTP_Port>Auftrag</FTP_Port><FTP_Version>1</FTP_Version>")
            For Each d In dateien
                File.WriteAllText(Path.Combine(u.P("ToEmu"), d), "Inhalt " & d)
            Next
            ' Only the file watcher runs, started on the Emulation that Lade stored in u.
            u.Starte("pus_Filewatcher")
            ' Every file must leave ToEmu, whether it goes to Success or to Error; on failure the
            ' message lists the files that remain.
            Assert.True(u.Warte(Function() u.Dateien("ToEmu").Length = 0), String.Join(" ", u.Dateien("ToEmu")))
            Return ablage
        Finally
            stub.Kill()
        End Try
    End Function

    <Fact>
    Public Sub Dako_Dateien_werden_hochgeladen_und_archiviert()
        Using u As New Umgebung(Zwei)
            Dim ablage = Dako(u, "passwort", "auftrag1.csv", "tour nord.txt")

            Assert.Equal({"auftrag1.csv", "tour nord.txt"}, u.Dateien("Success"))
            Assert.Equal("Inhalt tour nord.txt", File.ReadAllText(Path.Combine(ablage, "Auftrag", "1", "tour nord.txt")))
            Assert.Equal("Inhalt auftrag1.csv", File.ReadAllText(Path.Combine(ablage, "Auftrag", "1", "auftrag1.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub Dako_gleichnamige_Datei_im_Archiv_behaelt_ihre_Endung()
        Using u As New Umgebung(Zwei)
            ' A file of the same name already in Success must stay untouched, and the new archive
            ' copy gets a name ending in "_auftrag1.csv".
            File.WriteAllText(Path.Combine(u.P("Success"), "auftrag1.csv"), "alt")
            Dako(u, "passwort", "auftrag1.csv")

            Assert.Equal("alt", File.ReadAllText(Path.Combine(u.P("Success"), "auftrag1.csv")))
            Assert.EndsWith("_auftrag1.csv", u.Dateien("Success").Single(Function(f) f <> "auftrag1.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub Dako_falsches_Passwort_legt_die_Datei_ins_Fehlerarchiv()
        Using u As New Umgebung(Zwei)
            Dim ablage = Dako(u, "anderes", "auftrag1.csv")

            Assert.Equal({"auftrag1.csv"}, u.Dateien("Error"))
            Assert.Empty(u.Dateien("Success"))
            ' After the rejected login nothing is stored, so no Auftrag folder exists.
            Assert.False(Directory.Exists(Path.Combine(ablage, "Auftrag")))
            Assert.Contains("Fehler: StoreContainer: die Datei auftrag1.csv", Log(u))
        End Using
    End Sub

    <Fact>
    Public Sub FTP_Passwort_uebersteht_Verschluesselung_und_Entschluesselung()
        ' The non-ASCII character checks that the encrypted value survives the XML round trip.
        Dim emu As New GallaFen.Emulation With {.FTP_Password = "Geheim€1"}
        emu.FTPEncrypt()
        Assert.NotEqual("Geheim€1", emu.FTP_PasswordCrypt)
        Dim gelesen = CType(New Xml.Serialization.XmlSerializer(GetType(GallaFen.Emulation)).Deserialize(New StringReader(
            "<Emulation><FTP_PasswordCrypt>" & emu.FTP_PasswordCrypt & "</FTP_PasswordCrypt></Emulation>")), GallaFen.Emulation)
        ' Deserializing fills FTP_PasswordCrypt alone, so FTP_Password stays Nothing until
        ' FTPDecrypt runs.
        Assert.Null(gelesen.FTP_Password)
        gelesen.FTPDecrypt()
        Assert.Equal("Geheim€1", gelesen.FTP_Password)
    End Sub
End Class
