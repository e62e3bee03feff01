Imports Newtonsoft.Json.Linq

''' <summary>
''' Startet den Dienst so wie die Anwender (mono-service, MONO_IOMAP=all, LANG=de_DE.UTF-8, Ereignisprotokoll
''' als Ordner) gegen den Gateway-Stand-in (stubs/Gateway/gateway.py) auf einem freien Loopback-Port.
''' Der Konfigurationsordner /usr/share/TaltaBex GmbH wird, wo unshare erlaubt ist, nur für den Dienst
''' durch einen temporären Ordner ersetzt; sonst werden die Dateien dort gesichert und danach zurückgelegt.
''' </summary>
Public Class Dienst
    Implements IDisposable

    Public Shared ReadOnly Root As String = Wurzel()
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "svc_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Url As String
    Private ReadOnly _gw As Process
    Private _svc As Process
    Private ReadOnly _konfig As New Konfigordner

    Public Sub New(seed As String)
        For Each d In {"cfg/TALNOTIX.Service.NET", "data/TALNOTIX", "card", "cardarch", "edk", "edkarch", "exc", "ev"}
            Directory.CreateDirectory(P(d))
        Next
        _gw = Gateway(Url, seed)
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
        _svc = _konfig.Starte(P("cfg"), P("svc.sh"))
    End Sub

    ''' <summary>Beendet den Dienst (wie der Monitor vor dem nächtlichen Neustart); Start startet ihn wieder.</summary>
    Public Sub Stopp()
        Beende(_svc)
        File.Delete(P("svc.lock"))
    End Sub

    ''' <summary>Beendet den Gateway-Stand-in; der Dienst erreicht das Gateway danach nicht mehr.</summary>
    Public Sub GatewayStopp()
        Beende(_gw)
    End Sub

    Public Function Zustand() As JObject
        Return JObject.Parse(GatewayZustand(Url))
    End Function

    ''' <summary>Alle Einträge des Ereignisprotokolls (MONO_EVENTLOG_TYPE=local) als ein Text.</summary>
    Public Function Ereignisse() As String
        Return String.Join(vbLf, Directory.GetFiles(P("ev"), "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    Public Shared Function Warte(bedingung As Func(Of Boolean), Optional sekunden As Integer = 120) As Boolean
        Return Testumgebung.Warte(bedingung, sekunden, True)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Beende(_svc)
        Beende(_gw)
        _konfig.Dispose()
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
