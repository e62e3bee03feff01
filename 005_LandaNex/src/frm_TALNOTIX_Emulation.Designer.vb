Partial Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Erforderliche Designervariable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Verwendete Ressourcen bereinigen.
    ''' </summary>
    ''' <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

        Finally
            MyBase.Dispose(disposing)

        End Try
    End Sub

End Class
