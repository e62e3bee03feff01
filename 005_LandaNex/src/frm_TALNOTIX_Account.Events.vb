' Event handlers for the TALNOTIX account form: they react to user edits, buttons and check boxes,
' and hand the real work to helpers such as prs_speichern, pusf_account_test, prs_load_user and
' the card reader driver. Shared state links the handlers. The lpv_changed flag and the visibility
' of upb_save mark unsaved edits, and lpv_geladen is checked so that events fired while the form
' is loading do not count as edits. Most text-field handlers mark a change only when their control
' has focus, so values set by code do not show the save button. Each handler catches its own
' exceptions and shows the message in a message box.
Imports System.IO
Imports System.Net.Sockets
Imports GallaFen
Imports GallaFen.GlobalFunctions
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors

Partial Public Class frm_TALNOTIX_Account
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Saving is handed to prs_speichern. Any exception it throws is shown to the user rather than
    ''' ending the form.
    ''' </summary>
    Private Sub upb_Speichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_save.Click
        Try
            prs_speichern()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the logo of the emulation whose number matches the combo value. If more than one entry
    ''' matches, the last one wins. If none matches, the previous image stays.
    ''' </summary>
    Private Sub uce_Emulator_ValueChanged(sender As Object, e As EventArgs) Handles uce_Emulator.ValueChanged
        Try
            Dim lcu_emulation As String = uce_Emulator.Value

            For Each lpr_list As Emulationtypelist.Emulationtype In Start.EmulationTypeList
                If lpr_list.number = lcu_emulation Then
                    upb_EmuLogo.Image = lpr_list.picture

                End If
            Next
            upb_EmuLogo.ImageTransparentColor = Color.White

            ' wurde ein Element betätigt?
            If uce_Emulator.Focused = True Then
                upb_save.Visible = True
                lpv_changed = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' AddNew appends a row to the file exception binding source. ResetBindings(False) refreshes
    ''' the bound grid without rebuilding its schema.
    ''' </summary>
    Private Sub upb_Neu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_new.Click
        Try

            _bs_fileexception.AddNew()
            _bs_fileexception.ResetBindings(False)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' If no row is active, ActiveRow is Nothing and the resulting exception goes to the message
    ''' box. IsDataRow keeps removal away from non-data rows such as group-by rows.
    ''' </summary>
    Private Sub upb_delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles upb_delete.Click
        Try
            If udg_Data.ActiveRow.IsDataRow = True Then
                _bs_fileexception.RemoveCurrent()
                _bs_fileexception.ResetBindings(False)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The chosen folder is written straight into the active grid row's destinationpath cell, so
    ''' the binding source picks it up. This handler does not set lpv_changed.
    ''' </summary>
    Private Sub ute_path_EditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_path.EditorButtonClick
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                udg_Data.ActiveRow.Cells("destinationpath").Value = fbd_folder.SelectedPath

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each focused keystroke stores the MD5 hash of the typed password in ute_key2. Later calls
    ''' such as the account test read that hash rather than the plain text.
    ''' </summary>
    Private Sub ute_Passwort_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ute_Passwort.ValueChanged
        Try
            If ute_Passwort.Focused = True Then
                ute_key2.Text = pusf_Md5(ute_Passwort.Text)
                upb_save.Visible = True
                lpv_changed = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs pusf_account_test with the account, hashed key and www URL from the form. A return
    ''' value of -1 is reported as a successful gateway connection, and any other value as a
    ''' failure.
    ''' </summary>
    Private Sub upb_test_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles upb_test.Click
        Try
            Dim lst_test As Send
            Me.Cursor = Cursors.AppStarting

            lst_test = pusf_account_test(ute_GPS_Account.Text, ute_key2.Text, ute_www_url.Text)

            If lst_test.return = -1 Then
                Me.Cursor = Cursors.Default
                prs_ul_state_message("Verbindung zum Gateway wurde aufgebaut.", False)

            Else
                Me.Cursor = Cursors.Default
                prs_ul_state_message("Keine Verbindung zum Gateway möglich.", True)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' This handler and the next three share one pattern: a focused edit shows the save button and
    ''' sets lpv_changed.
    ''' </summary>
    Private Sub ute_GPS_Account_ValueChanged(sender As Object, e As EventArgs) Handles ute_GPS_Account.ValueChanged
        Try
            If ute_GPS_Account.Focused = True Then
                upb_save.Visible = True
                lpv_changed = True

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ute_Pfad_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ute_Pfad.ValueChanged
        Try
            If ute_Pfad.Focused = True Then
                upb_save.Visible = True
                lpv_changed = True

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ute_live_url_ValueChanged(sender As Object, e As EventArgs) Handles ute_live_url.ValueChanged
        Try
            If ute_live_url.Focused = True Then
                upb_save.Visible = True
                lpv_changed = True

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ute_www_url_ValueChanged(sender As Object, e As EventArgs) Handles ute_www_url.ValueChanged
        Try
            If ute_www_url.Focused = True Then
                upb_save.Visible = True
                lpv_changed = True

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub utc_Form_SelectedTabChanging(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangingEventArgs) Handles utc_Form.SelectedTabChanging
        Try
            ' Tab switches made while the form is still loading are ignored.
            If lpv_geladen = False Then Exit Sub

            If utpc_Files.Tab.Selected = True Then
            ElseIf utp_system.Tab.Selected = True Then

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same test as upb_test_Click, but it uses fixed account values instead of the form fields.
    ''' The password is hashed here so it matches the form of ute_key2.
    ''' </summary>
    Private Sub upb_gateway_connectiontest_Click(sender As Object, e As EventArgs) Handles upb_gateway_connectiontest.Click
        Try
            Dim lst_test As Send
            Me.Cursor = Cursors.AppStarting

            lst_test = pusf_account_test("<ACCOUNT_ID>", pusf_Md5("<PASSWORD>"), "http://gateway.example/?")

            If lst_test.return = -1 Then
                Me.Cursor = Cursors.Default
                prs_ul_state_message("Verbindung zum Gateway wurde aufgebaut.", False)

            Else
                Me.Cursor = Cursors.Default
                prs_ul_state_message("Keine Verbindung zum Gateway möglich.", True)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The value is set by code, so the control is usually not focused and its ValueChanged handler
    ''' would not mark the change. The change is therefore marked here.
    ''' </summary>
    Private Sub upb_reset_live_url_Click(sender As Object, e As EventArgs) Handles upb_reset_live_url.Click
        Try
            ute_live_url.Value = "https://live.gateway.example/?"
            upb_save.Visible = True
            lpv_changed = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the live URL reset: the change is marked by hand because the focus check in
    ''' ute_www_url_ValueChanged would skip it.
    ''' </summary>
    Private Sub upb_reset_www_url_Click(sender As Object, e As EventArgs) Handles upb_reset_www_url.Click
        Try
            ute_www_url.Value = "https://gateway.example/?"
            upb_save.Visible = True
            lpv_changed = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_reset_user_Click(sender As Object, e As EventArgs) Handles upb_reset_user.Click
        Try
            ' Only a Yes answer continues. The shared user object goes to puss_load_user first,
            ' and prs_load_user runs after it, so the form is refilled from the object once that
            ' call has processed it.
            If MessageBox.Show("Wollen Sie die Benutzereinstellungen auf die Standardeinstellungen zurücksetzen.", "Standardeinstellungen", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                puss_load_user(Start.cls_GPS.User)
                prs_load_user()
                prs_ul_state_message("Standard-Usereinstellungen wiederhergestellt.", False)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the emulation whose number equals the combo value as a string, and shows its
    ''' description in an information box titled with its name. Entries without a description show
    ''' nothing.
    ''' </summary>
    Private Sub upb_information_Click(sender As Object, e As EventArgs)
        Try
            For Each lst_emulation As Emulationtypelist.Emulationtype In Start.EmulationTypeList
                If lst_emulation.number = CStr(uce_Emulator.Value) Then
                    If lst_emulation.description Is Nothing = False AndAlso lst_emulation.description IsNot "" Then
                        MessageBox.Show(lst_emulation.description, lst_emulation.name, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any change of the check state counts as an edit. There is no focus or lpv_geladen check
    ''' here.
    ''' </summary>
    Private Sub uch_talnotix_debug_CheckStateChanged(sender As Object, e As EventArgs)
        Try
            upb_save.Visible = True
            lpv_changed = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every check state change shows the save button, including changes made while the form loads.
    ''' </summary>
    Private Sub uch_ignore_nfc_data_CheckStateChanged(sender As Object, e As EventArgs) Handles uch_ignore_nfc_data.CheckStateChanged
        Try
            upb_save.Visible = True
            lpv_changed = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub uch_master_talnotix_CheckStateChanged(sender As Object, e As EventArgs) Handles uch_master_talnotix.CheckStateChanged
        Try
            upb_save.Visible = True
            lpv_changed = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a mapped drive path, resolves it to a UNC path and copies the result to the
    ''' clipboard. In VB "\\" is two literal backslashes, so any input already containing them is
    ''' refused. A cancelled InputBox returns an empty string, which passes the check and then fails
    ''' inside fnGetUncPath. That exception is shown with the "Fehler:" prefix.
    ''' </summary>
    Private Sub upb_convert_path_to_unc_Click(sender As Object, e As EventArgs) Handles upb_convert_path_to_unc.Click
        Try
            Dim cleanPath As String
            Dim currentPath As String = InputBox("Geben Sie einen Laufwerksbuchstaben ein:", "Laufwerksbuchstabe -> UNC")

            If currentPath.IndexOf("\\") = -1 Then
                cleanPath = Path.GetPathRoot(currentPath)

                ' The whole input is passed, but fnGetUncPath reads only its first character.
                Dim uncPath As String = fnGetUncPath(currentPath)
                Clipboard.SetText(uncPath)

                MessageBox.Show("UNC-Pfad erfolgreich ermittelt: " & uncPath, "Laufwerksbuchstabe -> UNC", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                MessageBox.Show("Fehler: Ungültiger Pfad - Es handelt sich bereits um einen UNC-Pfad.", "Laufwerksbuchstabe -> UNC", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Looks up the network share behind a drive letter through WNetGetConnection. For "X:\Data"
    ''' the drive becomes "X:", and the space-filled buffer of 260 characters receives the share
    ''' path. A non-zero return code is turned into a Win32Exception carrying that code. Errors are
    ''' rethrown to the caller, which shows them.
    ''' </summary>
    Public Shared Function fnGetUncPath(ByVal strDriveLetter As String) As String
        Try
            Dim errorCode As Integer
            Dim uncPath As String = ""
            Dim capacity As Integer = 260 ' MAX_PATH is 260 - see https://msdn.microsoft.com/en-us/library/windows/desktop/aa365240(v=vs.85).aspx
            Dim stringBuffer As String = New String(" "c, capacity)
            Dim driveLetter As String = strDriveLetter.Substring(0, 1) & ":"

            errorCode = WNetGetConnection(driveLetter, stringBuffer, capacity)
            If errorCode <> 0 Then
                Throw New System.ComponentModel.Win32Exception(errorCode)
            End If
            ' The API ends the result with a null character, so everything from the first
            ' vbNullChar onward is dropped.
            uncPath = stringBuffer.Substring(0, stringBuffer.IndexOf(vbNullChar))

            Return uncPath

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the track bar into the label: a value of 512 shows "512 KB". This does not mark the
    ''' form as changed.
    ''' </summary>
    Private Sub utb_maxfilesize_ValueChanged(sender As Object, e As EventArgs) Handles utb_maxfilesize.ValueChanged
        Try
            ul_filesize.Text = CType(sender, UltraTrackBar).Value.ToString & " KB"
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the test center modally with the shared user object, so this form waits until it
    ''' closes.
    ''' </summary>
    Private Sub upb_check_Click(sender As Object, e As EventArgs) Handles BtnCheck.Click
        Try
            Dim frm_test As New frm_TALNOTIX_Testcenter(Start.cls_GPS.User)
            frm_test.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new TaltaBex service instance with no try block, so errors are not caught by this
    ''' handler.
    ''' </summary>
    Private Sub UltraButton1_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        Dim TALNOTIXService As New GallaFen.TaltaBex
        TALNOTIXService.pus_start()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The text is set by code while the button has focus, so ute_Pfad_ValueChanged does not mark
    ''' the change. The flag and button are therefore set here.
    ''' </summary>
    Private Sub BtnPath_Click(sender As Object, e As EventArgs) Handles BtnPath.Click
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                ute_Pfad.Text = fbd_folder.SelectedPath
                lpv_changed = True
                upb_save.Visible = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A combo value of 0 (or empty, which CInt turns into 0) skips the dialog. Before the modal
    ''' emulation form opens, the current emulation and directory are written into the shared user
    ''' object so they are there while the form is open.
    ''' </summary>
    Private Sub BtnEmu_Click(sender As Object, e As EventArgs) Handles BtnEmu.Click
        Try
            If CInt(uce_Emulator.Value) <> 0 Then
                Dim frm_new As frm_TALNOTIX_Emulation
                With Start.cls_GPS.User
                    .emulation = uce_Emulator.Value.ToString()
                    .dir_talnotix = ute_Pfad.Text
                End With
                frm_new = New frm_TALNOTIX_Emulation
                frm_new.ShowDialog()

                'gewähltes Value ist noch nicht gesetzt, deshalb die aktualisieren
                prs_load_uce_emulation()
                ' Set after the list reload so the combo can select the emulation now held in the
                ' user object.
                uce_Emulator.Value = Start.cls_GPS.User.emulation

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking this picture switches to the system tab.
    ''' </summary>
    Private Sub UltraPictureBox2_Click(sender As Object, e As EventArgs) Handles UltraPictureBox2.Click
        utp_system.Tab.Selected = True
    End Sub

    ''' <summary>
    ''' Fills the reader combo with the reader names listed by the card driver's single APDUSender
    ''' instance.
    ''' </summary>
    Private Sub BtnHochladen_Click(sender As Object, e As EventArgs) Handles BtnHochladen.Click
        currentDirectoryPath = "C:\Tmp"
        CbeReaders.DataSource = DriverCardReader.APDUSender.getInstance().cardNativeDriver.ListReaders
    End Sub


    Public Sub cardReader_statusTextChanged(sender As Object, e As DriverCardReader.StatusChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Checking the box enables the reader combo and fills it with the current reader list.
    ''' Unchecking clears the list.
    ''' </summary>
    Private Sub ChkCard_CheckedChanged(sender As Object, e As EventArgs) Handles ChkCard.CheckedChanged
        Try
            CbeReaders.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked

            If CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked Then
                CbeReaders.DataSource = DriverCardReader.APDUSender.getInstance().cardNativeDriver.ListReaders
            Else
                CbeReaders.DataSource = Nothing
            End If
            ' Loading the saved state also fires this event, so the save button is shown only
            ' after loading ends.
            If lpv_geladen = True Then
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The URL field and the archive option are usable only while the gateway is active.
    ''' </summary>
    Private Sub ChkDriverCardGatewayActive_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDriverCardGatewayActive.CheckedChanged
        Try
            TxeCardURL.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked
            ChkDriverCardArchive.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked
            If ChkDriverCardGatewayActive.Checked = False Then
                ' Unchecking the archive box here fires ChkDriverCardArchive_CheckedChanged, which
                ' then disables and clears the archive path.
                ChkDriverCardArchive.Checked = False
            End If

            If lpv_geladen = True Then
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turning the archive off also clears its path, so no stale path stays in the disabled field.
    ''' </summary>
    Private Sub ChkDriverCardArchive_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDriverCardArchive.CheckedChanged
        Try
            TxeDriverCardArchivePath.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked

            If ChkDriverCardArchive.Checked = False Then
                TxeDriverCardArchivePath.Text = ""
            End If
            If lpv_geladen = True Then
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The archive path, EDK path and URL fields are enabled together and follow this check box.
    ''' Their contents are kept when the box is turned off.
    ''' </summary>
    Private Sub ChkEDKGatewayActive_CheckedChanged(sender As Object, e As EventArgs) Handles ChkEDKGatewayActive.CheckedChanged
        Try
            TxeEDKArchivePath.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked
            TxtEDKPath.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked
            TxeEDKURL.Enabled = CType(sender, Infragistics.Win.UltraWinEditors.UltraCheckEditor).Checked
            If lpv_geladen = True Then
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This handler and the three after it share the fbd_folder dialog. Each copies the chosen
    ''' folder into its own field and marks the form as changed. Cancelling leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub UltraPictureBox5_Click(sender As Object, e As EventArgs) Handles UltraPictureBox5.Click
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                TxtCardReaderPath.Text = fbd_folder.SelectedPath
                lpv_changed = True
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub BtnSelectArchivePath_Click(sender As Object, e As EventArgs) Handles BtnSelectArchivePath.Click
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                TxeDriverCardArchivePath.Text = fbd_folder.SelectedPath
                lpv_changed = True
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub BtnEDKPath_Click(sender As Object, e As EventArgs) Handles BtnEDKPath.Click
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                TxtEDKPath.Text = fbd_folder.SelectedPath
                lpv_changed = True
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub BtnEDKArchivePath_Click(sender As Object, e As EventArgs) Handles BtnEDKArchivePath.Click
        Try
            If fbd_folder.ShowDialog() = DialogResult.OK Then
                TxeEDKArchivePath.Text = fbd_folder.SelectedPath
                lpv_changed = True
                upb_save.Visible = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
