' Stand-in for the generated REST client of the Dako file-exchange service (outside code that
' can't be had). It makes the real HTTP calls: GET <base>/health and
' POST <base>/container/<type>/<version>/<name> with the file's bytes, both with basic auth from
' Configuration. It lies in System.IO.Swagger so that the callers' IO.Swagger resolves through
' their import of System while IO.Path still means System.IO.Path.
Imports System.Net

Namespace System.IO.Swagger.Client
    Public Class Configuration
        Public Shared Property Username As String
        Public Shared Property Password As String
    End Class

    Public Class ApiException
        Inherits Exception
        Public ReadOnly Property ErrorCode As Integer

        Public Sub New(ByVal errorCode As Integer, ByVal message As String)
            MyBase.New(message)
            Me.ErrorCode = errorCode
        End Sub
    End Class

    Public Class ApiClient
        Private ReadOnly _basePath As String

        Public Sub New(ByVal basePath As String)
            _basePath = basePath.TrimEnd("/"c)
        End Sub

        ''' <summary>Sends one request and returns the reply body; an HTTP error or no reply becomes an ApiException.</summary>
        Public Function CallApi(ByVal method As String, ByVal path As String, ByVal body As Byte()) As String
            Using client As New WebClient
                client.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Configuration.Username & ":" & Configuration.Password))
                Try
                    If body Is Nothing Then Return client.DownloadString(_basePath & path)
                    client.Headers(HttpRequestHeader.ContentType) = "application/octet-stream"
                    Return Text.Encoding.UTF8.GetString(client.UploadData(_basePath & path, method, body))
                Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                    Dim response = CType(ex.Response, HttpWebResponse)
                    Using reader As New StreamReader(response.GetResponseStream)
                        Throw New ApiException(CInt(response.StatusCode), "Error calling " & path & ": " & reader.ReadToEnd)
                    End Using
                Catch ex As WebException
                    ' No reply at all (service down): error code 0, as the generated client gives it.
                    Throw New ApiException(0, "Error calling " & path & ": " & ex.Message)
                End Try
            End Using
        End Function
    End Class
End Namespace

Namespace System.IO.Swagger.Model
    Public Class Container
        Public Property Type As String
        Public Property Version As String
        Public Property Name As String
    End Class
End Namespace

Namespace System.IO.Swagger.Api
    Public Class HealthApi
        Private ReadOnly _client As Client.ApiClient

        Public Sub New(ByVal basePath As String)
            _client = New Client.ApiClient(basePath)
        End Sub

        Public Sub Health()
            _client.CallApi("GET", "/health", Nothing)
        End Sub
    End Class

    Public Class UploadApi
        Private ReadOnly _client As Client.ApiClient

        Public Sub New(ByVal basePath As String)
            _client = New Client.ApiClient(basePath)
        End Sub

        ''' <summary>Stores a container (a file) of the given type and version under its name.</summary>
        Public Function StoreContainer3(ByVal type As String, ByVal version As String, ByVal name As String, ByVal body As Byte()) As String
            Return _client.CallApi("POST", String.Format("/container/{0}/{1}/{2}", Uri.EscapeDataString(type), Uri.EscapeDataString(version), Uri.EscapeDataString(name)), body)
        End Function
    End Class
End Namespace
