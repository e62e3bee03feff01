' Stand-in for the Windows network library mpr.dll (WNetGetConnectionA), which Mono cannot load.
' A mapped network drive "Z:" is looked for as a network mount on /mnt/z in /proc/mounts
' (cifs, smb3 or nfs); its source //server/share is returned as \\server\share.
Public Module mpr
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const ERROR_NOT_CONNECTED As Integer = 2250

    Public Function WNetGetConnection(ByVal lpszLocalName As String, ByRef lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
        Dim mountpoint As String = "/mnt/" & lpszLocalName.TrimEnd(":"c).ToLowerInvariant()
        For Each line As String In IO.File.ReadAllLines("/proc/mounts")
            Dim f() As String = line.Split(" "c)
            If f.Length > 2 AndAlso f(1) = mountpoint AndAlso (f(2).StartsWith("cifs") OrElse f(2).StartsWith("smb") OrElse f(2).StartsWith("nfs")) Then
                Dim unc As String = f(0).Replace("/", "\")
                If unc.Length + 1 > cbRemoteName Then
                    cbRemoteName = unc.Length + 1
                    Return ERROR_MORE_DATA
                End If
                lpszRemoteName = unc & vbNullChar & lpszRemoteName.Substring(unc.Length + 1)
                Return 0
            End If
        Next
        Return ERROR_NOT_CONNECTED
    End Function
End Module
