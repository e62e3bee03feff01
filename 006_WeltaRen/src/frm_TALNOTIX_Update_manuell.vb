Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Threading
Imports System.Threading.Thread
Imports System.Reflection
Imports GallaFen
Imports System.IO

Public Class frm_TALNOTIX_Update_manuell

    ''' <summary>
    ''' Controllers for the two Windows services that must be stopped before files in the UPDATE
    ''' folder are replaced and started again when the update fails; the ServiceController state is
    ''' cached, so it is refreshed before each status check.
    ''' </summary>
    Private sc1 As New ServiceController("TALNOTIX.Service.NET")
    Private sc2 As New ServiceController("TALNOTIX.ServiceMonitor.NET")
    Private cls_GPS As TaltaBex = New TaltaBex
    ''' <summary>
    ''' Based on the process working directory rather than the executable location, so the UPDATE
    ''' folder and the program names passed to Process.Start both resolve relative to wherever the
    ''' form was launched from.
    ''' </summary>
    Private _path As String = Directory.GetCurrentDirectory()
    Private _path_update As String = Path.Combine(_path, "UPDATE")
    Private _path_xml As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")
    Private _path_xml_vorlagen As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET\config")
    Private _update As Updater = New Updater
    Private _file_label As String
    ''' <summary>
    ''' Set on the UI thread by the cancel button and read by the worker before each file, so
    ''' cancellation only takes effect between downloads, never during one.
    ''' </summary>
    Private taskCanceled As Boolean = False

    ''' <summary>
    ''' Returns Nothing on success and the exception message on failure; the caller uses a
    ''' non-Nothing result to skip the download.
    ''' </summary>
    Private Function ps_dienst_stoppen() As String
        Try
            sc1.Refresh()
            sc2.Refresh()
            If sc1.Status <> ServiceControllerStatus.Stopped Then
                sc1.Stop()
            End If

            If sc2.Status <> ServiceControllerStatus.Stopped Then
                sc2.Stop()
            End If

            ' Stop only requests the stop and does not wait, so this fixed two-second pause is the
            ' only delay before the UPDATE folder is deleted.
            System.Threading.Thread.Sleep(2000)
            Return Nothing
        Catch ex As Exception
            Return ex.Message.ToString
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Nothing-or-message convention as ps_dienst_stoppen, but every caller ignores
    ''' the result; if the first service is already running, Start throws and the second service and
    ''' the program exe are skipped.
    ''' </summary>
    Private Function ps_dienst_starten() As String
        Try
            sc1.Start()
            sc2.Start()
            System.Threading.Thread.Sleep(2000)
            Process.Start("TALNOTIX.ServiceProgramm.NET.exe")
            Return Nothing
        Catch ex As Exception
            Return ex.Message.ToString
        End Try
    End Function

    ''' <summary>
    ''' Resolves a file name from the FTP listing against the UPDATE folder and returns Nothing if
    ''' the result lies outside it; for example "..\x.dll" resolves to the parent folder and is
    ''' rejected.
    ''' </summary>
    Private Function ps_pfad_im_update(file_name As String) As String
        ' The trailing separator makes the prefix test exact, so a sibling folder such as
        ' "UPDATE2" cannot pass as being inside "UPDATE".
        Dim basis As String = Path.GetFullPath(_path_update).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim ziel As String = Path.GetFullPath(Path.Combine(basis, file_name))
        If Not ziel.StartsWith(basis, StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        End If
        Return ziel
    End Function

    Private Sub backgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgw_progressbar.RunWorkerCompleted
        ' Exceptions thrown in DoWork, such as an empty file list, arrive here as e.Error;
        ' Application.Exit returns to the caller, so OnTaskComplete still runs afterwards.
        If e.Error IsNot Nothing Then
            Call MessageBox.Show("Es ist ein Fehler aufgetreten." & vbNewLine & "Fehler: " & e.Error.Message, "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ps_dienst_starten()
            Application.Exit()
        End If
        OnTaskComplete()
    End Sub

    Private Sub OnTaskComplete()
        ' Can also be reached through BeginInvoke on cancellation, and then runs a second time
        ' from RunWorkerCompleted, so it only resets the UI.
        On Error Resume Next
        taskCanceled = False
        upr_file_copy.Value = 0
        ul_file.Text = ""
    End Sub

    Private Sub backgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_progressbar.DoWork
        Dim worker As BackgroundWorker = TryCast(sender, BackgroundWorker)

        ' anmeldung am ftpserver

        Dim ftp_client = New FTP(_update.ftp_url, _update.ftp_user, _update.ftp_key)
        ' Start the ASynchronous Work processing
        Dim file_list As String = ftp_client.Dir(_update.ftp_version, 2)
        Dim result As Boolean
        ' The listing is split on semicolons with empty entries removed, so a trailing ";" does
        ' not produce a blank file name.
        Dim files As String() = file_list.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
        If files.Count = 0 Then
            Throw New InvalidOperationException("Es wurden keine Dateien für das Update gefunden.")
        End If
        ' CInt rounds the per-file step, so the running sum can pass 100: with 6 files the step is
        ' 17 and the sixth report would be 102, which the cap below lowers to 100, because a
        ' ProgressBar above its Maximum throws.
        Dim percent As Integer = CInt(100 / files.Count)
        Dim percent_sum As Integer = percent
        Dim error_text As String = "Fehler bei File(s): "
        Dim errors As Integer = 0
        Dim file_error As Integer = 0
        For Each file_name As String In files
            file_error = 0
            Try
                If percent > 100 Then
                    percent = 100
                End If
                ' Support cancellation
                If (taskCanceled) Then
                    e.Cancel = True
                    ' The worker is not on the UI thread, so the UI reset is marshalled with
                    ' BeginInvoke instead of calling OnTaskComplete directly.
                    Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf OnTaskComplete))
                    Exit For
                Else
                    Dim ziel_pfad As String = ps_pfad_im_update(file_name)
                    If ziel_pfad Is Nothing Then
                        file_error = 1
                    Else
                        result = ftp_client.Download(Path.Combine(_update.ftp_version, file_name), ziel_pfad)
                        If result = False Then
                            file_error = 1
                        End If
                    End If
                    ' Shared with ProgressChanged, which reads this field on the UI thread; it
                    ' must be set before ReportProgress for the label to match the bar.
                    _file_label = file_name
                    'Report Current Progress
                    worker.ReportProgress(percent)
                    percent = percent + percent_sum
                End If

            Catch ex As Exception
                file_error = 1
            End Try

            ' A failed file does not stop the loop; every remaining file is still tried, and all
            ' failures are listed together afterwards.
            If file_error > 0 Then
                error_text = error_text & file_name & "; "
                errors = errors + 1
            End If
        Next

        If e.Cancel Then
            Return
        End If

        worker.ReportProgress(100)

        ' Any single failed file aborts the update: the services are restarted and the stored
        ' version is left unchanged, so the update is still offered on the next start.
        If errors > 0 Then
            Call MessageBox.Show("Es ist ein Fehler aufgetreten." & vbNewLine & "Fehler: " & error_text, "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ps_dienst_starten()
            Application.Exit()
            Return
        End If

        Try
            ' Stores the server version locally, so that on the next load the versions compare
            ' equal and the update button stays disabled.
            cls_GPS.TALNOTIXUpdater.version = _update.ftp_version
            pusf_default_Serialisieren(Path.Combine(_path_xml, "TALNOTIX_updater.xml"), cls_GPS.TALNOTIXUpdater)
            Call MessageBox.Show("Das Update wurde ausgeführt.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start("TALNOTIX.ServiceCopy.NET.exe")
            Application.Exit()
        Catch ex As Exception
            Call MessageBox.Show("Es ist ein Fehler aufgetreten." & vbNewLine & "Fehler: " & ex.Message, "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub backgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles bgw_progressbar.ProgressChanged
        upr_file_copy.Value = e.ProgressPercentage
        ul_file.Text = _file_label
    End Sub

    Private Sub frm_TALNOTIX_Update_manuell_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            cls_GPS.puf_load_account()

            ' The current TALNOTIXUpdater is passed as the second argument, and the result
            ' replaces it.
            cls_GPS.TALNOTIXUpdater = pusf_default_Deserialisieren(Of Updater)(Path.Combine(_path_xml, "TALNOTIX_updater.xml"), cls_GPS.TALNOTIXUpdater)

            With upr_file_copy
                .Minimum = 0
                .Maximum = 100
            End With

            ' Nothing means no server connection; otherwise ftp_version is the version offered on
            ' the server and the FTP folder that DoWork downloads from.
            _update = pusf_talnotix(cls_GPS.User, Nothing)

            If _update Is Nothing Then
                Call MessageBox.Show("Es kann momentan keine Verbindung zum Server aufgebaut werden." & vbNewLine & "Bitte versuchen Sie es zu einem späteren Zeitpunkt erneut.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Application.Exit()
            Else

                ute_Aktiviert.Text = _update.ftp_version
                ute_Version.Text = cls_GPS.TALNOTIXUpdater.version

                ' Plain string comparison: any difference enables the update, including a server
                ' version that is lower than the local one.
                If ute_Version.Text = ute_Aktiviert.Text Then
                    upb_Speichern.Enabled = False
                    ul_file.Text = "Das System ist aktuell."
                Else
                    upb_Speichern.Enabled = True
                    ul_file.Text = "Es ist ein Update vorhanden."
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_Speichern_Click(sender As Object, e As EventArgs) Handles upb_Speichern.Click

        Try

            ' Dienst Stoppen

            Dim stopservice = ps_dienst_stoppen()
            ul_file.Text = "Das Update wird installiert ..."

            ' Prüfen ob Update Ordner angelegt ist wenn ja wird er gelöscht
            If Directory.Exists(_path_update) = True Then
                Directory.Delete(_path_update, True)
            End If
            Directory.CreateDirectory(_path_update)

            ' The download starts only after both services were stopped without an exception.
            If stopservice IsNot Nothing Then
                Call MessageBox.Show("Es ist ein Fehler beim Update aufgetreten." & vbNewLine & "Fehler: " & stopservice, "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Call MessageBox.Show("Bitte starten Sie den Dienst manuell.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                bgw_progressbar.RunWorkerAsync()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_Abbrechen_Click(sender As Object, e As EventArgs) Handles upb_Abbrechen.Click
        Try

            ' Has no effect on a running download until the worker reaches its next file.
            taskCanceled = True
            Process.Start("TALNOTIX.ServiceProgramm.NET.exe")
            Application.Exit()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
