' Stand-in for the Astrata positions service (SOAP, contract AstrataPositions.PositionsService),
' a server that can't be had. It hosts the program's own contract with a plain BasicHttpBinding on
' 127.0.0.1, writes every submitted position as one line to a record file and answers with a
' status: 0 = angenommen; 3 = Kunde unbekannt (Credentials.Client differs from the expected client);
' 6 = Position ohne Koordinaten.
'
' Start:  mono bin/AstrataPositionsStandIn.exe PORT RECORDFILE [CLIENT]
'         listens on http://127.0.0.1:PORT/PositionsService until it is ended (TERM, Ctrl+C).
' Record: one tab-separated line per position:
'         time, Client, UserName, Password, CID, From, RequestId, Latitude, Longitude, Status
Imports System.IO
Imports System.ServiceModel

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Single)>
Public Class PositionsStandIn
    Implements PositionsService

    Private ReadOnly _recordFile As String
    Private ReadOnly _client As String

    Public Sub New(ByVal recordFile As String, ByVal client As String)
        _recordFile = recordFile
        _client = client
    End Sub

    Public Function SubmitPosition(ByVal credentials As Credentials, ByVal positions() As Position) As Response() Implements PositionsService.SubmitPosition
        Dim result As New List(Of Response)
        For Each p In If(positions, New Position() {})
            Dim r As New Response With {.Status = 0, .Message = "angenommen"}
            If Not String.IsNullOrEmpty(_client) AndAlso (credentials Is Nothing OrElse credentials.Client <> _client) Then
                r = New Response With {.Status = 3, .Message = "Kunde unbekannt"}
            ElseIf Not p.Latitude.HasValue OrElse Not p.Longitude.HasValue Then
                r = New Response With {.Status = 6, .Message = "Position ohne Koordinaten"}
            End If
            File.AppendAllText(_recordFile, String.Join(vbTab, DateTime.Now.ToString("s"), credentials?.Client, credentials?.UserName, credentials?.Password,
                p.CID, p.From, p.RequestId, Convert.ToString(p.Latitude, Globalization.CultureInfo.InvariantCulture),
                Convert.ToString(p.Longitude, Globalization.CultureInfo.InvariantCulture), r.Status) & vbLf)
            result.Add(r)
        Next
        Return result.ToArray
    End Function

    Public Function SubmitPositionAsync(ByVal credentials As Credentials, ByVal positions() As Position) As Threading.Tasks.Task(Of Response()) Implements PositionsService.SubmitPositionAsync
        Return Threading.Tasks.Task.FromResult(SubmitPosition(credentials, positions))
    End Function

    Public Function Authenticate(ByVal request As AuthenticationRequest) As AuthenticationResult Implements PositionsService.Authenticate
        Dim known = String.IsNullOrEmpty(_client) OrElse request.CustomerName = _client
        Return New AuthenticationResult With {.CustomerName = request.CustomerName, .UserName = request.UserName,
            .Result = If(known, AuthenticationResults.Success, AuthenticationResults.CustomerUnknown)}
    End Function

    Public Function AuthenticateAsync(ByVal request As AuthenticationRequest) As Threading.Tasks.Task(Of AuthenticationResult) Implements PositionsService.AuthenticateAsync
        Return Threading.Tasks.Task.FromResult(Authenticate(request))
    End Function

    ''' <summary>Opens the service on http://127.0.0.1:port/PositionsService.</summary>
    Public Shared Function Start(ByVal port As Integer, ByVal recordFile As String, ByVal client As String) As ServiceHost
        Dim host As New ServiceHost(New PositionsStandIn(recordFile, client), New Uri("http://127.0.0.1:" & port & "/PositionsService"))
        host.AddServiceEndpoint(GetType(PositionsService), New BasicHttpBinding(), "")
        host.Open()
        Return host
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        PositionsStandIn.Start(CInt(args(0)), Path.GetFullPath(args(1)), If(args.Length > 2, args(2), Nothing))
        Console.WriteLine("Astrata positions stand-in on http://127.0.0.1:" & args(0) & "/PositionsService")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
