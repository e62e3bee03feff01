Namespace My

    ' Start des Programms: das Formular des manuellen Updates.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WeltaRen.My.Forms.frm_TALNOTIX_Update_manuell
        End Sub
    End Class
End Namespace
