Imports System.Diagnostics
Imports System.Net
Imports System.Reflection
Imports System.Threading

' The programs share one configuration folder, so these tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Surroundings of the tray program for the tests: the configuration folder (saved before and put
''' back after), data folders, the gateway stand-in and an SMTP receiver (Debian's aiosmtpd) on
''' this machine, and the stand-in of the service starter at the path the Account form starts.
''' </summary>
Public Class Tray
    Implements IDisposable

    Public Shared ReadOnly Cfg As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")
    Public Shared ReadOnly Key As String = GallaFen.GlobalFunctions.pusf_Md5("geheim")
    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "traytest_" & Process.GetCurrentProcess().Id)
    Public ReadOnly Maildir As String
    Public ReadOnly OutsideLog As String = Path.Combine(Path.GetTempPath(), "outside-programs.log")
    Public ReadOnly Gateway As String
    Private ReadOnly _saved As String
    Private ReadOnly _procs As New List(Of Process)

    Public Sub New()
        Dim repo = Wurzel()
        Directory.CreateDirectory(Work)
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        _saved = Path.Combine(Work, "cfg-saved")
        Directory.CreateDirectory(_saved)
        Directory.CreateDirectory(Cfg)
        For Each f In Directory.GetFiles(Cfg)
            File.Move(f, Path.Combine(_saved, Path.GetFileName(f)))
        Next
        Dim port = FreierPort()
        Gateway = "http://127.0.0.1:" & port & "/?"
        File.WriteAllText(Path.Combine(Work, "gw.json"), "{""account"": ""1234"", ""key"": """ & Key & """, ""devices"": [{""id"": ""101"", ""name"": ""LKW 1""}, {""id"": ""102"", ""name"": ""LKW 2""}]}")
        Start(If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3"), """" & Path.Combine(repo, "stubs", "Gateway", "gateway.py") & """ " & port & " """ & Path.Combine(Work, "gw.json") & """")
        Maildir = Path.Combine(Work, "mail")
        Start(If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3"), "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox """ & Maildir & """")
        ' Account.Methods.vb:523 starts the service starter at its fixed Windows path (MONO_IOMAP=all).
        Dim starter = "/Program Files (x86)/TaltaBex GmbH/TALNOTIX.Service.NET/TALNOTIX.ServiceStarter.NET.exe"
        If Not File.Exists(starter) Then
            Directory.CreateDirectory(Path.GetDirectoryName(starter))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TALNOTIX.ServiceStarter.NET.exe"), starter)
        End If
        WartePort(port)
        WartePort(25)
    End Sub

    Private Sub Start(ByVal exe As String, ByVal args As String)
        _procs.Add(Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False}))
    End Sub

    ''' <summary>Writes the account (1234, gateway stand-in, data under Work, emulation) and the emulation folders.</summary>
    Public Sub WriteAccount(Optional ByVal emulation As String = "1")
        For Each f In Directory.GetFiles(Cfg)
            File.Delete(f)
        Next
        File.WriteAllText(Path.Combine(Cfg, "TALNOTIX_account.xml"), "<?xml version=""1.0""?><Account><account>1234</account><key>" & Key & "</key>" &
            "<url_www>" & Gateway & "</url_www><url_live>" & Gateway & "</url_live><dir_talnotix>" & Work & "/daten</dir_talnotix>" &
            "<dir_debug>" & Work & "/daten/TALNOTIX/LOG</dir_debug><emulation>" & emulation & "</emulation></Account>")
        File.WriteAllText(Path.Combine(Cfg, "TALNOTIX_file_exceptions.xml"), "<?xml version=""1.0""?><FileExceptionList>" &
            "<FileExceptions><order>1</order><extension>pdf</extension><filename>*</filename><destinationpath>" & Work & "/pdf</destinationpath><movecopy>copy</movecopy><devicename>0</devicename></FileExceptions>" &
            "<FileExceptions><order>2</order><extension>csv</extension><filename>auftrag*</filename><destinationpath>" & Work & "/csv</destinationpath><movecopy>move</movecopy><devicename>1</devicename></FileExceptions></FileExceptionList>")
        Dim emu = Path.Combine(Work, "emu")
        ' Both emulations the tests use watch one error folder: the icon threads of earlier starts run on
        ' in the test process, and one on an empty folder resets the error state every second.
        For Each name In {"CLogistic", "NorviFen"}
            File.WriteAllText(Path.Combine(Cfg, "TALNOTIX_EMU_" & name & ".xml"), "<?xml version=""1.0""?><Emulation><dir_to_gps>" & emu & "/ToGPS</dir_to_gps>" &
                "<dir_to_emu>" & emu & "/ToEmu</dir_to_emu><dir_db>" & emu & "/DB</dir_db><dir_log>" & emu & "/Log</dir_log>" &
                "<dir_archiv_success>" & emu & "/Success</dir_archiv_success><dir_archiv_error>" & emu & "/Error</dir_archiv_error></Emulation>")
        Next
    End Sub

    ''' <summary>The gateway stand-in's state as JSON text.</summary>
    Public Function GatewayState() As String
        Using w As New WebClient
            Return w.DownloadString(Gateway.TrimEnd("?"c))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In _procs
            Try
                p.Kill()
            Catch ex As Exception
            End Try
        Next
        For Each f In Directory.GetFiles(Cfg)
            File.Delete(f)
        Next
        For Each f In Directory.GetFiles(_saved)
            File.Move(f, Path.Combine(Cfg, Path.GetFileName(f)))
        Next
        Directory.Delete(Work, True)
    End Sub
End Class

''' <summary>
''' Runs a test's forms on a thread of their own and answers the dialogs they open: a timer writes
''' down each modal window (message text or form name) and closes it with the next answer.
''' </summary>
Public Class Ui
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)

    Public Shared Function Run(ByVal body As Action(Of Ui)) As Ui
        Dim ui As New Ui
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim timer As New System.Windows.Forms.Timer With {.Interval = 150}
                                AddHandler timer.Tick, Sub() ui.Answer()
                                timer.Start()
                                Try
                                    body(ui)
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    timer.Stop()
                                    MyForms.CloseAll()
                                    For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                        f.Close()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(120000) Then Throw New TimeoutException(String.Join(" | ", ui.Seen))
        If failure IsNot Nothing Then Throw New Exception(failure.Message & " | seen: " & String.Join(" | ", ui.Seen), failure)
        Return ui
    End Function

    Private Sub Answer()
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal Then Continue For
            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Seen.Add(If(text IsNot Nothing, CStr(text.GetValue(f)), f.Name))
            f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    ''' <summary>Lets the form's events and timers run for the given time.</summary>
    Public Shared Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until = DateTime.Now.AddMilliseconds(ms)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Pumps until the condition holds or the time is up.</summary>
    Public Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 10000) As Boolean
        Dim until = DateTime.Now.AddMilliseconds(ms)
        While DateTime.Now < until
            If cond() Then Return True
            Pump(50)
        End While
        Return cond()
    End Function

    ''' <summary>A control or field of a form by its name (the forms' controls are Friend).</summary>
    Public Shared Function Get_(Of T)(ByVal owner As Object, ByVal name As String) As T
        Const all = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Dim p = owner.GetType().GetProperty(name, all)
        If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, all).GetValue(owner), T)
    End Function

    ''' <summary>Clicks a button or menu item of a form, as the user would.</summary>
    Public Shared Sub Click(ByVal owner As Object, ByVal name As String)
        Dim c = Get_(Of Object)(owner, name)
        If TypeOf c Is ToolStripItem Then
            CType(c, ToolStripItem).PerformClick()
        ElseIf TypeOf c Is Button Then
            CType(c, Button).PerformClick()
        Else
            c.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        End If
        Pump(100)
    End Sub

    ''' <summary>Calls a private handler of a form with its event arguments.</summary>
    Public Shared Sub Raise(ByVal owner As Object, ByVal handler As String, ByVal e As EventArgs)
        owner.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(owner, {owner, e})
        Pump(100)
    End Sub

    Public Shared Function Open(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    ''' <summary>Starts the tray program as My.Application does: the Start form, shown.</summary>
    Public Shared Function StartProgram() As Start
        Dim s As New Start
        s.Show()
        Pump(500)
        Return s
    End Function
End Class
