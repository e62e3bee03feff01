' Shows and edits the account settings held in cls_GPS.User and the file-exception list in
' cls_GPS.FileExceptions. On load, the emulation choices are filled first, then the stored
' settings are copied into the controls, and the exception grid is bound to the live list. Saving
' checks the required fields, writes the controls back into cls_GPS.User, serialises both objects
' to XML files in dir_config and reloads the emulation. The fields lpv_changed and lpv_restart
' carry the outcome of a save to the cancel button. After a save, that button starts the service
' starter and, for most accounts, uploads every XML config file before the form closes.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Net.Mail

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors


Imports GallaFen
Imports GallaFen.GlobalFunctions

Partial Public Class frm_TALNOTIX_Account
  Inherits Form

#Region "Privat - Methoden"

  ' Diese Methode lädt die Accountdaten in das Formular
  Private Sub prs_load_user()
    Try

      Dim tmp_user As Account

      ' The password box is always cleared on load and never filled from the account; the key
      ' itself is shown in ute_key2.
      ute_Passwort.Value = Nothing

      tmp_user = cls_GPS.User

      ' Daten laden
      ute_GPS_Account.Text = tmp_user.account
      ute_live_url.Text = tmp_user.url_live
      ute_www_url.Text = tmp_user.url_www
      ' TxeCardURL is filled again further down from DriverCardURL, so that value is what the
      ' field finally shows; on save, both url_ddd and DriverCardURL receive the same text.
      TxeCardURL.Text = tmp_user.url_ddd
      ' Replace removes every "\TALNOTIX" in the path, not only a trailing one, and is case sensitive.
      ' For example, D:\Data\TALNOTIX is shown as D:\Data.
      ute_Pfad.Text = tmp_user.dir_talnotix.Replace("\TALNOTIX", "")
      uce_Emulator.Value = tmp_user.emulation
      ute_key2.Text = tmp_user.key
      utb_maxfilesize.Value = tmp_user.MaxFileSize

      ' Each flag is stored as the string "0" or "1"; any other value, including an empty string,
      ' matches no case and leaves the checkbox in its previous state.
      Select Case tmp_user.debug
        Case "0"
          uch_talnotix_debug.CheckState = CheckState.Unchecked
        Case "1"
          uch_talnotix_debug.CheckState = CheckState.Checked
      End Select

      Select Case tmp_user.IgnoreNfcData
        Case "0"
          uch_ignore_nfc_data.CheckState = CheckState.Unchecked
        Case "1"
          uch_ignore_nfc_data.CheckState = CheckState.Checked
      End Select

      Select Case tmp_user.MasterTALNOTIX
        Case "0"
          uch_master_talnotix.CheckState = CheckState.Unchecked
        Case "1"
          uch_master_talnotix.CheckState = CheckState.Checked
      End Select

      Select Case tmp_user.Filewatcher
        Case "0"
          uch_Filewatcher.CheckState = CheckState.Unchecked
        Case "1"
          uch_Filewatcher.CheckState = CheckState.Checked
      End Select

      Select Case tmp_user.Devicewatcher
        Case "0"
          uch_Devicewatcher.CheckState = CheckState.Unchecked
        Case "1"
          uch_Devicewatcher.CheckState = CheckState.Checked
      End Select

      Select Case tmp_user.Devicefilemove
        Case "0"
          uch_devicefilemove.CheckState = CheckState.Unchecked
        Case "1"
          uch_devicefilemove.CheckState = CheckState.Checked
      End Select
      ute_dfm_start.Value = tmp_user.dfm_start
      ute_dfm_delimiter.Value = tmp_user.dfm_delimiter

      Select Case tmp_user.DeviceGroups
        Case "0"
          uch_device_groups.CheckState = CheckState.Unchecked
        Case "1"
          uch_device_groups.CheckState = CheckState.Checked
      End Select


      Select Case tmp_user.DriverCardActive
        Case "0"
          ChkCard.CheckState = CheckState.Unchecked
        Case "1"
          ChkCard.CheckState = CheckState.Checked
      End Select
      ' The reader list is enabled only after the flag has been applied, so it follows the loaded
      ' value rather than the designer default.
      CbeReaders.Enabled = ChkCard.Checked
      TxtCardReaderPath.Text = tmp_user.DriverCardFolder
      TxeCardURL.Text = tmp_user.DriverCardURL
      CbeReaders.Text = tmp_user.DriverCardReader



      Select Case tmp_user.DriverCardGatewayActive
        Case "0"
          ChkDriverCardGatewayActive.CheckState = CheckState.Unchecked
        Case "1"
          ChkDriverCardGatewayActive.CheckState = CheckState.Checked
      End Select
      ' The gateway flag decides which dependent controls can be edited, but their values are
      ' still loaded and later saved while they are disabled.
      TxeCardURL.Enabled = ChkDriverCardGatewayActive.Checked
      ChkDriverCardArchive.Enabled = ChkDriverCardGatewayActive.Checked
      TxeDriverCardArchivePath.Enabled = ChkDriverCardGatewayActive.Checked

      Select Case tmp_user.DriverCardArchive
        Case "0"
          ChkDriverCardArchive.CheckState = CheckState.Unchecked
        Case "1"
          ChkDriverCardArchive.CheckState = CheckState.Checked
      End Select
      TxeDriverCardArchivePath.Text = tmp_user.DriverCardArchivePath

      Select Case tmp_user.EDKActive
        Case "0"
          ChkEDKGatewayActive.CheckState = CheckState.Unchecked
        Case "1"
          ChkEDKGatewayActive.CheckState = CheckState.Checked
      End Select
      TxeEDKURL.Enabled = ChkEDKGatewayActive.Checked
      TxtEDKPath.Enabled = ChkEDKGatewayActive.Checked
      TxeEDKArchivePath.Enabled = ChkEDKGatewayActive.Checked

      TxeEDKURL.Text = tmp_user.EDKURL
      TxtEDKPath.Text = tmp_user.EDKFolder
      TxeEDKArchivePath.Text = tmp_user.EDKArchivePath
      ' Only the local reference is cleared; cls_GPS.User keeps its values.
      tmp_user = Nothing

      ' The save button is shown only for account "0000"; selecting a tab makes it visible again
      ' regardless of the account.
      If ute_GPS_Account.Text = "0000" Then
        upb_save.Visible = True
      Else
        upb_save.Visible = False
      End If

    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ' Diese Methode speichert die Stammdaten in die Konfigurationsdateien
  Private Sub prs_speichern()
    Try

      ' Refresh inside prs_ul_state_message paints this text at once, because the save runs on the
      ' UI thread.
      prs_ul_state_message("Bitte warten ...")

      Dim dir As String = Nothing

      ' Daten prüfen
      If String.IsNullOrEmpty(ute_GPS_Account.Text) Then
        MessageBox.Show("Das Feld darf nicht leer sein.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ute_GPS_Account.Focus()
        Exit Sub
      End If


      If String.IsNullOrEmpty(ute_key2.Text) Then
        MessageBox.Show("Das Feld darf nicht leer sein.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ute_Passwort.Focus()
        Exit Sub
      End If


      If String.IsNullOrEmpty(ute_Pfad.Text) Then
        MessageBox.Show("Das Feld darf nicht leer sein.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ute_Pfad.Focus()
        Exit Sub
      End If

      If String.IsNullOrEmpty(ute_live_url.Text) Then
        MessageBox.Show("Das Feld darf nicht leer sein.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ute_live_url.Focus()
        Exit Sub
      End If

      If String.IsNullOrEmpty(ute_www_url.Text) Then
        MessageBox.Show("Das Feld darf nicht leer sein.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ute_www_url.Focus()
        Exit Sub
      End If

      ' A trailing backslash is added only when missing, so both D:\Data and D:\Data\ lead to the
      ' same debug folder.
      If Strings.Right(ute_Pfad.Text, 1) <> "\" Then
        dir = ute_Pfad.Text & "\"
      Else
        dir = ute_Pfad.Text
      End If

      ' For example, D:\Data becomes D:\Data\ and then D:\Data\TALNOTIX\LOG, which is stored as the
      ' debug folder.
      dir = Path.Combine(dir, "TALNOTIX", "LOG")


      Dim tmp_user As Account

      tmp_user = cls_GPS.User

      tmp_user.account = ute_GPS_Account.Text
      tmp_user.key = ute_key2.Text
      tmp_user.url_live = ute_live_url.Text
      tmp_user.url_www = ute_www_url.Text
      tmp_user.url_ddd = TxeCardURL.Text
      ' The folder is stored exactly as typed, without TALNOTIX appended; only the derived debug
      ' folder contains it.
      tmp_user.dir_talnotix = ute_Pfad.Text
      tmp_user.dir_debug = dir
      ' If no emulation is selected, Value is Nothing and ToString throws. The outer handler then
      ' reports a save error before anything has been serialised.
      tmp_user.emulation = uce_Emulator.Value.ToString
      tmp_user.MaxFileSize = utb_maxfilesize.Value
      If uch_talnotix_debug.CheckState = CheckState.Checked Then
        tmp_user.debug = "1"
      Else
        tmp_user.debug = "0"
      End If

      If uch_ignore_nfc_data.CheckState = CheckState.Checked Then
        tmp_user.IgnoreNfcData = "1"
      Else
        tmp_user.IgnoreNfcData = "0"
      End If

      If uch_master_talnotix.CheckState = CheckState.Checked Then
        tmp_user.MasterTALNOTIX = "1"
      Else
        tmp_user.MasterTALNOTIX = "0"
      End If

      If uch_Filewatcher.CheckState = CheckState.Checked Then
        tmp_user.Filewatcher = "1"
      Else
        tmp_user.Filewatcher = "0"
      End If

      If uch_Devicewatcher.CheckState = CheckState.Checked Then
        tmp_user.Devicewatcher = "1"
      Else
        tmp_user.Devicewatcher = "0"
      End If

      If uch_devicefilemove.CheckState = CheckState.Checked Then
        tmp_user.Devicefilemove = "1"
      Else
        tmp_user.Devicefilemove = "0"
      End If
      tmp_user.dfm_start = ute_dfm_start.Text
      tmp_user.dfm_delimiter = ute_dfm_delimiter.Text

      If uch_device_groups.CheckState = CheckState.Checked Then
        tmp_user.DeviceGroups = "1"
      Else
        tmp_user.DeviceGroups = "0"
      End If


      If ChkCard.CheckState = CheckState.Checked Then
        tmp_user.DriverCardActive = "1"
      Else
        tmp_user.DriverCardActive = "0"
      End If

      ' An empty or failed reader selection is stored as an empty string instead of aborting the
      ' save.
      Try
        tmp_user.DriverCardReader = CbeReaders.Value.ToString
      Catch ex As Exception
        tmp_user.DriverCardReader = ""
      End Try

      Try
        tmp_user.DriverCardFolder = TxtCardReaderPath.Text
      Catch ex As Exception
        tmp_user.DriverCardFolder = ""
      End Try

      If ChkDriverCardGatewayActive.CheckState = CheckState.Checked Then
        tmp_user.DriverCardGatewayActive = "1"
      Else
        tmp_user.DriverCardGatewayActive = "0"
      End If

      Try
        tmp_user.DriverCardURL = TxeCardURL.Text
      Catch ex As Exception
        tmp_user.DriverCardURL = ""
      End Try

      If ChkDriverCardArchive.CheckState = CheckState.Checked Then
        tmp_user.DriverCardArchive = "1"
      Else
        tmp_user.DriverCardArchive = "0"
      End If

      Try
        tmp_user.DriverCardArchivePath = TxeDriverCardArchivePath.Text
      Catch ex As Exception
        tmp_user.DriverCardArchivePath = ""
      End Try

      If ChkEDKGatewayActive.CheckState = CheckState.Checked Then
        tmp_user.EDKActive = "1"
      Else
        tmp_user.EDKActive = "0"
      End If

      Try
        tmp_user.EDKURL = TxeEDKURL.Text
      Catch ex As Exception
        tmp_user.EDKURL = ""
      End Try

      Try
        tmp_user.EDKFolder = TxtEDKPath.Text
      Catch ex As Exception
        tmp_user.EDKFolder = ""
      End Try

      Try
        tmp_user.EDKArchivePath = TxeEDKArchivePath.Text
      Catch ex As Exception
        tmp_user.EDKArchivePath = ""
      End Try



      tmp_user = Nothing

      ' Both files are written from cls_GPS.User and cls_GPS.FileExceptions, the account file
      ' first; an exception in either skips the rest of the method and leaves the flags unchanged.
      pusf_default_Serialisieren(Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_account.xml"), cls_GPS.User)
      pusf_default_Serialisieren(Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_file_exceptions.xml"), cls_GPS.FileExceptions)

      ' The two-second pause blocks the UI thread while "Bitte warten ..." is shown, before the
      ' success message replaces it.
      Thread.Sleep(2000)


      prs_ul_state_message("Die Daten wurden gespeichert.")

      ' A cleared lpv_changed tells the cancel button that the save succeeded; lpv_restart makes
      ' that button start the service starter when the form is closed.
      lpv_changed = False
      lpv_restart = True

      ' The emulation is reloaded with the value just saved, together with the file exceptions and
      ' cls_GPS.ApplianceList.
      GlobalFunctions.pusf_load_emulation(cls_GPS.User.emulation, cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)

    Catch ex As Exception
      prs_ul_state_message("")
      MessageBox.Show("Es ist ein Fehler beim speichern aufgetreten." & vbNewLine & "Fehler: " & ex.Message, "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Private Sub prs_ul_state_message(ByVal message As String, Optional ByVal fail As Boolean = False)
    Try
      ' The message is prefixed with the short local time, e.g. "14:05 Uhr: Die Daten wurden
      ' gespeichert."; Refresh repaints the label even while the thread stays busy.
      ul_state.Text = Date.Now.ToShortTimeString & " Uhr: " & message
      ul_state.Refresh()
    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Must run before prs_load_user, so the stored emulation number can match one of these items
  ''' when it is assigned to uce_Emulator.Value.
  ''' </summary>
  Private Sub prs_load_uce_emulation()
    Try
      Dim item As ValueListItem

      uce_Emulator.Items.Clear()

      For Each tmp_entry As Emulationtypelist.Emulationtype In Start.EmulationTypeList
        item = New ValueListItem
        With item
          ' The item's value is the emulation number and its text is the name, so the save step
          ' stores the number via Value.ToString.
          .DataValue = tmp_entry.number
          .DisplayText = tmp_entry.name
        End With
        uce_Emulator.Items.Add(item)
      Next
      ' The first entry is only a default; prs_load_user replaces it with the stored emulation.
      uce_Emulator.SelectedIndex = 0

    Catch ex As Exception
      Throw ex
    End Try
  End Sub



#End Region


#Region "Form - Eigenschaften"


  ' Formular Eigenschaften definieren
  Private Sub TALNOTIX_Account_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try

      ' Both buttons are hidden unless the Windows user domain equals a fixed name.
      BtnCheck.Visible = False
      BtnStart.Visible = False

      If System.Environment.UserDomainName.ToString = "EXAMPLE-DOMAIN" Then

        BtnCheck.Visible = True
        BtnStart.Visible = True

      End If

      ul_version.Text = "Version: " & My.Application.Info.Version.ToString
      ' The order matters: the emulation items must exist before the user settings select one of
      ' them.
      prs_load_uce_emulation()
      prs_load_user()

      If ute_GPS_Account.Text = "0000" Then
        upb_save.Visible = True
      Else
        upb_save.Visible = False
      End If


      utpc_Files.Tab.Text = "Datei-Ausnahmen"
      ' The grid is bound to the same FileExceptions list that prs_speichern writes to
      ' TALNOTIX_file_exceptions.xml.
      _bs_fileexception.DataSource = cls_GPS.FileExceptions.List
      udg_Data.DataSource = _bs_fileexception
      prs_grid_options(udg_Data)

      ' The loaded flag is set only when every step above succeeded; on an exception the message
      ' is shown and the flag stays unset.
      lpv_geladen = True

    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try



  End Sub

  ''' <summary>
  ''' The new and delete buttons appear only on the file-exception tab, where the status label is
  ''' hidden. Selecting TpcKarte leaves the buttons as they were on the previous tab.
  ''' </summary>
  Private Sub utc_Form_SelectedTabChanged(sender As Object, e As SelectedTabChangedEventArgs) Handles utc_Form.SelectedTabChanged
    Try


      If utpc_Account.Tab.Selected Then

        upb_new.Visible = False
        upb_delete.Visible = False
        upb_save.Visible = True
        ul_state.Visible = True

      ElseIf utpc_Files.Tab.Selected Then

        upb_delete.Visible = True
        upb_new.Visible = True
        upb_save.Visible = True
        ul_state.Visible = False

      ElseIf utp_talnotix_config.Tab.Selected Then

        upb_new.Visible = False
        upb_delete.Visible = False
        upb_save.Visible = True
        ul_state.Visible = True

      ElseIf utp_system.Tab.Selected Then

        upb_new.Visible = False
        upb_delete.Visible = False
        upb_save.Visible = True
        ul_state.Visible = True

      ElseIf TpcKarte.Tab.Selected Then


      End If


    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' From any tab other than the account tab, the first click only returns to that tab, so closing
  ''' takes a second click there.
  ''' </summary>
  Private Sub upb_Abbrechen_Click(sender As Object, e As EventArgs) Handles upb_Abbrechen.Click
    Try
      If utpc_Account.Tab.Selected Then


        ' Yes saves and stays on the form if lpv_changed is still set afterwards, which is the
        ' case when a validation check or the save fails. No closes without saving, and Cancel
        ' keeps the form open.
        If lpv_changed = True Then
          Dim choice As DialogResult = MessageBox.Show("Möchten Sie die Änderungen speichern?", "Account Daten", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

          If choice = DialogResult.Yes Then
            prs_speichern()
            If lpv_changed Then Exit Sub
          ElseIf choice = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
          End If
        End If

        ' lpv_restart is set only by a successful save in this session; without one, the form just
        ' closes.
        If lpv_restart Then

          Process.Start("C:\Program Files (x86)\TaltaBex GmbH\TALNOTIX.Service.NET\TALNOTIX.ServiceStarter.NET.exe")
          ' The upload is skipped for one fixed account value; the form still closes afterwards.
          If cls_GPS.User.account <> "<ACCOUNT_ID>" Then
            prs_filewatcher_config()
          End If
          Me.Close()
        Else
          Me.Close()

        End If

      Else
        utpc_Account.Tab.Selected = True
      End If


    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Collects the .xml files in the top level of the program's common application data folder and
  ''' uploads each one to url_www. Each file is sent as an account-prefixed copy using a fixed send
  ''' request. Any exception ends the method silently, so files after the failing one are not sent
  ''' and the caller closes the form as usual.
  ''' </summary>
  Private Sub prs_filewatcher_config()
    Try


      Dim configFiles As New Dictionary(Of String, String)

      Dim force As Boolean = False

      Dim tmp_send As New Send

      With tmp_send
        .module = "dataoverip"
        .action = "send"
        .user = "<USER_ID>"
        ' The password is passed through pusf_Md5 before it is placed in the request.
        .pwd = pusf_Md5("<PASSWORD>")
        .nozlib = "1"
        .deviceid = "<DEVICE_ID>"
        .serv = "3"
      End With

      ' Combining a single-element array returns the inner path unchanged, i.e. the folder with
      ' its trailing backslash.
      Dim configPath As String = Path.Combine({Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET\")})

      For Each tmp As String In My.Computer.FileSystem.GetFiles(configPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
        force = False
        Dim file As New FileInfo(tmp)


        ' The extension is lower-cased, so files ending in .XML are included too; the dictionary
        ' is keyed by full path, so each file appears once.
        If file.Extension.ToLower = ".xml" Then
          configFiles.Add(file.FullName, file.Extension)
        End If

      Next


      For Each item In configFiles

        Dim f As New FileInfo(item.Key)

        ' Each file is uploaded under an account-prefixed name. For example, account 1234 and
        ' TALNOTIX_account.xml give 1234_TALNOTIX_account.xml next to the original. The copy is deleted
        ' permanently right after sending.
        Dim target As String = Path.Combine(f.DirectoryName, cls_GPS.User.account & "_" & f.Name)

        ' Overwrite is enabled, so an existing file with the prefixed name is replaced rather than
        ' causing an exception.
        Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(f.FullName, target, True)
        ' The copy is posted under the form field name "file" with the request settings built
        ' above.
        pusf_send_file(tmp_send, "file", target, cls_GPS.User.url_www)
        Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(target, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)

      Next

    Catch ex As Exception
    End Try

  End Sub


#End Region

End Class
