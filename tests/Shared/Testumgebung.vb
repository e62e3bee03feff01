''' <summary>
''' Hilfen, die mehrere Testprojekte teilen (eingebunden mit &lt;Compile Include="..\Shared\Testumgebung.vb" /&gt;):
''' Wurzel des Repositorys, Warten auf eine Bedingung, freier Loopback-Port, Gateway-Stand-in, Zuordnungsliste, Prozess beenden.
''' </summary>
Public Module Testumgebung

    ''' <summary>Der Ordner mit stubs/ über dem Ordner des Tests.</summary>
    Public Function Wurzel() As String
        Dim r = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(r, "stubs", "Gateway", "gateway.py"))
            r = Path.GetDirectoryName(r.TrimEnd("/"c))
        End While
        Return r
    End Function

    ''' <summary>Prüft alle 250 ms, bis die Bedingung gilt (mit <paramref name="ioFehler"/> zählt eine IOException als "noch nicht").</summary>
    Public Function Warte(bedingung As Func(Of Boolean), Optional sekunden As Integer = 60, Optional ioFehler As Boolean = False) As Boolean
        For i = 1 To sekunden * 4
            Try
                If bedingung() Then Return True
            Catch ex As IOException When ioFehler
            End Try
            System.Threading.Thread.Sleep(250)
        Next
        Return False
    End Function

    Public Function FreierPort() As Integer
        Dim l As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        l.Start()
        FreierPort = CType(l.LocalEndpoint, System.Net.IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Startet stubs/Gateway/gateway.py auf einem freien Loopback-Port mit dem Zustand <paramref name="seed"/>; url endet auf "/".</summary>
    Public Function Gateway(ByRef url As String, Optional seed As String = Nothing) As Process
        Dim gw = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Wurzel(), "stubs", "Gateway", "gateway.py") & """ 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        url = "http://127.0.0.1:" & gw.StandardOutput.ReadLine().Split(":"c).Last() & "/"
        If seed IsNot Nothing Then
            Using wc As New System.Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}
                wc.UploadString(url & "_state", seed)
            End Using
        End If
        Return gw
    End Function

    ''' <summary>Der Zustand des Gateway-Stand-ins unter <paramref name="url"/> als JSON-Text.</summary>
    Public Function GatewayZustand(url As String) As String
        Using wc As New System.Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}
            Return wc.DownloadString(url & "_state")
        End Using
    End Function

    ''' <summary>Wartet bis zu 10 s, bis ein Server auf dem Loopback-Port annimmt.</summary>
    Public Sub WartePort(port As Integer)
        For i = 1 To 100
            Try
                Using c As New System.Net.Sockets.TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As System.Net.Sockets.SocketException
                System.Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>Eine Zuordnungsliste der individuellen Emulation (TALNOTIX_EMU_Individual_AssignList_*.xml) vom Typ <paramref name="typ"/>; je Paar "CSV-Spalte=TaltaBex-Feld".</summary>
    Public Function Zuordnung(typ As String, ParamArray paare() As String) As String
        Return "<IndividualAssignTotal><AssignList><IndividualAssignListType><Type>" & typ & "</Type><IndividualAssignList>" &
            String.Concat(paare.Select(Function(p) "<IndividualAssign><Emulation>" & p.Split("="c)(0) & "</Emulation><TaltaBex>" & p.Split("="c)(1) & "</TaltaBex></IndividualAssign>")) &
            "</IndividualAssignList><Text_template>Halt {Ort}</Text_template><CSV_Column_List>" & String.Concat(paare.Select(Function(p) "<string>" & p.Split("="c)(0) & "</string>")) &
            "</CSV_Column_List></IndividualAssignListType></AssignList></IndividualAssignTotal>"
    End Function

    ''' <summary>Beendet den Prozess, falls er noch läuft, und wartet bis zu <paramref name="ms"/> Millisekunden.</summary>
    Public Sub Beende(pr As Process, Optional ms As Integer = 10000)
        Try
            If pr IsNot Nothing AndAlso Not pr.HasExited Then pr.Kill() : pr.WaitForExit(ms)
        Catch
        End Try
    End Sub
End Module

''' <summary>
''' Der Konfigurationsordner /usr/share/TaltaBex GmbH/TALNOTIX.Service.NET für ein gestartetes Programm: wo unshare erlaubt ist,
''' wird ein Testordner nur für dieses Programm darübergelegt; sonst werden die Dateien dort gesichert, ersetzt und bei Dispose zurückgelegt.
''' </summary>
Public Class Konfigordner
    Implements IDisposable

    Public Shared ReadOnly Echt As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")
    Private _saved As Dictionary(Of String, Byte())
    Private _createdCfg As Boolean

    ''' <summary>Startet "sh <paramref name="skript"/>" mit <paramref name="cfg"/> (darin TALNOTIX.Service.NET) an Stelle von /usr/share/TaltaBex GmbH (auch erneut, nach dem Ende des Programms; gesichert wird nur beim ersten Mal).</summary>
    Public Function Starte(cfg As String, skript As String) As Process
        Dim mount = skript & ".mount"
        File.WriteAllText(mount, "mount --bind '" & cfg & "' '" & Path.GetDirectoryName(Echt) & "' && exec sh '" & skript & "'" & vbLf)
        _createdCfg = _createdCfg OrElse Not Directory.Exists(Path.GetDirectoryName(Echt))
        Directory.CreateDirectory(Echt)
        If KannUnshare(cfg) Then Return Lauf("unshare", "-m sh """ & mount & """")
        If _saved Is Nothing Then _saved = Directory.GetFiles(Echt).ToDictionary(Function(f) f, Function(f) File.ReadAllBytes(f))
        For Each f In Directory.GetFiles(Echt) : File.Delete(f) : Next
        For Each f In Directory.GetFiles(Path.Combine(cfg, "TALNOTIX.Service.NET")) : File.Copy(f, Path.Combine(Echt, Path.GetFileName(f))) : Next
        Return Lauf("sh", """" & skript & """")
    End Function

    Private Shared Function Lauf(exe As String, args As String) As Process
        Return Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
    End Function

    Private Shared Function KannUnshare(ordner As String) As Boolean
        Try
            Dim pr = Lauf("unshare", "-m mount --bind """ & ordner & """ """ & ordner & """")
            pr.WaitForExit()
            Return pr.ExitCode = 0
        Catch ex As ComponentModel.Win32Exception
            Return False
        End Try
    End Function

    ''' <summary>Legt gesicherte Dateien zurück (erst nach dem Ende der Programme aufrufen).</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _saved IsNot Nothing Then
            For Each f In Directory.GetFiles(Echt) : File.Delete(f) : Next
            For Each kv In _saved : File.WriteAllBytes(kv.Key, kv.Value) : Next
        End If
        Try
            If _createdCfg AndAlso Not Directory.EnumerateFileSystemEntries(Echt).Any() Then Directory.Delete(Path.GetDirectoryName(Echt), True)
        Catch
        End Try
    End Sub
End Class
