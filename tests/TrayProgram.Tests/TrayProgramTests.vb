Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid

''' <summary>One test per job of the tray program, each from the program's start (the Start form).</summary>
Public Class TrayProgramTests
    Implements IClassFixture(Of Tray)

    Private ReadOnly _tray As Tray

    Public Sub New(ByVal tray As Tray)
        _tray = tray
    End Sub

    ''' <summary>
    ''' Joins a file name to Tray.Cfg, the program's real configuration folder. The fixture emptied
    ''' that folder into cfg-saved when it was built and puts the saved files back in Dispose.
    ''' </summary>
    Private Shared Function Cfg(ByVal name As String) As String
        Return Path.Combine(Tray.Cfg, name)
    End Function

    <Fact>
    Public Sub Start_CreatesItsFiles_OpensAccountFirstFor0000_AndTheMenuWorks()
        ' WriteAccount deletes every file in Cfg, then writes the account, file-exception and two
        ' emulation files. Removing only the account file afterwards leaves the others, so
        ' TALNOTIX_updater.xml and TALNOTIX_Emulation_List.xml can only come from the program's
        ' start.
        _tray.WriteAccount()
        File.Delete(Cfg("TALNOTIX_account.xml"))
        ' No answers are queued. Ui.Answer, ticking every 150 ms, records each modal window and
        ' closes it with OK.
        Dim first = Ui.Run(Sub(u) Ui.StartProgram())
        ' Without an account file the account is "0000": the Account form opens first, modally.
        Assert.Contains("frm_TALNOTIX_Account", first.Seen)
        Assert.True(File.Exists(Cfg("TALNOTIX_file_exceptions.xml")))
        Assert.Contains("<activate>1</activate>", File.ReadAllText(Cfg("TALNOTIX_updater.xml")))
        Assert.True(File.Exists(Cfg("TALNOTIX_Emulation_List.xml")))

        ' The second run has an account file. The log is deleted so that the check at the end sees
        ' only what is written after this point.
        _tray.WriteAccount()
        File.Delete(_tray.OutsideLog)
        Dim menu = Ui.Run(Sub(u)
                              Dim s = Ui.StartProgram()
                              Assert.Equal({"LKW 1", "LKW 2"}, Start.cls_GPS.ApplianceList.Select(Function(a) a.name))
                              ' Ui.Click pumps messages for 100 ms after the click, so the form it
                              ' opens is loaded when the next assertion runs.
                              Ui.Click(s, "btn_config")
                              Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_Account"))
                              Ui.Click(s, "btn_updater_config")
                              Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_Updater"))
                              Ui.Click(s, "btn_devices")
                              Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_devices_dock"))
                              ' No assertion follows this click inside the run. The test's last
                              ' line waits for fastclient.exe in the outside-programs log.
                              Ui.Click(s, "btn_support")
                              ' Beenden asks first; "No" keeps the program running.
                              u.Answers.Enqueue(DialogResult.No)
                              ' The No queued just before is dequeued by the next Answer tick for
                              ' the confirmation box.
                              Ui.Click(s, "btn_exit")
                              Ui.Pump(500)
                              ' After another 500 ms of pumping, the Start form must not have been
                              ' disposed by the refused exit.
                              Assert.True(s.Visible OrElse Not s.IsDisposed)
                              Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_Account"))
                          End Sub)
        ' Answer reads this text from the message box's non-public msgbox_text field. Other modal
        ' forms are recorded by their Name.
        Assert.Contains("Möchten Sie das Programm wirklich beenden?", menu.Seen)
        ' Runs on the test thread after Ui.Run has returned, pumping in 50 ms steps for up to the
        ' default 10 000 ms.
        Assert.True(Ui.WaitFor(Function() File.Exists(_tray.OutsideLog) AndAlso File.ReadAllText(_tray.OutsideLog).Contains("fastclient.exe")))
    End Sub

    <Fact>
    Public Sub AccountForm_ChecksSavesTestsTheAccountAndUploadsTheConfigurationOnClose()
        _tray.WriteAccount()
        File.Delete(_tray.OutsideLog)
        Dim run = Ui.Run(Sub(u)
                            Dim s = Ui.StartProgram()
                            Ui.Click(s, "btn_config")
                            ' Open returns the last open form of that type, or Nothing if none is
                            ' open.
                            Dim f = Ui.Open(Of frm_TALNOTIX_Account)()
                            Dim account = Ui.Get_(Of UltraTextEditor)(f, "ute_GPS_Account")
                            ' A function, so each call reads ul_state afresh and gives the label
                            ' text after the latest click.
                            Dim state = Function() Ui.Get_(Of Control)(f, "ul_state").Text
                            Assert.Equal("1234", account.Text)
                            Assert.Equal(_tray.Gateway, Ui.Get_(Of UltraTextEditor)(f, "ute_www_url").Text)
                            ' On the Datei-Ausnahmen tab (two rules) a rule is added, a second one added and deleted.
                            Ui.Get_(Of Object)(f, "utpc_Files").Tab.Selected = True
                            Ui.Pump()
                            Ui.Click(f, "upb_new")
                            Ui.Click(f, "upb_new")
                            Ui.Click(f, "upb_delete")
                            ' WriteAccount wrote two rules, and two adds minus one delete give 2 +
                            ' 2 − 1 = 3.
                            Assert.Equal(3, Start.cls_GPS.FileExceptions.List.Count)
                            ' The extension is set on the list object itself, not through the
                            ' grid. The save below must carry it into
                            ' TALNOTIX_file_exceptions.xml.
                            Start.cls_GPS.FileExceptions.List(2).extension = "txt"
                            Ui.Get_(Of Object)(f, "utpc_Account").Tab.Selected = True
                            ' The domain-only buttons stay hidden here.
                            Assert.False(Ui.Get_(Of Control)(f, "BtnCheck").Visible)
                            ' Account testen against the stand-in: right, then a wrong key.
                            Ui.Click(f, "upb_test")
                            Assert.EndsWith("Verbindung zum Gateway wurde aufgebaut.", state())
                            Dim password = Ui.Get_(Of UltraTextEditor)(f, "ute_Passwort")
                            password.Focus()
                            password.Text = "falsch"
                            ' ute_key2 shows the MD5 of the typed password, from the same pusf_Md5
                            ' the fixture used for Key.
                            Assert.Equal(GallaFen.GlobalFunctions.pusf_Md5("falsch"), Ui.Get_(Of UltraTextEditor)(f, "ute_key2").Text)
                            Ui.Click(f, "upb_test")
                            Assert.EndsWith("Keine Verbindung zum Gateway möglich.", state())
                            ' Puts back the matching password before the saves below.
                            password.Text = "geheim"
                            ' The URL resets give the fixed addresses.
                            Ui.Click(f, "upb_reset_www_url")
                            Assert.NotEqual(_tray.Gateway, Ui.Get_(Of UltraTextEditor)(f, "ute_www_url").Text)
                            Ui.Get_(Of UltraTextEditor)(f, "ute_www_url").Text = _tray.Gateway
                            ' An empty account is refused.
                            account.Text = ""
                            Ui.Click(f, "upb_save")
                            ' An empty account must not be saved as an empty element. The refusal
                            ' text is checked in Seen after the run.
                            Assert.False(File.ReadAllText(Cfg("TALNOTIX_account.xml")).Contains("<account />"))
                            account.Text = "1234"
                            Ui.Get_(Of UltraTrackBar)(f, "utb_maxfilesize").Value = 300
                            Ui.Click(f, "upb_save")
                            ' 300 is read back from the trackbar's value into the MaxFileSize
                            ' element.
                            Assert.Contains("<MaxFileSize>300</MaxFileSize>", File.ReadAllText(Cfg("TALNOTIX_account.xml")))
                            Assert.Contains("<extension>txt</extension>", File.ReadAllText(Cfg("TALNOTIX_file_exceptions.xml")))
                            ' The emulation button opens the Emulation form, modally.
                            Ui.Click(f, "BtnEmu")
                            ' Schließen after the save starts the service starter and uploads the configuration files.
                            Ui.Click(f, "upb_Abbrechen")
                            ' WaitFor gives the closing form up to 10 s to unload, instead of the
                            ' 100 ms that Click pumps.
                            Assert.True(Ui.WaitFor(Function() Not MyForms.IsFormLoaded("frm_TALNOTIX_Account")))
                        End Sub)
        Assert.Contains("Das Feld darf nicht leer sein.", run.Seen)
        Assert.Contains("frm_TALNOTIX_Emulation", run.Seen)
        Dim gw = _tray.GatewayState()
        Assert.Contains("1234_TALNOTIX_account.xml", gw)
        Assert.Contains("dataoverip", gw)
        Assert.True(Ui.WaitFor(Function() File.Exists(_tray.OutsideLog) AndAlso File.ReadAllText(_tray.OutsideLog).Contains("TALNOTIX.ServiceStarter.NET.exe")))
    End Sub

    <Fact>
    Public Sub UpdaterForm_ShowsSavesAndHelps()
        _tray.WriteAccount()
        Dim run = Ui.Run(Sub(u)
                            Dim s = Ui.StartProgram()
                            Ui.Click(s, "btn_updater_config")
                            Dim f = Ui.Open(Of frm_TALNOTIX_Updater)()
                            ' The version shown must equal the one in the updater object loaded at
                            ' start.
                            Assert.Equal(Start.cls_GPS.TALNOTIXUpdater.version, Ui.Get_(Of UltraTextEditor)(f, "ute_Version").Text)
                            Assert.Equal("1", CStr(Ui.Get_(Of UltraComboEditor)(f, "uce_Neustart").Value))
                            ' The help text shows up in Seen and is checked after the run: it must
                            ' contain "Neustart" and no "<b>" tag.
                            Ui.Click(f, "upb_help")
                            Ui.Get_(Of UltraComboEditor)(f, "uce_Neustart").Value = "0"
                            ' Saving with "0" must write <restart>0</restart> and close the form.
                            Ui.Click(f, "upb_Speichern")
                            Assert.False(MyForms.IsFormLoaded("frm_TALNOTIX_Updater"))
                        End Sub)
        Assert.Contains(run.Seen, Function(t) t.Contains("Neustart") AndAlso Not t.Contains("<b>"))
        Assert.Contains("<restart>0</restart>", File.ReadAllText(Cfg("TALNOTIX_updater.xml")))
    End Sub

    <Fact>
    Public Sub DeviceList_TakesSmallFilesIntoOut_RefusesBigOnes_AndOpensTheFolder()
        _tray.WriteAccount()
        File.Delete(_tray.OutsideLog)
        Dim small = Path.Combine(_tray.Work, "auftrag.txt")
        Dim big = Path.Combine(_tray.Work, "gross.bin")
        File.WriteAllText(small, "Auftrag 1")
        ' A VB array bound is the last index, so this makes 160 × 1024 + 1 = 163 841 bytes,
        ' against 9 bytes for auftrag.txt.
        File.WriteAllBytes(big, New Byte(160 * 1024) {})
        Dim run = Ui.Run(Sub(u)
                            Dim s = Ui.StartProgram()
                            Ui.Click(s, "btn_devices")
                            Dim f = Ui.Open(Of frm_TALNOTIX_devices_dock)()
                            Dim grid = Ui.Get_(Of UltraGrid)(f, "udg_devices")
                            ' One row per device in gw.json.
                            Assert.Equal(2, grid.Rows.Count)
                            Assert.True(f.TopMost)
                            Ui.Get_(Of UltraCheckEditor)(f, "uch_vordergrund").Checked = False
                            Assert.False(f.TopMost)
                            ' Drop both files on the second device's card.
                            Dim r = grid.GetRowDisplayRectangle(1, False)
                            ' Takes the centre of the second row (LKW 2) and converts it to screen
                            ' coordinates, which DragEventArgs X and Y use. For example, a row at
                            ' X 0, Y 40, 300 × 40 gives client point (150, 60).
                            Dim p = grid.PointToScreen(New System.Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
                            Dim data As New DataObject(DataFormats.FileDrop, New String() {small, big})
                            ' Raise calls the private handler directly with (form, args), since no
                            ' real drag and drop takes place.
                            Ui.Raise(f, "udg_devices_DragDrop", New DragEventArgs(data, 0, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                            grid.ActiveRow = grid.Rows(1)
                            ' The row is made active before the double-click handler runs. The log
                            ' is later checked for "explorer.exe " followed by the device folder.
                            Ui.Raise(f, "udg_devices_DoubleClickRow", New DoubleClickRowEventArgs(grid.Rows(1)))
                            Ui.Click(f, "upb_close")
                            Assert.False(MyForms.IsFormLoaded("frm_TALNOTIX_devices_dock"))
                            Assert.Equal("Geräteliste", Ui.Get_(Of ToolStripItem)(s, "btn_devices").Text)
                        End Sub)
        ' The device folder is named "name (id)" under dir_talnotix, which is Work/daten, plus
        ' TALNOTIX.
        Dim device = Path.Combine(_tray.Work, "daten", "TALNOTIX", "LKW 2 (102)")
        Assert.True(File.Exists(Path.Combine(device, "OUT", "auftrag.txt")))
        Assert.False(File.Exists(Path.Combine(device, "OUT", "gross.bin")))
        Assert.Contains("Die Datei gross.bin kann nicht übertragen werden, da sie zu groß ist.", run.Seen)
        Assert.True(Ui.WaitFor(Function() File.Exists(_tray.OutsideLog) AndAlso File.ReadAllText(_tray.OutsideLog).Contains("explorer.exe " & device)))
    End Sub

    <Fact>
    Public Sub ErrorWatch_ShowsTheBalloon_AndTheMailFormSendsTheErrorFiles()
        _tray.WriteAccount("1")
        ' Work/emu/Error is dir_archiv_error in both emulation files WriteAccount writes.
        Dim errors = Path.Combine(_tray.Work, "emu", "Error")
        Directory.CreateDirectory(errors)
        Dim logfile = Path.Combine(errors, "GPS_1_fehler.xml")
        File.WriteAllText(logfile, "<fehler/>")
        Dim run = Ui.Run(Sub(u)
                            Dim s = Ui.StartProgram()
                            ' Waits up to 10 s for the error watch to find GPS_1_fehler.xml and
                            ' set the state to 1.
                            Assert.True(Ui.WaitFor(Function() Start.psv_error = 1))
                            ' Moving the mouse over the tray icon must move the state from 1 to 2.
                            Ui.Raise(s, "nfi_TALNOTIX_MouseMove", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
                            Assert.Equal(2, Start.psv_error)
                            Ui.Raise(s, "nfi_TALNOTIX_BalloonTipClicked", EventArgs.Empty)
                            Dim f = Ui.Open(Of frm_TALNOTIX_Email)()
                            Assert.NotNull(f)
                            ' Without a sender address the mail is refused and the form stays.
                            Ui.Click(f, "upb_Speichern")
                            Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_Email"))
                            Ui.Get_(Of UltraTextEditor)(f, "ute_Email").Text = "kunde@example.de"
                            ' The setting SmtpHost (the program's .config: this machine) as the test host has no such file.
                            Dim settings = GetType(Start).Assembly.GetType("LandaNex.My.MySettings").GetProperty("Default").GetValue(Nothing)
                            settings("SmtpHost") = "127.0.0.1"
                            ' Adds the error file straight to the attachment list, with the full
                            ' path as the item value.
                            Ui.Get_(Of Infragistics.Win.UltraWinListView.UltraListView)(f, "ulv_files").Items.Add(Nothing, logfile)
                            Ui.Click(f, "upb_Speichern")
                            Assert.False(MyForms.IsFormLoaded("frm_TALNOTIX_Email"))
                        End Sub)
        Assert.Contains(run.Seen, Function(t) t.StartsWith("Es ist ein Fehler aufgetreten."))
        Assert.Contains("Die E-Mails wurde versendet.", run.Seen)
        ' Single() fails unless exactly one message sits in the Maildir's new folder, so no other
        ' test in this class may send mail to it.
        Dim mail = File.ReadAllText(Directory.GetFiles(Path.Combine(_tray.Maildir, "new")).Single())
        Assert.Contains("support@service.example", mail)
        Assert.Contains("filename=GPS_1_fehler.xml", mail)
        ' "<fehler/>" is 9 UTF-8 bytes, which Base64 turns into 12 characters with no padding.
        ' That string must appear in the mail as the attachment body.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("<fehler/>")), mail)
        ' Leaves the Error folder empty again for later starts of the program.
        File.Delete(logfile)
    End Sub
End Class

''' <summary>Rules and error paths of the forms, beyond the jobs.</summary>
Public Class TrayFormRuleTests
    Implements IClassFixture(Of Tray)

    Private ReadOnly _tray As Tray

    ''' <summary>
    ''' This class gets its own Tray. With test parallelization off for the assembly, it never runs
    ''' at the same time as TrayProgramTests, which uses the same folder.
    ''' </summary>
    Public Sub New(ByVal tray As Tray)
        _tray = tray
    End Sub

    <Fact>
    Public Sub AccountForm_FirstFileExceptionInAnEmptyList_AddsOneRow()
        _tray.WriteAccount("0")
        ' Without the file-exceptions file the list starts empty. Seen must stay empty, so adding
        ' the first rule raises no message box.
        File.Delete(Path.Combine(Tray.Cfg, "TALNOTIX_file_exceptions.xml"))
        Dim run = Ui.Run(Sub(u)
                             Dim s = Ui.StartProgram()
                             Ui.Click(s, "btn_config")
                             Dim f = Ui.Open(Of frm_TALNOTIX_Account)()
                             Ui.Get_(Of Object)(f, "utpc_Files").Tab.Selected = True
                             Ui.Pump()
                             Ui.Click(f, "upb_new")
                             Assert.Equal(1, Start.cls_GPS.FileExceptions.List.Count)
                         End Sub)
        Assert.Empty(run.Seen)
    End Sub

    <Fact>
    Public Sub AccountForm_EnterInANewRule_MovesToAnotherNewRule()
        _tray.WriteAccount("0")
        Dim run = Ui.Run(Sub(u)
                             Dim s = Ui.StartProgram()
                             Ui.Click(s, "btn_config")
                             Dim f = Ui.Open(Of frm_TALNOTIX_Account)()
                             Ui.Get_(Of Object)(f, "utpc_Files").Tab.Selected = True
                             Ui.Pump()
                             Dim grid As DataGridView = Ui.Get_(Of Infragistics.Win.UltraWinGrid.UltraGrid)(f, "udg_Data")
                             Ui.Click(f, "upb_new")
                             ' Row index 2 is the rule just added, after the two written by
                             ' WriteAccount. Cell 1 gets "txt".
                             grid.CurrentCell = grid.Rows(2).Cells(1)
                             grid.BeginEdit(True)
                             grid.CurrentCell.Value = "txt"
                             grid.EndEdit()
                             ' Sends Enter through DataGridView's non-public key handling. This
                             ' must add one more rule, so the count goes from 3 to 4.
                             GetType(DataGridView).GetMethod("ProcessDataGridViewKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Enter)})
                             Ui.Pump()
                             Assert.Equal(4, Start.cls_GPS.FileExceptions.List.Count)
                         End Sub)
        Assert.Empty(run.Seen)
    End Sub

    <Fact>
    Public Sub AccountForm_ClosedWithoutSaving_StartsAndUploadsNothing()
        _tray.WriteAccount("0")
        ' Splitting on "dataoverip" gives one more part than there are occurrences; for example,
        ' two occurrences give 3 parts. Equal counts after the run mean nothing new was uploaded.
        Dim before = _tray.GatewayState().Split({"dataoverip"}, StringSplitOptions.None).Length
        Ui.Run(Sub(u)
                   Dim s = Ui.StartProgram()
                   Ui.Click(s, "btn_config")
                   Ui.Click(Ui.Open(Of frm_TALNOTIX_Account)(), "upb_Abbrechen")
                   Assert.False(MyForms.IsFormLoaded("frm_TALNOTIX_Account"))
               End Sub)
        Assert.Equal(before, _tray.GatewayState().Split({"dataoverip"}, StringSplitOptions.None).Length)
    End Sub

    <Fact>
    Public Sub Kontoformular_UrlZurueckgesetzt_SchliessenMitJaUndLeeremFeld_BleibtOffen()
        _tray.WriteAccount("0")
        ' With MasterTALNOTIX 0 loading the form marks no change, so only the URL reset does.
        Dim konto = Path.Combine(Tray.Cfg, "TALNOTIX_account.xml")
        ' Puts the MasterTALNOTIX element inside the root element, just before its closing tag.
        File.WriteAllText(konto, File.ReadAllText(konto).Replace("</Account>", "<MasterTALNOTIX>0</MasterTALNOTIX></Account>"))
        Dim run = Ui.Run(Sub(u)
                             Dim s = Ui.StartProgram()
                             Ui.Click(s, "btn_config")
                             Dim f = Ui.Open(Of frm_TALNOTIX_Account)()
                             Ui.Click(f, "upb_reset_www_url")
                             ' With the path field empty, the save after "Yes" fails validation.
                             Ui.Get_(Of UltraTextEditor)(f, "ute_Pfad").Text = ""
                             u.Answers.Enqueue(DialogResult.Yes)
                             Ui.Click(f, "upb_Abbrechen")
                             Assert.True(MyForms.IsFormLoaded("frm_TALNOTIX_Account"))
                         End Sub)
        ' Exactly these two messages in this order: the save question, then the refusal. The form
        ' stays open.
        Assert.Equal({"Möchten Sie die Änderungen speichern?", "Das Feld darf nicht leer sein."}, run.Seen)
    End Sub

    <Fact>
    Public Sub Start_LeereUpdaterDatei_ZeigtDenFehler()
        _tray.WriteAccount("0")
        ' An empty TALNOTIX_updater.xml makes the load fail; the user is told.
        File.WriteAllText(Path.Combine(Tray.Cfg, "TALNOTIX_updater.xml"), "")
        Dim run = Ui.Run(Sub(u) Ui.StartProgram())
        ' Exactly one modal window may appear during the start.
        Assert.Single(run.Seen)
    End Sub

    <Fact>
    Public Sub DeviceList_DropBesideTheCards_CopiesNothing()
        _tray.WriteAccount("0")
        ' The local variable named file hides the File class in this method, which is why the next
        ' line writes IO.File.
        Dim file = Path.Combine(_tray.Work, "daneben.txt")
        IO.File.WriteAllText(file, "x")
        Dim run = Ui.Run(Sub(u)
                             Dim s = Ui.StartProgram()
                             Ui.Click(s, "btn_devices")
                             Dim f = Ui.Open(Of frm_TALNOTIX_devices_dock)()
                             Dim grid = Ui.Get_(Of Infragistics.Win.UltraWinGrid.UltraGrid)(f, "udg_devices")
                             ' A point half-way across the grid and 5 pixels above its bottom
                             ' edge. The assertions after the run show that it lands on no device.
                             Dim p = grid.PointToScreen(New System.Drawing.Point(grid.Width \ 2, grid.Height - 5))
                             Ui.Raise(f, "udg_devices_DragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                         End Sub)
        Assert.Contains("Die Datei wurde nicht übertragen, da sie nicht auf ein Device gezogen wurde.", run.Seen)
        ' Searches every device folder under daten/TALNOTIX, so a copy into any of them would fail
        ' the test.
        Assert.False(Directory.GetFiles(Path.Combine(_tray.Work, "daten", "TALNOTIX"), "daneben.txt", SearchOption.AllDirectories).Any())
    End Sub

    <Fact>
    Public Sub Balloon_OfAnEmulationWithoutMailForm_OpensNothing()
        ' Emulation "2" here. Clicking the balloon must leave the mail form unloaded.
        _tray.WriteAccount("2")
        Ui.Run(Sub(u)
                   Dim s = Ui.StartProgram()
                   Ui.Raise(s, "nfi_TALNOTIX_BalloonTipClicked", EventArgs.Empty)
                   Assert.False(MyForms.IsFormLoaded("frm_TALNOTIX_Email"))
               End Sub)
    End Sub
End Class
