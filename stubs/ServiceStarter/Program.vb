' Stand-in for TALNOTIX.ServiceStarter.NET.exe, an outside program that can't be had here: the program that starts the service after the account is saved (Account.Methods.vb:523); it is not among the parts.
' It does not do that program's work; it records each start with its arguments as a line in
' outside-programs.log in the temp folder, so a run or a test sees that the start happened.
Module Program
    Sub Main(ByVal args As String())
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "outside-programs.log"), Now.ToString("s") & " TALNOTIX.ServiceStarter.NET.exe " & String.Join(" ", args) & vbLf)
    End Sub
End Module
