Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Testumgebung einer Emulation: startet den Gateway-Stand-in (stubs/Gateway/gateway.py) auf einem
''' freien Loopback-Port mit dem übergebenen Zustand, legt Konto und Emulationseinstellungen in einem
''' temporären Ordner an und baut die Emulation so zusammen wie der Dienst (pusf_fill_emulationlist,
''' TaltaBex.puf_load_emulation_list, je Thread ein pusf_DeepClone).
''' </summary>
Public Class Umgebung
    Implements IDisposable

    ''' <summary>Die Threads der Emulation enden nie (On Error Resume Next übergeht auch Abort) und legen
    ''' ihr Log neu an; darum liegt alles unter einem Ordner je Testprozess, der bei Prozessende fällt.</summary>
    Private Shared ReadOnly Basis As String = Prozessordner()
    Public ReadOnly Dir As String = Path.Combine(Basis, Guid.NewGuid.ToString("N"))
    Public ReadOnly User As Account
    Public Emulation As IEmulation
    Private ReadOnly _url As String
    Private ReadOnly _gw As Process
    Private ReadOnly _threads As New List(Of Thread)

    Public Sub New(seed As String)
        For Each d In {"ToGPS", "ToEmu", "Log", "Success", "Error", "cfg"}
            Directory.CreateDirectory(Path.Combine(Dir, d))
        Next
        _gw = Gateway(_url, seed)
        User = New Account With {.account = "1234", .key = "geheim", .url_www = _url & "?", .url_live = _url & "?",
            .url_received = _url & "v1/dataoverip/message/list/received?", .dir_config = P("cfg"), .dir_debug = P("Log"), .dir_talnotix = Dir, .zip = "1", .debug = "1", .deleteInvalidOrderState = "0"}
    End Sub

    Private Shared Function Prozessordner() As String
        Dim d = Path.Combine(Path.GetTempPath(), "Emulation.Tests." & Process.GetCurrentProcess.Id)
        Dim weg As EventHandler = Sub() If Directory.Exists(d) Then Directory.Delete(d, True)
        AddHandler AppDomain.CurrentDomain.ProcessExit, weg
        AddHandler AppDomain.CurrentDomain.DomainUnload, weg
        Return d
    End Function

    Public Function P(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>Schreibt TALNOTIX_EMU_name.xml und lädt die Emulation nr wie der Dienst.</summary>
    Public Sub Lade(nr As String, name As String, Optional einstellungen As String = "")
        File.WriteAllText(Path.Combine(P("cfg"), "TALNOTIX_EMU_" & name & ".xml"),
            "<Emulation><dir_to_gps>" & P("ToGPS") & "</dir_to_gps><dir_to_emu>" & P("ToEmu") & "</dir_to_emu><dir_log>" & P("Log") &
            "</dir_log><dir_archiv_success>" & P("Success") & "</dir_archiv_success><dir_archiv_error>" & P("Error") &
            "</dir_archiv_error><active_log>1</active_log><active_archiv_success>1</active_archiv_success><active_archiv_error>1</active_archiv_error>" &
            "<Positionwatcher_interval>60000</Positionwatcher_interval><Fmswatcher_interval>5</Fmswatcher_interval><Status_interval>5</Status_interval>" & einstellungen & "</Emulation>")
        User.emulation = nr
        Dim list As New List(Of IEmulation)
        Assert.True(pusf_fill_emulationlist(User, New FileExceptionList, pusf_get_ApplianceList(User), list))
        Assert.True(New TaltaBex With {.User = User, .EmulationList = list}.puf_load_emulation_list())
        Emulation = list(0)
    End Sub

    ''' <summary>Startet die genannten Thread-Methoden (pus_Filewatcher …) je auf einer eigenen Kopie.</summary>
    Public Sub Starte(ParamArray jobs() As String)
        For Each job In jobs
            Dim c As IEmulation = pusf_DeepClone(Emulation)
            Dim t As New Thread(Sub() CallByName(c, job, CallType.Method)) With {.IsBackground = True}
            t.Start()
            _threads.Add(t)
        Next
    End Sub

    Public Function Warte(bedingung As Func(Of Boolean), Optional schritte As Integer = 100) As Boolean
        For i = 1 To schritte
            If bedingung() Then Return True
            Thread.Sleep(200)
        Next
        Return False
    End Function

    Public Function Dateien(ordner As String) As String()
        Return Directory.GetFiles(P(ordner)).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
    End Function

    ''' <summary>Die Debug-Protokolle der Emulation, als Meldung für fehlgeschlagene Prüfungen.</summary>
    Public Function Protokoll() As String
        Return String.Join(vbLf, Directory.GetFiles(P("Log")).Select(Function(f) File.ReadAllText(f)))
    End Function

    Public Function State() As JObject
        Return JObject.Parse(GatewayZustand(_url))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t In _threads
            Try
                t.Abort()
            Catch
            End Try
        Next
        Beende(_gw)
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
