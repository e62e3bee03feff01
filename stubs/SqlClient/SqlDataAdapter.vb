' Stand-in for System.Data.SqlClient.SqlDataAdapter and SqlDataReader (Microsoft SQL Server).
' Both read from SQLite through Mono.Data.Sqlite; columns are typed by their declared SQL type
' (INT -> Integer, UNIQUEIDENTIFIER -> Guid, BIT -> Boolean, DATETIME -> Date, ...).
Namespace Global.System.Data.SqlClient
    Public Class SqlDataAdapter
        Implements IDisposable

        Public Property SelectCommand As SqlCommand

        Public Sub New(ByVal selectCommand As SqlCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlConnection)
            SelectCommand = New SqlCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return prf_fill(Function(da) da.Fill(dataTable))
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return prf_fill(Function(da) da.Fill(dataSet, srcTable))
        End Function

        ''' <summary>
        ''' As in SQL Server, a closed connection is opened for the fill and closed again.
        ''' </summary>
        Private Function prf_fill(ByVal fill As Func(Of Global.Mono.Data.Sqlite.SqliteDataAdapter, Integer)) As Integer
            Dim conn As SqlConnection = SelectCommand.Connection
            Dim was_closed As Boolean = conn IsNot Nothing AndAlso conn.State = ConnectionState.Closed
            Try
                If was_closed Then conn.Open()
                Using cmd As Global.Mono.Data.Sqlite.SqliteCommand = SelectCommand.prf_create_command()
                    Using da As New Global.Mono.Data.Sqlite.SqliteDataAdapter(cmd)
                        Return fill(da)
                    End Using
                End Using
            Finally
                If was_closed Then conn.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlDataReader
        Implements IDisposable

        Private ReadOnly _cmd As Global.Mono.Data.Sqlite.SqliteCommand
        Private ReadOnly _reader As Global.Mono.Data.Sqlite.SqliteDataReader

        Friend Sub New(ByVal cmd As Global.Mono.Data.Sqlite.SqliteCommand, ByVal reader As Global.Mono.Data.Sqlite.SqliteDataReader)
            _cmd = cmd
            _reader = reader
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        ''' <summary>
        ''' Disposing the reader here also disposes the SQLite command it came from, whereas the
        ''' public SqlDataReader only closes itself and leaves its SqlCommand to the caller.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _reader.Dispose()
            _cmd.Dispose()
        End Sub
    End Class
End Namespace
