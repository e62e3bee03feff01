' The part of the namespace ixledor.global (a larger program's configuration and variables) that this
' library reads: the form and object-position records, the signed-in user and client, the shared
' database and the ribbon configuration records.
Namespace Global.ixledor.global
    Public Class system_config
        ''' <summary>Signed-in user: ids of user and client, language of the captions.</summary>
        Public Shared pcls_credentials As New cls_credentials
        ''' <summary>The client; Nothing until one is loaded. style_path/style_name name the grid preset file.</summary>
        Public Shared pcls_client As cls_client

        Public Class cls_credentials
            Public Property id_user As Guid
            Public Property id_client As Guid
            Public Property language As String = "Deutsch"
        End Class

        Public Class cls_client
            Public Property style_path As String
            Public Property style_name As String
            Public Property language As String = "Deutsch"
        End Class

        Public Class cls_forms
            Public Property formname As String
        End Class

        ''' <summary>A row of tbl_sys_user_settings_objects.</summary>
        Public Class ObjectPosition
            Public Property Form As String
            Public Property [Object] As String
            Public Property Art As String
            Public Property X As Integer
            Public Property Y As Integer
        End Class

        ''' <summary>One ribbon tab, group or tool (Type "tab", "group" or "tool").</summary>
        Public Class cls_toolbarsmanager_configuration
            Public Property Id As Integer
            Public Property Id_tab As Integer
            Public Property Id_group As Integer
            Public Property Type As String
            Public Property Key As String
            Public Property Caption As String
            Public Property Visible As Boolean = True
            Public Property Size As Integer
            Public Property Image_large As Byte()
            Public Property Image_small As Byte()
        End Class
    End Class

    Public Class variables
        ''' <summary>The program's database (008).</summary>
        Public Shared cls_database_global As ixledor.database.Database_Mssql
    End Class
End Namespace
