' Stand-in for the Windows network library mpr.dll (WNetGetConnectionA), which Mono cannot load.
' A mapped network drive "Z:" is looked for in /proc/mounts as a share mounted on /mnt/z (source
' //server/share, as cifs mounts it); the source is returned as \\server\share.
Public Module mpr
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const ERROR_NOT_CONNECTED As Integer = 2250

    Public Function WNetGetConnection(ByVal lpszLocalName As String, ByRef lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
        Dim mountpoint As String = "/mnt/" & lpszLocalName.TrimEnd(":"c).ToLowerInvariant()
        For Each line As String In IO.File.ReadAllLines("/proc/mounts")
            Dim f() As String = line.Split(" "c)
            If f.Length > 2 AndAlso f(1) = mountpoint AndAlso f(0).StartsWith("//") Then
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
