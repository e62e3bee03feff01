' Stand-in for explorer.exe, an outside program that can't be had here: the Windows file explorer that the device list opens on a device folder (devices_dock.vb:144).
' It does not do that program's work; it records each start with its arguments as a line in
' outside-programs.log in the temp folder, so a run or a test sees that the start happened.
Module Program
    Sub Main(ByVal args As String())
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "outside-programs.log"), Now.ToString("s") & " explorer.exe " & String.Join(" ", args) & vbLf)
    End Sub
End Module
