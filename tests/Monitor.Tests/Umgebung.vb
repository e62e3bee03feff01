' Test surroundings: a temp folder per test (lock files, event log, data), the config files of
' /usr/share/TaltaBex GmbH/TALNOTIX.Service.NET (fixed path), a device list answered on a loopback
' port, and the services started with mono-service. Where unshare -m is allowed, the services see
' the test's own config folder mounted over /usr/share/TaltaBex GmbH; files written to the real
' folder are saved and put back afterwards, under the shared lock file /tmp/TALNOTIX.Konfig.testlock.
Friend Class Umgebung
    Implements IDisposable

    Public Shared ReadOnly Konfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")
    Const SperrDatei As String = "/tmp/TALNOTIX.Konfig.testlock"
    Shared ReadOnly Privat As Boolean = KannUnshare()

    Public ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "monitortest_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly LockDir As String = Path.Combine(Ordner, "lock")
    Public ReadOnly Programme As String

    Private ReadOnly _sperre As FileStream
    Private ReadOnly _gesichert As New Dictionary(Of String, Byte())
    Private ReadOnly _neu As New List(Of String)
    Private _gateway As Net.HttpListener
    Private _port As Integer

    Public Sub New()
        Dim d As String = Path.GetDirectoryName(New Uri(GetType(Umgebung).Assembly.CodeBase).LocalPath)
        Do Until d Is Nothing OrElse File.Exists(Path.Combine(d, "TALNOTIX.sln"))
            d = Path.GetDirectoryName(d)
        Loop
        Programme = Path.Combine(d, "bin")
        Dim bis As Date = Now.AddMinutes(5)
        Do
            Try
                _sperre = New FileStream(SperrDatei, FileMode.CreateNew)
                Exit Do
            Catch ex As IOException
                If Now > bis OrElse (File.Exists(SperrDatei) AndAlso File.GetLastWriteTime(SperrDatei) < Now.AddMinutes(-5)) Then File.Delete(SperrDatei)
                Thread.Sleep(200)
            End Try
        Loop
        Directory.CreateDirectory(LockDir)
        For Each p As String In {Path.GetDirectoryName(Konfig), Konfig}
            If Not Directory.Exists(p) Then Directory.CreateDirectory(p) : _neu.Add(p)
        Next
    End Sub

    Private Shared Function KannUnshare() As Boolean
        Try
            Dim pr As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("unshare", "-m mount --bind /tmp /tmp") With {.UseShellExecute = False})
            pr.WaitForExit()
            Return pr.ExitCode = 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Writes a config file for the services (echt: in the real folder, for this process); Nothing removes it.</summary>
    Public Sub Datei(name As String, inhalt As String, Optional echt As Boolean = False)
        Dim p As String = Path.Combine(Konfig, name)
        If Privat AndAlso Not echt Then
            p = Path.Combine(Ordner, "cfg", "TALNOTIX.Service.NET", name)
            Directory.CreateDirectory(Path.GetDirectoryName(p))
        ElseIf Not _gesichert.ContainsKey(p) Then
            _gesichert(p) = If(File.Exists(p), File.ReadAllBytes(p), Nothing)
        End If
        If inhalt Is Nothing Then File.Delete(p) Else File.WriteAllText(p, inhalt)
    End Sub

    ''' <summary>Account, updater and an empty file-exception list; the device list comes from a loopback port.</summary>
    Public Sub Konfiguration(account As String, restart As String, Optional echt As Boolean = False, Optional emulation As String = "0")
        If _gateway Is Nothing Then
            _port = FreierPort()
            _gateway = New Net.HttpListener()
            _gateway.Prefixes.Add("http://127.0.0.1:" & _port & "/")
            _gateway.Start()
            Dim t As New Thread(AddressOf Antworten) With {.IsBackground = True}
            t.Start()
        End If
        Datei("TALNOTIX_account.xml", String.Format("<?xml version=""1.0"" encoding=""utf-8""?><Account><account>{0}</account><key>k</key>" &
            "<url_live>http://127.0.0.1:{1}/?</url_live><url_www>http://127.0.0.1:{1}/?</url_www><dir_talnotix>{2}/daten</dir_talnotix>" &
            "<dir_debug>{2}/log</dir_debug><emulation>{3}</emulation><Filewatcher>0</Filewatcher><Devicewatcher>0</Devicewatcher></Account>", account, _port, Ordner, emulation), echt)
        Datei("TALNOTIX_updater.xml", "<?xml version=""1.0"" encoding=""utf-8""?><Updater><restart>" & restart & "</restart></Updater>", echt)
        Datei("TALNOTIX_file_exceptions.xml", "<?xml version=""1.0"" encoding=""utf-8""?><FileExceptionList />", echt)
    End Sub

    Private Sub Antworten()
        Try
            Do
                Dim c As Net.HttpListenerContext = _gateway.GetContext()
                Dim b As Byte() = Text.Encoding.UTF8.GetBytes("return:=-1;reason:=ok;anzahl:=1;name1:=LKW;id1:=1")
                c.Response.OutputStream.Write(b, 0, b.Length)
                c.Response.Close()
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>Starts a service with mono-service as README does, with its lock file in LockDir; returns its process id.
    ''' uhrzeit (hh:mm:ss): libfaketime lets the clock of the process start at that time of day and run on.</summary>
    Public Function Starte(dienst As String, Optional uhrzeit As String = Nothing) As Integer
        Dim befehl As String = String.Format("mono-service -l:{0} -d:{1} {2}", LockDatei(dienst), Ordner, Path.Combine(Programme, dienst & ".exe"))
        If Privat Then
            Directory.CreateDirectory(Path.Combine(Ordner, "cfg", "TALNOTIX.Service.NET"))
            befehl = String.Format("mount --bind ""{0}"" ""{1}"" && exec {2}", Path.Combine(Ordner, "cfg"), Path.GetDirectoryName(Konfig), befehl)
        End If
        File.WriteAllText(Path.Combine(Ordner, "start.sh"), befehl & vbLf)
        Dim psi As New Diagnostics.ProcessStartInfo(If(Privat, "unshare", "sh"), If(Privat, "-m sh ", "") & Path.Combine(Ordner, "start.sh")) With {.UseShellExecute = False}
        psi.EnvironmentVariables("TALNOTIX_LOCKDIR") = LockDir
        psi.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(Ordner, "ereignisse")
        If uhrzeit IsNot Nothing Then
            psi.EnvironmentVariables("LD_PRELOAD") = "/usr/lib/x86_64-linux-gnu/faketime/libfaketime.so.1"
            psi.EnvironmentVariables("FAKETIME") = "@2026-12-16 " & uhrzeit
        End If
        Diagnostics.Process.Start(psi).WaitForExit()
        Dim id As Integer = 0
        For i As Integer = 1 To 200
            id = Pid(dienst)
            If id <> 0 Then Exit For
            Thread.Sleep(100)
        Next
        Return id
    End Function

    Public Function LockDatei(dienst As String) As String
        Return Path.Combine(LockDir, dienst & ".lock")
    End Function

    ''' <summary>Process id in the service's lock file while that process runs, else 0.</summary>
    Public Function Pid(dienst As String) As Integer
        Try
            Dim id As Integer = CInt(File.ReadAllText(LockDatei(dienst)).Trim())
            If Lebt(id) Then Return id
        Catch
        End Try
        Return 0
    End Function

    Public Shared Function Lebt(id As Integer) As Boolean
        Try
            Return File.ReadAllText("/proc/" & id & "/cmdline").Length > 0
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub Signal(id As Integer, sig As String)
        Diagnostics.Process.Start("kill", "-" & sig & " " & id).WaitForExit()
    End Sub

    ''' <summary>All event-log entries written so far, oldest first.</summary>
    Public Function Ereignisse() As String
        Dim d As String = Path.Combine(Ordner, "ereignisse", "Application")
        If Not Directory.Exists(d) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(d, "*.log").OrderBy(Function(f) CInt(Path.GetFileNameWithoutExtension(f))).Select(Function(f) File.ReadAllText(f)))
    End Function

    ''' <summary>Waits until the event log holds the text (anzahl times).</summary>
    Public Function Warte(text As String, Optional sekunden As Integer = 30, Optional anzahl As Integer = 1) As Boolean
        Dim bis As Date = Now.AddSeconds(sekunden)
        Do
            Dim e As String = Ereignisse()
            If (e.Length - e.Replace(text, "").Length) \ text.Length >= anzahl Then Return True
            If Now > bis Then Return False
            Thread.Sleep(200)
        Loop
    End Function

    Public Shared Function WarteEnde(id As Integer, Optional sekunden As Integer = 30) As Boolean
        For i As Integer = 1 To sekunden * 10
            If Not Lebt(id) Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>Ids of the running processes whose command line holds the text (a lock file or the lock folder).</summary>
    Public Shared Function Prozesse(text As String) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For Each p As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Integer.TryParse(Path.GetFileName(p), id) Then
                Try
                    If File.ReadAllText(Path.Combine(p, "cmdline")).Contains(text) Then ids.Add(id)
                Catch
                End Try
            End If
        Next
        Return ids
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ends the processes this test started (their command lines name its lock folder).
        For Each id As Integer In Prozesse(LockDir)
            Signal(id, "TERM")
            If Not WarteEnde(id, 10) Then Signal(id, "KILL")
        Next
        If _gateway IsNot Nothing Then _gateway.Close()
        For Each kv In _gesichert
            If kv.Value Is Nothing Then File.Delete(kv.Key) Else File.WriteAllBytes(kv.Key, kv.Value)
        Next
        For Each p As String In Enumerable.Reverse(_neu)
            If Directory.GetFileSystemEntries(p).Length = 0 Then Directory.Delete(p)
        Next
        Try
            Directory.Delete(Ordner, True)
        Catch
        End Try
        _sperre.Dispose()
        File.Delete(SperrDatei)
    End Sub

End Class
