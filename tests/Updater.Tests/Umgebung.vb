Imports System.Net

''' <summary>
''' Startet den manuellen Updater (bin/TALNOTIX.ServiceStop.NET.exe) wie die Anwender (Mono, MONO_IOMAP=all,
''' LANG=de_DE.UTF-8) unter Xvfb in einem eigenen Programmordner (Verknüpfungen auf bin/), das Konto mit dem Gateway-Stand-in
''' (stubs/Gateway/gateway.py) als Gateway und Versionsdienst. Der FTP-Server ist python3-pyftpdlib; beide auf freien
''' Loopback-Ports. Der Konfigurationsordner /usr/share/TaltaBex GmbH wird, wo
''' unshare erlaubt ist, nur für das Programm durch einen temporären Ordner ersetzt; sonst gesichert und zurückgelegt.
''' Die Oberfläche wird mit xdotool bedient; Meldungen werden mit Strg+C kopiert und mit xclip gelesen.
''' </summary>
Public Class Umgebung
    Implements IDisposable

    Public Shared ReadOnly Root As String = Wurzel()
    Public Shared ReadOnly Dienste As String() = {"TALNOTIX.Service.NET", "TALNOTIX.ServiceMonitor.NET"}
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "upd_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _gw As Process
    Private _ftp As Process
    Private _app As Process
    Private _form As String
    Private _meldung As String = ""
    Private ReadOnly _konfig As New Konfigordner

    ''' <summary>Versionsdienst mit der Version <paramref name="server"/>, TALNOTIX_updater.xml mit <paramref name="client"/>.</summary>
    Public Sub New(server As String, client As String)
        For Each d In {"prog", "cfg/TALNOTIX.Service.NET", "ftp/" & server, "tmp", "data/TALNOTIX/LOG"}
            Directory.CreateDirectory(P(d))
        Next
        Sh("ln -s '" & Path.Combine(Root, "bin") & "'/* prog/")
        Dim url As String = Nothing
        _gw = Gateway(url)
        Try
            Vorbereiten(server, client, url)
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Vorbereiten(server As String, client As String, url As String)
        _ftp = Process.Start(New ProcessStartInfo("sh", "-c ""exec /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 0 -d ftp -u talnotix -P geheim 2> ftp.log""") With {.UseShellExecute = False, .WorkingDirectory = Dir})
        Dim ftpPort As String = Nothing
        Assert.True(Warte(Function()
                              ftpPort = Text.RegularExpressions.Regex.Match(If(File.Exists(P("ftp.log")), File.ReadAllText(P("ftp.log")), ""), "starting FTP server on 127\.0\.0\.1:(\d+)").Groups(1).Value
                              Return ftpPort <> ""
                          End Function, 30), "FTP-Server startet nicht")
        Using wc As New WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.UploadString(url & "_state", "{""devices"": [{""id"": ""11"", ""name"": ""LKW 1""}], ""version"": {""version"": """ & server & """, ""art"": ""ftp"", ""url"": ""ftp://127.0.0.1:" & ftpPort & "/"", ""username"": ""talnotix"", ""password"": ""geheim""}}")
        End Using
        File.WriteAllText(P("cfg/TALNOTIX.Service.NET/TALNOTIX_account.xml"), "<Account><account>1234</account><key>geheim</key><url_www>" & url & "?</url_www><url_live>" & url &
            "?</url_live><url_version>" & url & "TALNOTIX/</url_version><dir_talnotix>" & P("data") & "</dir_talnotix><dir_debug>" & P("data/TALNOTIX/LOG") & "</dir_debug><emulation>0</emulation></Account>")
        File.WriteAllText(P("cfg/TALNOTIX.Service.NET/TALNOTIX_file_exceptions.xml"), "<FileExceptionList></FileExceptionList>")
        File.WriteAllText(Updater, "<Updater><version>" & client & "</version><activate>1</activate><restart>1</restart></Updater>")
    End Sub

    Public Function P(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    Public ReadOnly Property Updater As String
        Get
            Return P("cfg/TALNOTIX.Service.NET/TALNOTIX_updater.xml")
        End Get
    End Property

    ''' <summary>Befehlszeile im Testordner (Dateinamen mit "\" bleiben so, wie sie sind).</summary>
    Public Sub Sh(befehl As String)
        Dim pr = Process.Start(New ProcessStartInfo("sh", "-c """ & befehl.Replace("""", "\""") & """") With {.UseShellExecute = False, .WorkingDirectory = Dir})
        pr.WaitForExit()
        Assert.True(pr.ExitCode = 0, befehl)
    End Sub

    ''' <summary>Startet das Programm (mit <paramref name="mitDiensten"/> vorher beide Dienste mit mono-service) und wartet auf sein Fenster.</summary>
    Public Sub Start(Optional mitDiensten As Boolean = False)
        Dim app As New Text.StringBuilder
        app.Append("exec > '" & P("app.log") & "' 2>&1" & vbLf & "cd '" & P("prog") & "'" & vbLf & "export MONO_IOMAP=all LANG=de_DE.UTF-8 TMPDIR='" & P("tmp") & "' TALNOTIX_LOCKDIR='" & P("tmp") & "'" & vbLf)
        If mitDiensten Then
            For Each d In Dienste
                app.Append("mono-service '-l:" & P("tmp/" & d & ".lock") & "' '-d:" & P("prog") & "' '" & P("prog/" & d & ".exe") & "'" & vbLf)
            Next
        End If
        File.WriteAllText(P("app.sh"), app.Append("exec mono TALNOTIX.ServiceStop.NET.exe" & vbLf).ToString())
        _app = _konfig.Starte(P("cfg"), P("app.sh"))
        _form = WarteAuf("TALNOTIX.Service.NET")
    End Sub

    ''' <summary>Prozess-IDs der laufenden Dienste (aus den Sperrdateien von mono-service).</summary>
    Public Function DienstProzesse() As Integer()
        Dim ids As Integer() = Nothing
        Assert.True(Warte(Function()
                              ids = Dienste.Select(Function(d) If(File.Exists(P("tmp/" & d & ".lock")), CInt(File.ReadAllText(P("tmp/" & d & ".lock")).Trim()), 0)).ToArray()
                              Return ids.All(Function(id) Laeuft(id))
                          End Function, 60), "Dienste starten nicht: " & Protokoll())
        Return ids
    End Function

    ''' <summary>Ausgaben des Programms und der Dienste.</summary>
    Public Function Protokoll() As String
        Return If(File.Exists(P("app.log")), File.ReadAllText(P("app.log")), "")
    End Function

    Public Shared Function Laeuft(id As Integer) As Boolean
        Try
            Return id <> 0 AndAlso File.ReadAllText("/proc/" & id & "/cmdline").Contains(".exe")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Prozesse, die aus diesem Test gestartet wurden (ihre Umgebung nennt den Sperrordner des Tests), mit diesem Programm in der Befehlszeile.</summary>
    Public Function Prozesse(programm As String) As Integer()
        Return Process.GetProcesses().Select(Function(pr) pr.Id).Where(Function(id)
                                                                             Try
                                                                                 Return File.ReadAllText("/proc/" & id & "/environ").Contains("TALNOTIX_LOCKDIR=" & P("tmp") & vbNullChar) AndAlso
                                                                                     File.ReadAllText("/proc/" & id & "/cmdline").Contains(programm)
                                                                             Catch ex As Exception
                                                                                 Return False
                                                                             End Try
                                                                         End Function).ToArray()
    End Function

    Private Shared Function X(programm As String, args As String) As String
        Dim pr = Process.Start(New ProcessStartInfo(programm, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim o = pr.StandardOutput.ReadToEnd()
        pr.WaitForExit()
        Return o
    End Function

    ''' <summary>Fenster (auch Steuerelemente: Mono benennt sie nach ihrem Text) mit genau diesem Namen.</summary>
    Public Shared Function Fenster(name As String) As String()
        Return X("xdotool", "search --onlyvisible --name ""^" & name & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function WarteAuf(name As String, Optional ausser As String = Nothing) As String
        Dim id As String = Nothing
        Assert.True(Warte(Function()
                              If _app.HasExited Then Assert.True(False, "Das Programm hat sich beendet, ohne """ & name & """ zu zeigen: " & Protokoll())
                              id = Fenster(name).LastOrDefault(Function(f) f <> ausser)
                              Return id IsNot Nothing
                          End Function, 60), "Kein Fenster """ & name & """")
        Return id
    End Function

    Public Sub Klick(name As String)
        X("xdotool", "mousemove --window " & WarteAuf(name) & " 8 8 click 1")
    End Sub

    ''' <summary>Wartet auf ein Meldungsfenster, liest seinen Text (Strg+C) und schließt es mit OK.</summary>
    Public Function Meldung() As String
        Dim box = WarteAuf("TALNOTIX.Service.NET", _form)
        Dim text As String = Nothing
        Assert.True(Warte(Function()
                              X("xdotool", "key --window " & box & " ctrl+c")
                              text = X("xclip", "-o -selection clipboard")
                              Return text.Contains("---") AndAlso text <> _meldung
                          End Function, 30), "Meldung nicht lesbar")
        _meldung = text
        Klick("OK")
        Assert.True(Warte(Function() Not Fenster("TALNOTIX.Service.NET").Contains(box), 30))
        Return text
    End Function

    ''' <summary>Wartet auf das Ende des Programms; gibt seinen Exit-Code zurück.</summary>
    Public Function Ende() As Integer
        Assert.True(_app.WaitForExit(60000), "Das Programm beendet sich nicht")
        Return _app.ExitCode
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Programm, Dienste und Tray-Programm dieses Tests, dann FTP-Server und Gateway.
        Dim ids = Prozesse(".exe").ToList()
        If _app IsNot Nothing Then ids.Add(_app.Id)
        For Each pr In {_ftp, _gw}
            If pr IsNot Nothing Then ids.Add(pr.Id)
        Next
        For Each id In ids
            If Not Directory.Exists("/proc/" & id) Then Continue For
            Try
                Dim pr = Process.GetProcessById(id)
                If Not pr.HasExited Then pr.Kill() : pr.WaitForExit(10000)
            Catch
            End Try
        Next
        _konfig.Dispose()
        Try
            ' rm, weil es den Verknüpfungen auf bin/ nicht folgt
            Process.Start("rm", "-rf '" & Dir & "'").WaitForExit()
        Catch
        End Try
    End Sub
End Class
