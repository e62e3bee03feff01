' Edits the updater settings that live on the shared Start.cls_GPS.TALNOTIXUpdater object. Load
' copies version, activate and restart from that object into the controls. Saving writes them back
' and serializes the object, while cancelling closes without touching it. The help button only
' shows an explanatory message box. Every handler catches its own exceptions and reports them in a
' plain MessageBox, so no error escapes the form.
Imports GallaFen

Public Class frm_TALNOTIX_Updater
    Private Sub TALNOTIX_Updater_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            With Start.cls_GPS.TALNOTIXUpdater
                ' Reads only; nothing is written to the shared object until save, so edits made
                ' here are lost on cancel.
                ute_Version.Text = .version
                uce_Aktiviert.Value = .activate
                uce_Neustart.Value = .restart
            End With
        Catch ex As Exception
            ' If the settings object is missing or a value does not fit a control, the form still
            ' opens, with the remaining controls left unfilled.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub upb_Abbrechen_Click(sender As Object, e As EventArgs) Handles upb_Abbrechen.Click
        Try
            ' Closing discards the control values because Load never wrote them to the shared
            ' object.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the dialog values into the shared settings object first, then saves it to
    ''' TALNOTIX_updater.xml in the config folder. If saving throws, Close is skipped and the dialog
    ''' stays open, but the shared object already holds the new values.
    ''' </summary>
    Private Sub upb_Speichern_Click(sender As Object, e As EventArgs) Handles upb_Speichern.Click
        Try
            With Start.cls_GPS.TALNOTIXUpdater
                .version = ute_Version.Text
                ' CStr stores the checkbox value as text, so a Boolean value becomes "True" or
                ' "False" when serialized.
                .activate = CStr(uce_Aktiviert.Value)
                .restart = CStr(uce_Neustart.Value)
            End With
            ' The whole settings object is written, not just the three edited fields.
            GlobalFunctions.pusf_default_Serialisieren(IO.Path.Combine(Start.cls_GPS.User.dir_config, "TALNOTIX_updater.xml"), Start.cls_GPS.TALNOTIXUpdater)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub upb_help_Click(sender As Object, e As EventArgs) Handles upb_help.Click
        Try
            ' Using disposes the info object once Show returns.
            Using umbi_info = New Infragistics.Win.UltraMessageBox.UltraMessageBoxInfo
                With umbi_info
                    .Style = Infragistics.Win.UltraMessageBox.MessageBoxStyle.Standard
                    .Icon = MessageBoxIcon.Information
                    .Caption = "TALNOTIX.Service.NET - Updater"
                    ' The p and b tags are rendered as formatting by TextFormatted. The German
                    ' text explains the Aktiviert and Neustart options.
                    .TextFormatted = "<p><b>Aktiviert:</b></p>Ist der Updater aktiviert bedeutet dies, dass im Hintergrund und in gewissen Zeitabständen automatisiert auf neue Updates geprüft wird. 
                 Sollte der Update aktiviert sein, empfiehlt es sich, die Neustartfunktion ebenfalls zu aktivieren, welcher einen Neustart des Dienstes zu einem festgelegten Zeitpunkt automatisiert ausführt.

<p></p><p><b>Neustart:</b></p>
Die Neustartfunktion kann zum einen im Einklang mit der aktivierten Updaterfunktion für einen Neustart des TALNOTIX-Dienstes genutzt werden. Bitte beachten Sie hierbei, dass die Durchführung des Neustarts jedoch nicht nach der Aktualisierung eines Updates durchgeführt wird, sondern zu einem nächtlich festgelegten Zeitpunkt, um möglichst keine Unterbrechung während der Tagesaktivitäten zu verursachen. Zusätzlich kann/sollte die Neustartfunktion bei Instabilitäten Ihres Systems aktiviert sein (Speicheradaptierung), – wenn Sie beispielsweise nicht zugelassene Versionen (Betriebssystem 32 bit, ältere nicht gepatchte .NET-Versionen, inoffizielle Windows XP-Versionen etc.) verwenden. Generell darf der TALNOTIX-Dienst aus funktionstechnischen Gründen nur einmal auf einen dafür vorgesehenen Zentralserver installiert werden, welcher nach Möglichkeit den aktuell verfügbaren Betriebssystemstand aufweist."
                End With
                Infragistics.Win.UltraMessageBox.UltraMessageBoxManager.Show(umbi_info)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
