' The FTP access of the update (address, user and password from the version service, pusf_talnotix),
' over the framework's FtpWebRequest.
Imports System.IO
Imports System.Net

Public Class FTP

    Private ReadOnly _url As String
    Private ReadOnly _credentials As NetworkCredential

    Public Sub New(url As String, user As String, key As String)
        _url = url.TrimEnd("/"c)
        _credentials = New NetworkCredential(user, key)
    End Sub

    Private Function prf_request(pfad As String, methode As String) As FtpWebRequest
        Dim request As FtpWebRequest = CType(WebRequest.Create(_url & "/" & pfad.Replace("\", "/")), FtpWebRequest)
        request.Method = methode
        request.Credentials = _credentials
        request.UseBinary = True
        request.KeepAlive = False
        Return request
    End Function

    ''' <summary>
    ''' Inhalt des Ordners pfad auf dem Server, die Einträge durch ";" getrennt.
    ''' art 2: nur die Namen; sonst die ausführliche Liste des Servers.
    ''' </summary>
    Public Function Dir(pfad As String, art As Integer) As String
        Dim request = prf_request(pfad.TrimEnd("/"c) & "/", If(art = 2, WebRequestMethods.Ftp.ListDirectory, WebRequestMethods.Ftp.ListDirectoryDetails))
        Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
            Using reader As New StreamReader(response.GetResponseStream())
                Return String.Join(";", reader.ReadToEnd().Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
            End Using
        End Using
    End Function

    ''' <summary>Lädt die Datei remote vom Server nach local; False, wenn das nicht gelingt.</summary>
    Public Function Download(remote As String, local As String) As Boolean
        Try
            Using response As FtpWebResponse = CType(prf_request(remote, WebRequestMethods.Ftp.DownloadFile).GetResponse(), FtpWebResponse)
                Using datei As FileStream = File.Create(local)
                    response.GetResponseStream().CopyTo(datei)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
