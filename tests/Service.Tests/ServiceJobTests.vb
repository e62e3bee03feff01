Imports Newtonsoft.Json.Linq

''' <summary>
''' Ein Dienstlauf (mono-service gegen den Gateway-Stand-in) mit drei Geräten, zwei davon in der
''' Kategorie Nord, Dateien im Gateway, in ALLOUT, OUT und GROUPOUT, einer Fahrerkarte und einer EDK-Datei.
''' </summary>
Public Class DienstLauf
    Implements IDisposable
    ''' <summary>
    ''' One service run with its gateway, shared by every test in ServiceJobTests through
    ''' IClassFixture.
    ''' </summary>
    Public ReadOnly D As Dienst
    ''' <summary>
    ''' The TALNOTIX data folder with a trailing slash, so tests can append relative paths to it.
    ''' </summary>
    Public ReadOnly T As String

    Public Sub New()
        ' Gateway seed with devices 101 and 102 in category 7 "Nord" and 103 in no category. It
        ' also holds four files waiting for download: a .user_raw file, a csv, a DFM_ALL# file and
        ' a name that already exists in 103's IN.
        D = New Dienst("{""devices"":[{""id"":""101"",""name"":""LKW 1"",""catid"":7},{""id"":""102"",""name"":""LKW 2"",""catid"":7},{""id"":""103"",""name"":""LKW 3""}]," &
            """categories"":[{""catid"":7,""name"":""Nord""}],""files"":[{""id"":""1"",""deviceid"":""101"",""filename"":""bericht.txt.user_raw"",""data"":""Hallo vom Gerät 101""}," &
            "{""id"":""2"",""deviceid"":""102"",""filename"":""auftrag.csv"",""data"":""a;b;c""},{""id"":""3"",""deviceid"":""101"",""filename"":""DFM_ALL#weiter.txt"",""data"":""an die anderen""}," &
            "{""id"":""4"",""deviceid"":""103"",""filename"":""doppelt.txt"",""data"":""neu""}]}")
        T = D.P("data/TALNOTIX") & "/"
        Directory.CreateDirectory(T & "Alt (99)")
        Directory.CreateDirectory(T & "LKW 3 (103)/IN")
        ' An older doppelt.txt, so the download of the same name has to avoid overwriting it.
        File.WriteAllText(T & "LKW 3 (103)/IN/doppelt.txt", "alt")
        File.WriteAllText(D.P("card/C123.ddd"), "Karte")
        File.WriteAllText(D.P("edk/X_20240131_0930_01020304050607.edk"), "")
        ' The options enable device groups, forwarding of files named DFM_…#, a small size limit,
        ' driver card and EDK upload. The file exception copies csv files into exc with device
        ' naming.
        D.Start("<DeviceGroups>1</DeviceGroups><Devicefilemove>1</Devicefilemove><dfm_start>DFM_</dfm_start><dfm_delimiter>#</dfm_delimiter><MaxFileSize>1</MaxFileSize>" &
            "<DriverCardGatewayActive>1</DriverCardGatewayActive><DriverCardArchive>1</DriverCardArchive><DriverCardFolder>" & D.P("card") & "</DriverCardFolder>" &
            "<DriverCardArchivePath>" & D.P("cardarch") & "</DriverCardArchivePath><DriverCardURL>" & D.Url & "drivercard?</DriverCardURL><EDKActive>1</EDKActive>" &
            "<EDKFolder>" & D.P("edk") & "</EDKFolder><EDKArchivePath>" & D.P("edkarch") & "</EDKArchivePath><EDKURL>" & D.Url & "edk</EDKURL>",
            "<FileExceptions><order>1</order><extension>csv</extension><filename>*</filename><destinationpath>" & D.P("exc") &
            "</destinationpath><movecopy>copy</movecopy><devicename>True</devicename></FileExceptions>")
        ' The group folder, whose name begins with a space, exists only once the service has set
        ' up the categories. Files are written after that point.
        Assert.True(Dienst.Warte(Function() Directory.Exists(T & " GROUPOUT/Nord (7)")))
        File.WriteAllText(T & "ALLOUT/alle.txt", "an alle")
        ' New Byte(1500) has upper bound 1500, so the file holds 1501 bytes and exceeds the size
        ' limit.
        File.WriteAllBytes(T & "ALLOUT/gross.bin", New Byte(1500) {})
        File.WriteAllText(T & "LKW 3 (103)/OUT/einzel.txt", "an 103")
        File.WriteAllText(T & " GROUPOUT/Nord (7)/gruppe.txt", "an Nord")
    End Sub

    ''' <summary>Die Geräte, an die eine Datei dieses Namens hochgeladen wurde (dataoverip/send).</summary>
    Public Function Empfaenger(name As String) As String
        ' Reads the gateway's uploads, keeps those with the given file name, and joins their
        ' device ids sorted. For example "101,102,103", or "" when none.
        Return String.Join(",", D.Zustand()("uploads").Where(Function(u) u("filename").ToString = name).Select(Function(u) u("deviceid").ToString).OrderBy(Function(x) x))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        D.Dispose()
    End Sub
End Class

Public Class ServiceJobTests
    Implements IClassFixture(Of DienstLauf)
    Private ReadOnly L As DienstLauf
    Private ReadOnly T As String

    Public Sub New(lauf As DienstLauf)
        L = lauf
        T = lauf.T
    End Sub

    <Fact>
    Public Sub Start_LegtDieOrdnerJeGeraetUndKategorieAn_UndArchiviertFremdeOrdner()
        Assert.True(Dienst.Warte(Function() L.D.Ereignisse().Contains("Die Emulationsdienste wurden erfolgreich gestartet.")))
        For Each g In {"LKW 1 (101)", "LKW 2 (102)", "LKW 3 (103)"}
            Assert.True(Directory.Exists(T & g & "/IN/TEMPIN"), g)
            Assert.True(Directory.Exists(T & g & "/OUT"), g)
        Next
        Assert.True(Directory.Exists(T & "LOG/ToGPS"))
        Assert.True(Directory.Exists(T & "ARCHIVES/Alt (99)"))
        Assert.False(Directory.Exists(T & "Alt (99)"))
        ' The start asks the gateway for category 7; the gateway's call log must hold that
        ' request.
        Assert.Contains(L.D.Zustand()("calls"), Function(c) c("module").ToString = "devicecategory" AndAlso c("action").ToString = "get" AndAlso c("catid").ToString = "7")
    End Sub

    <Fact>
    Public Sub Upload_AlloutAnAlle_OutAnSeinGeraet_GroupoutAnDieKategorie_ZuGrossBleibt()
        ' Waits until ALLOUT reached all three devices, OUT only 103 and GROUPOUT only the Nord
        ' devices 101 and 102. The sent files must be gone from OUT and GROUPOUT; the failure
        ' message lists every upload.
        Assert.True(Dienst.Warte(Function() L.Empfaenger("alle.txt") = "101,102,103" AndAlso L.Empfaenger("einzel.txt") = "103" AndAlso
            L.Empfaenger("gruppe.txt") = "101,102" AndAlso Not File.Exists(T & " GROUPOUT/Nord (7)/gruppe.txt") AndAlso Not File.Exists(T & "LKW 3 (103)/OUT/einzel.txt")),
            String.Join(" ", L.D.Zustand()("uploads").Select(Function(u) u("deviceid").ToString & ":" & u("filename").ToString)))
        Assert.Equal("an 103", L.D.Zustand()("uploads").Where(Function(u) u("filename").ToString = "einzel.txt").Single()("data").ToString)
        Assert.False(File.Exists(T & "ALLOUT/alle.txt"))
        ' The 1501-byte file stays in ALLOUT and is never uploaded.
        Assert.True(File.Exists(T & "ALLOUT/gross.bin"))
        Assert.Equal("", L.Empfaenger("gross.bin"))
    End Sub

    <Fact>
    Public Sub Download_LandetInIn_AusnahmeKopiertMitGeraeteId_DevicefilemoveVerteiltAnDieAnderen()
        Assert.True(Dienst.Warte(Function() File.Exists(T & "LKW 1 (101)/IN/bericht.txt") AndAlso File.Exists(T & "LKW 2 (102)/IN/102_auftrag.csv") AndAlso
            L.Empfaenger("weiter.txt") = "102,103"))
        Assert.Equal("Hallo vom Gerät 101", File.ReadAllText(T & "LKW 1 (101)/IN/bericht.txt"))
        Assert.Equal("a;b;c", File.ReadAllText(D_P("exc/102_auftrag.csv")))
        ' TEMPIN is only a passage; after the move into IN it is empty.
        Assert.Empty(Directory.GetFiles(T & "LKW 1 (101)/IN/TEMPIN"))
        Assert.Empty(Directory.GetFiles(T & "LKW 2 (102)/IN/TEMPIN"))
        Assert.False(File.Exists(T & "LKW 1 (101)/IN/weiter.txt"))
        ' Eine Datei gleichen Namens in IN bleibt; die neue bekommt die Sekunden des Tages vor ihren Namen.
        Assert.True(Dienst.Warte(Function() Directory.GetFiles(T & "LKW 3 (103)/IN").Length = 2))
        Assert.Equal("alt", File.ReadAllText(T & "LKW 3 (103)/IN/doppelt.txt"))
        Assert.Equal("neu", File.ReadAllText(Directory.GetFiles(T & "LKW 3 (103)/IN", "*_doppelt.txt").Single))
        ' Every gateway file ends up marked read.
        Assert.All(L.D.Zustand()("files"), Sub(f) Assert.Equal("1", f("read").ToString))
    End Sub

    <Fact>
    Public Sub Fahrerkarte_WirdGepostet_UndArchiviert()
        ' The card is archived under its name plus a suffix, e.g. C123_….ddd, and removed from the
        ' card folder.
        Assert.True(Dienst.Warte(Function() Directory.GetFiles(D_P("cardarch"), "C123_*.ddd").Length = 1))
        Dim karte = L.D.Zustand()("drivercards").Single()
        Assert.Equal("C123", karte("driverCardID").ToString)
        ' The card's bytes are posted as Base64 of the file content.
        Assert.Equal(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Karte")), karte("data").ToString)
        Assert.Empty(Directory.GetFiles(D_P("card")))
    End Sub

    <Fact>
    Public Sub Edk_WirdAlsJsonGepostet_UndVerschoben()
        Assert.True(Dienst.Warte(Function() File.Exists(D_P("edkarch/X_20240131_0930_01020304050607.edk"))))
        Dim edk = L.D.Zustand()("edk").Single()
        ' The expected mac is the last field of the EDK file name with its two-digit pairs in
        ' reverse order.
        Assert.Equal("07060504030201", edk("mac").ToString)
        ' user is the account number 1234 from the written account file.
        Assert.Equal("1234", edk("user").ToString)
        Assert.Equal(6, edk("source").Value(Of Integer))
        Assert.Empty(Directory.GetFiles(D_P("edk")))
    End Sub

    Private Function D_P(name As String) As String
        Return L.D.P(name)
    End Function
End Class

Public Class ServiceRestartTests
    <Fact>
    Public Sub Neustart_LaesstGroupoutStehen_UndLaedtSeineDateiAnDieKategorie()
        ' A service of its own, with 101 in category 1 and 102 outside it.
        Using d As New Dienst("{""devices"":[{""id"":""101"",""name"":""LKW 1"",""catid"":1},{""id"":""102"",""name"":""LKW 2""}],""categories"":[{""catid"":1,""name"":""Alle""}]}")
            Dim gruppe = d.P("data/TALNOTIX/ GROUPOUT/Alle (1)")
            d.Start("<DeviceGroups>1</DeviceGroups>", "")
            Assert.True(Dienst.Warte(Function() Directory.Exists(gruppe)))
            ' Stopp also deletes the lock file, so Start can run mono-service again.
            d.Stopp()
            ' The file is written while no service runs, so only the next start can pick it up.
            File.WriteAllText(Path.Combine(gruppe, "info.txt"), "an Alle")
            d.Start("<DeviceGroups>1</DeviceGroups>", "")
            Assert.True(Dienst.Warte(Function() d.Zustand()("uploads").Any(Function(u) u("filename").ToString = "info.txt")), d.Ereignisse())
            ' Only 101 belongs to category 1, so it is the single receiver.
            Assert.Equal("101", d.Zustand()("uploads").Single()("deviceid").ToString)
            ' The existing GROUPOUT folder must not be archived as a foreign folder on restart.
            Assert.False(Directory.Exists(d.P("data/TALNOTIX/ARCHIVES/ GROUPOUT")))
        End Using
    End Sub
End Class

Public Class ServiceUploadErrorTests
    <Fact>
    Public Sub Upload_GatewayNichtErreichbar_DateiBleibtInOut()
        Using d As New Dienst("{""devices"":[{""id"":""101"",""name"":""LKW 1""}]}")
            Dim datei = d.P("data/TALNOTIX/LKW 1 (101)/OUT/einzel.txt")
            ' Counts the "Filewatcher Start" entries in all debug logs; this needs debug set to 1
            ' in the account file.
            Dim durchlaeufe = Function() Directory.GetFiles(d.P("data/TALNOTIX/LOG"), "TALNOTIX_Debug_*.xml").Sum(Function(f) Text.RegularExpressions.Regex.Matches(File.ReadAllText(f), "Filewatcher Start").Count)
            d.Start("<debug>1</debug>", "")
            Assert.True(Dienst.Warte(Function() Directory.Exists(Path.GetDirectoryName(datei)) AndAlso durchlaeufe() >= 1))
            d.GatewayStopp()
            File.WriteAllText(datei, "an 101")
            Dim n = durchlaeufe()
            ' Two more passes must run with the gateway down, and the file must still be in OUT
            ' afterwards.
            Assert.True(Dienst.Warte(Function() durchlaeufe() >= n + 2))
            Assert.True(File.Exists(datei))
        End Using
    End Sub
End Class

Public Class ServiceStartErrorTests
    <Theory>
    <InlineData("0000", True, Nothing, "Der Account konnte nicht erfolgreich geladen werden.")>
    <InlineData("1234", False, Nothing, "Die Fileexceptionliste konnte nicht erfolgreich geladen werden.")>
    <InlineData("1234", True, "Zugang gesperrt", "Die Geräteliste konnte nicht erfolgreich geladen werden.")>
    Public Sub FalscheKonfiguration_StopptDenDienst_MitEreignistext(account As String, mitAusnahmen As Boolean, fehler As String, text As String)
        ' The gateway's fail field is null, or a quoted error text for the device-list case.
        Using d As New Dienst("{""devices"":[{""id"":""101"",""name"":""LKW 1""}],""fail"":" & If(fehler Is Nothing, "null", """" & fehler & """") & "}")
            ' Passing Nothing for the exceptions leaves the exception file unwritten, which causes
            ' the second case's error.
            d.Start("", If(mitAusnahmen, "", Nothing), account)
            Assert.True(Dienst.Warte(Function() d.Ereignisse().Contains(text) AndAlso d.Ereignisse().Contains("Der Dienst wurde gestoppt."), 60), d.Ereignisse())
            ' The service stops before setting up its folders, so ALLOUT never appears.
            Assert.False(Directory.Exists(d.P("data/TALNOTIX/ALLOUT")))
        End Using
    End Sub
End Class
