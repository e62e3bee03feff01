' Stand-in for System.Data.SqlClient.SqlCommand (Microsoft SQL Server). Runs the command on the
' SQLite file of its SqlConnection through Mono.Data.Sqlite, after TSql.puf_translate has turned
' the T-SQL into SQLite's dialect. Like SQL Server it needs an open connection.
Namespace Global.System.Data.SqlClient
    Public Class SqlCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As SqlConnection
        Public ReadOnly Property Parameters As New SqlParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As Global.Mono.Data.Sqlite.SqliteCommand = prf_create_command()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As Global.Mono.Data.Sqlite.SqliteCommand = prf_create_command()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Dim cmd As Global.Mono.Data.Sqlite.SqliteCommand = prf_create_command()
            Return New SqlDataReader(cmd, cmd.ExecuteReader())
        End Function

        ''' <summary>
        ''' Builds the SQLite command: translated text, the parameters with Nothing sent as NULL.
        ''' </summary>
        Friend Function prf_create_command() As Global.Mono.Data.Sqlite.SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("Der Befehl braucht eine geöffnete Verbindung.")
            End If
            Dim cmd As New Global.Mono.Data.Sqlite.SqliteCommand(TSql.puf_translate(CommandText), Connection.Inner)
            For Each p As SqlParameter In Parameters
                cmd.Parameters.Add(New Global.Mono.Data.Sqlite.SqliteParameter(p.ParameterName, If(p.Value, DBNull.Value)))
            Next
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
