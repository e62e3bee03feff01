Imports System.Net
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Startet den Dienst so wie die Anwender (mono-service, MONO_IOMAP=all, LANG=de_DE.UTF-8, Ereignisprotokoll
''' als Ordner) gegen den Gateway-Stand-in (stubs/Gateway/gateway.py) auf einem freien Loopback-Port.
''' Der Konfigurationsordner /usr/share/TaltaBex GmbH wird, wo unshare erlaubt ist, nur für den Dienst
''' durch einen temporären Ordner ersetzt; sonst werden die Dateien dort gesichert und danach zurückgelegt.
''' </summary>
Public Class Dienst
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindeRoot()
    Private Shared ReadOnly RealCfg As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "svc_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Url As String
    Private ReadOnly _gw As Process
    Private _svc As Process
    Private _saved As Dictionary(Of String, Byte())
    Private _createdCfg As Boolean

    Public Sub New(seed As String)
        For Each d In {"cfg/TALNOTIX.Service.NET", "data/TALNOTIX", "card", "cardarch", "edk", "edkarch", "exc", "ev"}
            Directory.CreateDirectory(P(d))
        Next
        _gw = Process.Start(New ProcessStartInfo("python3", Path.Combine(Root, "stubs", "Gateway", "gateway.py") & " 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Url = "http://127.0.0.1:" & _gw.StandardOutput.ReadLine().Split(":"c).Last() & "/"
        Using wc As New WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.UploadString(Url & "_state", seed)
        End Using
    End Sub

    Public Function P(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>Schreibt Konto (Elemente nach account/key/URLs/Ordnern) und Ausnahmeliste und startet mono-service.</summary>
    Public Sub Start(konto As String, ausnahmen As String, Optional account As String = "1234")
        Dim cfg = P("cfg/TALNOTIX.Service.NET")
        File.WriteAllText(Path.Combine(cfg, "TALNOTIX_account.xml"), "<Account><account>" & account & "</account><key>geheim</key>" &
            "<url_www>" & Url & "?</url_www><url_live>" & Url & "?</url_live><dir_talnotix>" & P("data/TALNOTIX") & "</dir_talnotix>" &
            "<dir_debug>" & P("data/TALNOTIX/LOG") & "</dir_debug><emulation>0</emulation>" & konto & "</Account>")
        If ausnahmen IsNot Nothing Then File.WriteAllText(Path.Combine(cfg, "TALNOTIX_file_exceptions.xml"), "<FileExceptionList>" & ausnahmen & "</FileExceptionList>")
        File.WriteAllText(P("svc.sh"), "export MONO_IOMAP=all LANG=de_DE.UTF-8 MONO_EVENTLOG_TYPE=local:" & P("ev") & vbLf &
            "exec mono-service -d:" & Dir & " -l:" & P("svc.lock") & " --no-daemon " & Path.Combine(Root, "bin", "TALNOTIX.Service.NET.exe") & vbLf)
        File.WriteAllText(P("mount.sh"), "mount --bind """ & P("cfg") & """ """ & Path.GetDirectoryName(RealCfg) & """ && exec sh " & P("svc.sh") & vbLf)
        _createdCfg = Not Directory.Exists(Path.GetDirectoryName(RealCfg))
        Directory.CreateDirectory(RealCfg)
        If KannUnshare() Then
            _svc = Lauf("unshare", "-m sh " & P("mount.sh"))
        Else
            _saved = Directory.GetFiles(RealCfg).ToDictionary(Function(f) f, Function(f) File.ReadAllBytes(f))
            For Each f In Directory.GetFiles(RealCfg) : File.Delete(f) : Next
            For Each f In Directory.GetFiles(cfg) : File.Copy(f, Path.Combine(RealCfg, Path.GetFileName(f))) : Next
            _svc = Lauf("sh", P("svc.sh"))
        End If
    End Sub

    Private Shared Function Lauf(exe As String, args As String) As Process
        Return Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
    End Function

    Private Function KannUnshare() As Boolean
        Try
            Dim pr = Lauf("unshare", "-m mount --bind " & P("cfg") & " " & P("cfg"))
            pr.WaitForExit()
            Return pr.ExitCode = 0
        Catch ex As ComponentModel.Win32Exception
            Return False
        End Try
    End Function

    Public Function Zustand() As JObject
        Using wc As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Return JObject.Parse(wc.DownloadString(Url & "_state"))
        End Using
    End Function

    ''' <summary>Alle Einträge des Ereignisprotokolls (MONO_EVENTLOG_TYPE=local) als ein Text.</summary>
    Public Function Ereignisse() As String
        Return String.Join(vbLf, Directory.GetFiles(P("ev"), "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    Public Shared Function Warte(bedingung As Func(Of Boolean), Optional sekunden As Integer = 120) As Boolean
        For i = 1 To sekunden * 4
            Try
                If bedingung() Then Return True
            Catch ex As IOException
            End Try
            Thread.Sleep(250)
        Next
        Return False
    End Function

    Private Shared Function FindeRoot() As String
        Dim r = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(r, "stubs", "Gateway", "gateway.py"))
            r = Path.GetDirectoryName(r.TrimEnd("/"c))
        End While
        Return r
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each pr In {_svc, _gw}
            Try
                If pr IsNot Nothing AndAlso Not pr.HasExited Then pr.Kill() : pr.WaitForExit(10000)
            Catch
            End Try
        Next
        If _saved IsNot Nothing Then
            For Each f In Directory.GetFiles(RealCfg) : File.Delete(f) : Next
            For Each kv In _saved : File.WriteAllBytes(kv.Key, kv.Value) : Next
        End If
        Try
            If _createdCfg AndAlso Not Directory.EnumerateFileSystemEntries(RealCfg).Any() Then Directory.Delete(Path.GetDirectoryName(RealCfg), True)
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
