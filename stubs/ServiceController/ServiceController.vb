' Stand-in for the Windows service manager, as the programs reach it through
' System.ServiceProcess.ServiceController. Under Mono on Linux that class throws
' NotImplementedException for Status, Start and Stop. This class has the same full name; compiled
' as source into a project (<Compile Include="..\..\stubs\ServiceController\*.vb" />) it shadows
' the framework's class there, so the calls stay as they are.
' It acts on the services that mono-service runs:
'   Lock file: <lock folder>/<service name>.lock (mono-service -l:), which holds the process id.
'   Lock folder: the environment variable TALNOTIX_LOCKDIR, else the system temp folder (/tmp).
'   Status: Running while the process of that id lives, else Stopped.
'   Stop: SIGTERM to that process, then waits (at most 30 s) until it has ended. Once mono-service has
'   run OnStop and deleted the lock file, the process is ended with SIGKILL, as Windows ends the process
'   of a stopped service with its background threads: Mono's runtime waits at exit for background
'   threads it aborts, and loops under On Error Resume Next (the emulations of 003) never end.
'   Start: mono-service -l:<lock file> -d:<program folder> <program folder>/<service name>.exe,
'   where the program folder is the folder of the assembly this class is compiled into.
'   Refresh: nothing to do, Status is read anew each time. WaitForStatus: polls Status until it is reached, and throws
'   System.ServiceProcess.TimeoutException once the timeout has passed.
Namespace Global.System.ServiceProcess

    Friend Class ServiceController
        Private ReadOnly _name As String

        Public Sub New(name As String)
            _name = name
        End Sub

        Private ReadOnly Property LockFile As String
            Get
                Dim dir As String = Global.System.Environment.GetEnvironmentVariable("TALNOTIX_LOCKDIR")
                If String.IsNullOrEmpty(dir) Then dir = Global.System.IO.Path.GetTempPath()
                Return Global.System.IO.Path.Combine(dir, _name & ".lock")
            End Get
        End Property

        ' Process id from the lock file, if that process still runs this service; else 0.
        Private Function Pid() As Integer
            Try
                Dim id As Integer = CInt(Global.System.IO.File.ReadAllText(LockFile).Trim())
                If Lebt(id) Then Return id
            Catch
            End Try
            Return 0
        End Function

        Private Function Lebt(id As Integer) As Boolean
            Try
                Return Global.System.IO.File.ReadAllText("/proc/" & id & "/cmdline").Contains(_name & ".exe")
            Catch
                Return False
            End Try
        End Function

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Pid() = 0 Then Return ServiceControllerStatus.Stopped
                Return ServiceControllerStatus.Running
            End Get
        End Property

        Public Sub Refresh()
        End Sub

        Public Sub WaitForStatus(desiredStatus As ServiceControllerStatus, timeout As Global.System.TimeSpan)
            Dim ende As Date = Date.Now + timeout
            Do Until Status = desiredStatus
                If Date.Now > ende Then Throw New Global.System.ServiceProcess.TimeoutException("Der Dienst " & _name & " hat den Status " & desiredStatus.ToString & " nicht erreicht.")
                Global.System.Threading.Thread.Sleep(250)
            Loop
        End Sub

        Public Sub [Stop]()
            Dim id As Integer = Pid()
            If id = 0 Then Throw New Global.System.InvalidOperationException("Der Dienst " & _name & " wurde nicht gestartet.")
            Global.System.Diagnostics.Process.Start("kill", "-TERM " & id).WaitForExit()
            ' Wartet höchstens 30 Sekunden auf das Ende des Prozesses.
            For i As Integer = 1 To 300
                If Not Lebt(id) Then Exit Sub
                If Not Global.System.IO.File.Exists(LockFile) Then Global.System.Diagnostics.Process.Start("kill", "-KILL " & id).WaitForExit()
                Global.System.Threading.Thread.Sleep(100)
            Next
        End Sub

        Public Sub Start()
            If Pid() <> 0 Then Throw New Global.System.InvalidOperationException("Eine Instanz des Dienstes " & _name & " wird bereits ausgeführt.")
            Dim folder As String = Global.System.IO.Path.GetDirectoryName(GetType(ServiceController).Assembly.Location)
            Dim exe As String = Global.System.IO.Path.Combine(folder, _name & ".exe")
            If Not Global.System.IO.File.Exists(exe) Then Throw New Global.System.InvalidOperationException("Der Dienst " & _name & " wurde nicht gefunden: " & exe)
            Dim psi As New Global.System.Diagnostics.ProcessStartInfo("mono-service", String.Format("""-l:{0}"" ""-d:{1}"" ""{2}""", LockFile, folder, exe))
            psi.UseShellExecute = False
            Global.System.Diagnostics.Process.Start(psi).WaitForExit()
            ' Wartet höchstens 10 Sekunden, bis mono-service die Prozess-ID geschrieben hat.
            For i As Integer = 1 To 100
                If Pid() <> 0 Then Exit Sub
                Global.System.Threading.Thread.Sleep(100)
            Next
        End Sub

    End Class

End Namespace
