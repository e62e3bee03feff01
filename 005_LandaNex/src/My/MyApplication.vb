Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Under Mono the icon threads of the tray (endless loops that resume after any error) keep
        ''' the process alive after the last form has closed; ending the process here ends them, as
        ''' Windows ends background threads with the program.
        ''' </summary>
        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            ' A tray icon still shown at this point stalls Mono's finalizer at exit.
            CType(MainForm, Start).nfi_TALNOTIX.Visible = False
            Environment.Exit(0)
        End Sub
    End Class
End Namespace
