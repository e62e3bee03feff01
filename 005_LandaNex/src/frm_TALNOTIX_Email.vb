' A dialog that emails error-log files to a fixed support address over SMTP. The constructor
' stores an account name, which goes into the message body, and a start folder for the file
' picker. The file button appends each chosen path to the list view. The send button attaches
' every listed path, sends the message from the address typed by the user, and closes the form
' only when sending succeeds.
Imports System.Net.Mail


Public Class frm_TALNOTIX_Email

#Region "Declarations"
    Dim pv_account As String
    Dim pv_path As String
#End Region


    ''' <summary>
    ''' InitializeComponent must run before anything else so the controls exist when the handlers
    ''' later use the stored account and path.
    ''' </summary>
    Public Sub New(ByVal _account As String, _path As String)
        Me.InitializeComponent()

        pv_account = _account
        pv_path = _path
    End Sub

    Private Sub upb_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_Abbrechen.Click
        Try
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any failure in the sender address, an attachment or the send itself is shown in a message
    ''' box, and the form stays open so the user can correct the input.
    ''' </summary>
    Private Sub upb_Speichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_Speichern.Click
        Dim Mail As New MailMessage()
        Dim nc As New System.Net.NetworkCredential()
        nc.UserName = "mailer"
        nc.Password = "<SMTP_PASSWORD>"

        Mail.IsBodyHtml = False

        Dim SmtpMail As New SmtpClient
        SmtpMail.Host = My.Settings.SmtpHost
        SmtpMail.Port = 25
        SmtpMail.UseDefaultCredentials = False
        SmtpMail.Credentials = nc

        Try
            ' An empty or malformed address in the text box throws here, before anything is sent.
            Mail.From = New MailAddress(ute_Email.Text)
            Mail.To.Add("support@service.example")
            Mail.Subject = "TALNOTIX.Service.NET"
            Mail.Body = "An den Fernwerk-Customer-Support: " & ChrW(13) & ChrW(10) _
                        & "Bei einem Nutzer des TALNOTIX’s wurde aufgrund von möglichen Fehlern eine Protokollierung im Error-Log-Verzeichnis vorgenommen." & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) _
                        & "Account: " & pv_account & ChrW(13) & ChrW(10) _
                        & "Es wird darum gebeten, die im Anhang befindliche Protokollierung zu überprüfen und den Kunden zur Klärung der Angelegenheit zu kontaktieren."

            If ulv_files.Items.Count > 0 Then

                Dim item As Infragistics.Win.UltraWinListView.UltraListViewItem

                For Each item In ulv_files.Items
                    ' The item's Value holds the full path added by the file picker, and a missing
                    ' or unreadable file throws here.
                    Dim attachment As New System.Net.Mail.Attachment(item.Value.ToString)
                    Mail.Attachments.Add(attachment)
                Next

            End If

            SmtpMail.Send(Mail)

            MessageBox.Show("Die E-Mails wurde versendet.", "E-Mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten." + ChrW(13) + ChrW(10) + ex.Message, "E-Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' This runs after success and after failure, releasing the attachments' file handles
            ' and the SMTP client.
            Mail.Attachments.Dispose()
            Mail.Dispose()
            SmtpMail.Dispose()
        End Try
    End Sub

    Private Sub upb_file_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_file.Click
        Try
            Dim _browse_dialog As New System.Windows.Forms.OpenFileDialog()
            Dim lv As New ListViewItem

            ' The picker opens in the folder passed to the constructor.
            _browse_dialog.InitialDirectory = pv_path

            If _browse_dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The chosen full path becomes the item's Value, and no duplicate check is made,
                ' so the same file can be listed and attached twice.
                Dim item As Infragistics.Win.UltraWinListView.UltraListViewItem = ulv_files.Items.Add(Nothing, _browse_dialog.FileName)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
