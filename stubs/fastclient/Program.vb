' Stand-in for fastclient.exe, an outside program that can't be had here: the remote-support program that the tray menu "Support" starts (Start.vb:306).
' It does not do that program's work; it records each start with its arguments as a line in
' outside-programs.log in the temp folder, so a run or a test sees that the start happened.
Module Program
    Sub Main(ByVal args As String())
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "outside-programs.log"), Now.ToString("s") & " fastclient.exe " & String.Join(" ", args) & vbLf)
    End Sub
End Module
