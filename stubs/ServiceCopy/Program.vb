' Stand-in for TALNOTIX.ServiceCopy.NET.exe, an outside program that can't be had here: the program that the
' manual update (006, frm_TALNOTIX_Update_manuell) starts after the download into UPDATE; it is not among the parts.
' It does not do that program's work; it records each start with its working folder and arguments as a line in
' outside-programs.log in the temp folder, so a run or a test sees that the start happened.
Module Program
    Sub Main(ByVal args As String())
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "outside-programs.log"), Now.ToString("s") & " TALNOTIX.ServiceCopy.NET.exe " & IO.Directory.GetCurrentDirectory() & " " & String.Join(" ", args) & vbLf)
    End Sub
End Module
