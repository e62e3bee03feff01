Imports System.Reflection
Imports System.Threading

' Windows Forms unter Mono verträgt nur einen Ablauf zur Zeit, und alle Tests teilen den Konfigurationsordner.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Startet das Tray-Programm in diesem Prozess so wie der Anwender: Start (Load liest Konto und Geräteliste),
''' Konfiguration, im Kontoformular die Emulation wählen und BtnEmu; die Schritte des Tests laufen als Timer
''' in den Nachrichtenschleifen der (modalen) Formulare. Das Gateway ist der Stand-in stubs/Gateway/gateway.py.
''' Der Konfigurationsordner /usr/share/TaltaBex GmbH/TALNOTIX.Service.NET wird für den Test beiseite gelegt
''' und danach zurückgestellt (für Läufe neben anderen: unshare -m mit eigenem Bind-Mount, siehe README).
''' </summary>
Public Class Programm
    Implements IDisposable

    Public Shared ReadOnly Root As String = Wurzel()
    Public Shared ReadOnly Cfg As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "emuform_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Url As String
    ''' <summary>Alle gezeigten Meldungen als "Titel|Text".</summary>
    Public ReadOnly Meldungen As New List(Of String)
    Private ReadOnly _gw As Process
    Private ReadOnly _beiseite As String = Cfg & ".test_" & Guid.NewGuid.ToString("N")
    Private _fehler As Exception

    Public Sub New(Optional seed As String = Nothing, Optional schluessel As String = "geheim")
        Directory.CreateDirectory(Path.Combine(Dir, "TALNOTIX"))
        _gw = Gateway(Url, If(seed, "{""devices"": [{""id"": ""100"", ""name"": ""LKW 1""}, {""id"": ""200"", ""name"": ""LKW 2""}]}"))
        If Directory.Exists(Cfg) Then Directory.Move(Cfg, _beiseite)
        Directory.CreateDirectory(Cfg)
        File.WriteAllText(Path.Combine(Cfg, "TALNOTIX_account.xml"), "<Account><account>1234</account><key>" & schluessel & "</key><url_www>" & Url & "?</url_www><url_live>" & Url &
            "?</url_live><dir_talnotix>" & Path.Combine(Dir, "TALNOTIX") & "</dir_talnotix><dir_debug>" & Path.Combine(Dir, "LOG") & "</dir_debug><emulation>0</emulation></Account>")
    End Sub

    ''' <summary>Schreibt eine Emulationsdatei so, wie das Formular sie speichert (Passwort über FTPEncrypt).</summary>
    Public Shared Sub EmulationsDatei(name As String, emu As GallaFen.Emulation)
        emu.FTPEncrypt()
        GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Cfg, name), emu)
    End Sub

    ''' <summary>Startet einen Server (FTP, Dako-Stand-in) und wartet, bis er auf port annimmt; Dispose beendet ihn.</summary>
    Public Shared Function Dienst(exe As String, args As String, port As Integer) As IDisposable
        Dim pr = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
        WartePort(port)
        Return New Beender(pr)
    End Function

    Private Class Beender
        Implements IDisposable
        Private ReadOnly _p As Process
        Public Sub New(p As Process)
            _p = p
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Beende(_p, 5000)
        End Sub
    End Class

    Public Function P(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    Public Function Zustand() As Newtonsoft.Json.Linq.JObject
        Return Newtonsoft.Json.Linq.JObject.Parse(GatewayZustand(Url))
    End Function

    ' ---- Ablauf ----

    ''' <summary>Start → Konfiguration → Emulation nr → BtnEmu; dann die Schritte auf dem Emulationsformular, dann schließen.</summary>
    Public Sub Emulation(nr As String, ParamArray schritte() As Func(Of Boolean))
        Dim alle As New List(Of Func(Of Boolean)) From {
            Tu(Sub() Klick(Feld(StartForm, "btn_config"))),
            Sobald(Of frm_TALNOTIX_Account)(Sub(a)
                                                 CType(Feld(a, "uce_Emulator"), UltraComboEditor).Value = nr
                                                 Klick(Feld(a, "BtnEmu"))
                                             End Sub),
            Sobald(Of frm_TALNOTIX_Emulation)(Sub(f) Emu = f),
            KeineMeldung()}
        alle.AddRange(schritte)
        alle.Add(KeineMeldung())
        alle.Add(Tu(Sub() Emu.Close()))
        alle.Add(Tu(Sub() Application.OpenForms.OfType(Of frm_TALNOTIX_Account).First().Close()))
        Ablauf(alle.ToArray())
    End Sub

    Public Emu As frm_TALNOTIX_Emulation
    Public StartForm As Start

    ''' <summary>Ein STA-Thread mit einer Nachrichtenschleife für alle Abläufe des Testprozesses (Mono verträgt
    ''' keine zweite Schleife auf einem neuen Thread).</summary>
    Private Shared _ui As Control

    Private Shared Function Ui() As Control
        If _ui Is Nothing Then
            Dim bereit As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    _ui = New Control
                                    _ui.CreateControl()
                                    Dim h = _ui.Handle
                                    bereit.Set()
                                    Application.Run()
                                End Sub) With {.IsBackground = True}
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            bereit.WaitOne()
        End If
        Return _ui
    End Function

    ''' <summary>Startet das Programm (Start) und führt die Schritte nacheinander aus; ein Schritt, der False gibt, wird wiederholt.</summary>
    Public Sub Ablauf(ParamArray schritte() As Func(Of Boolean))
        Dim fertig As New ManualResetEvent(False)
        Ui().BeginInvoke(New MethodInvoker(Sub() Lauf(schritte, fertig)))
        If Not fertig.WaitOne(120000) Then Throw New TimeoutException("Ablauf hängt")
        If _fehler IsNot Nothing Then Throw New Exception("Ablauf: " & _fehler.Message & " | Meldungen: " & String.Join(" / ", Meldungen), _fehler)
    End Sub

    ''' <summary>Jeder Versuch läuft in einem eigenen Timer: Monos Timer feuert nicht, solange sein Tick läuft, und
    ''' ein Schritt, der einen modalen Dialog öffnet, kehrt erst nach dessen Ende zurück.</summary>
    Private Sub Lauf(schritte() As Func(Of Boolean), fertig As ManualResetEvent)
        Dim i = 0
        Dim uhr = Stopwatch.StartNew()
        Dim start As Start = Nothing
        Dim alleZu = Sub()
                         For Each f In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                             If f Is start OrElse Not f.Visible Then Continue For
                             If f.Modal Then f.DialogResult = DialogResult.Cancel
                             f.Close()
                         Next
                     End Sub
        Dim weiter As Action = Nothing
        weiter = Sub()
                     Dim tm As New Windows.Forms.Timer With {.Interval = 100}
                     AddHandler tm.Tick, Sub()
                                             tm.Stop()
                                             tm.Dispose()
                                             If i >= schritte.Length OrElse _fehler IsNot Nothing Then
                                                 If Application.OpenForms.Cast(Of Form).Any(Function(x) x IsNot start AndAlso x.Visible) AndAlso uhr.Elapsed.TotalSeconds < 90 Then
                                                     alleZu()
                                                     weiter()
                                                 Else
                                                     start.Dispose()
                                                     fertig.Set()
                                                 End If
                                                 Return
                                             End If
                                             If uhr.Elapsed.TotalSeconds > 60 Then
                                                 _fehler = New TimeoutException("Schritt " & i & " wartet zu lange")
                                                 For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "MessageBoxForm")
                                                     Meldungen.Add(m.Text & "|" & CStr(m.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m)))
                                                 Next
                                                 alleZu()
                                                 weiter()
                                                 Return
                                             End If
                                             Dim n = i
                                             i += 1
                                             weiter()
                                             Try
                                                 If Not schritte(n)() Then i = n
                                             Catch ex As Exception
                                                 _fehler = ex
                                                 alleZu()
                                             End Try
                                         End Sub
                     tm.Start()
                 End Sub
        Try
            start = New Start
            StartForm = start
            start.Show()
            weiter()
        Catch ex As Exception
            _fehler = ex
            fertig.Set()
        End Try
    End Sub

    ' ---- Schritte ----

    Public Shared Function Tu(a As Action) As Func(Of Boolean)
        Return Function()
                   a()
                   Return True
               End Function
    End Function

    ''' <summary>Wartet, bis ein sichtbares Formular vom Typ T offen ist, und arbeitet dann darauf.</summary>
    Public Shared Function Sobald(Of T As Form)(a As Action(Of T)) As Func(Of Boolean)
        Return Function()
                   Dim f = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                   If f Is Nothing Then Return False
                   a(f)
                   Return True
               End Function
    End Function

    ''' <summary>Wartet auf eine Meldung (MessageBox), merkt sie sich und beantwortet sie (Ok, Yes, No …).</summary>
    Public Function Meldung(Optional antwort As String = "Ok") As Func(Of Boolean)
        Return Function()
                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.GetType.Name = "MessageBoxForm")
                   If f Is Nothing Then Return False
                   Meldungen.Add(f.Text & "|" & CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                   f.GetType.GetMethod(antwort & "Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
                   Return True
               End Function
    End Function

    ''' <summary>Eine offene Meldung (etwa ein Fehler beim Laden) lässt den Test scheitern.</summary>
    Public Shared Function KeineMeldung() As Func(Of Boolean)
        Return Tu(Sub()
                      Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType.Name = "MessageBoxForm")
                      If f IsNot Nothing Then Throw New Exception("unerwartete Meldung: " & CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                  End Sub)
    End Function

    ''' <summary>Wartet auf einen Dialog (z. B. Ordnerauswahl) und schließt ihn mit OK.</summary>
    Public Shared Function Dialog(a As Action(Of Form), Optional typ As String = "Form") As Func(Of Boolean)
        Return Function()
                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso x.GetType.Name = typ)
                   If f Is Nothing Then Return False
                   a(f)
                   Return True
               End Function
    End Function

    ''' <summary>Wartet auf einen Datei- oder Ordnerdialog (Mono: CommonDialog.DialogForm), wählt pfad und bestätigt.</summary>
    Public Shared Function Waehle(pfad As String) As Func(Of Boolean)
        Return Dialog(Sub(f)
                          Dim d = Feld(f, "owner")
                          If TypeOf d Is FolderBrowserDialog Then
                              ' was die Auswahl eines Knotens im Baum setzt
                              d.GetType.GetField("selectedPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(d, pfad)
                              CType(Feld(d, "okButton"), Button).PerformClick()
                          Else
                              CType(Feld(d, "fileNameComboBox"), ComboBox).Text = pfad
                              CType(Feld(d, "openSaveButton"), Button).PerformClick()
                          End If
                      End Sub, "DialogForm")
    End Function

    ' ---- Zugriff auf die Steuerelemente (Friend im Programm) ----

    Public Shared Function Feld(o As Object, name As String) As Object
        Dim t = o.GetType
        While t IsNot Nothing
            Dim pi = t.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If pi IsNot Nothing Then Return pi.GetValue(o)
            Dim fi = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType.Name, name)
    End Function

    Public Shared Function Aufruf(o As Object, name As String, ParamArray args() As Object) As Object
        Return o.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ' Löst den Click eines Steuerelements aus, auch wenn es verborgen ist (wie sein Handler es bekäme).
    Public Shared Sub Ausloesen(c As Object)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ' Klickt wie der Anwender: erst die Reiter wählen, auf denen das Steuerelement liegt.
    Public Shared Sub Klick(c As Object)
        Zeige(c)
        If TypeOf c Is Button Then
            CType(c, Button).PerformClick()
        ElseIf TypeOf c Is ToolStripItem Then
            CType(c, ToolStripItem).PerformClick()
        Else
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        End If
    End Sub

    ' Wählt die Reiter, auf denen das Steuerelement liegt.
    Public Shared Sub Zeige(c As Object)
        Dim p = TryCast(c, Control)
        While p IsNot Nothing
            If TypeOf p Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl AndAlso CType(p, Infragistics.Win.UltraWinTabControl.UltraTabPageControl).Tab IsNot Nothing Then CType(p, Infragistics.Win.UltraWinTabControl.UltraTabPageControl).Tab.Selected = True
            p = p.Parent
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Beende(_gw, 5000)
        Directory.Delete(Cfg, True)
        If Directory.Exists(_beiseite) Then Directory.Move(_beiseite, Cfg)
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
