' Stand-in for System.Data.SqlClient.SqlConnection (Microsoft SQL Server). It opens a SQLite
' database file through Mono.Data.Sqlite instead of a server. The connection string names that
' file: "Data Source=/pfad/datei.db" (also "Server=") or just the path; the file is created on Open.
' Compiled as source into every project that uses SqlClient, so it shadows System.Data's type.
Namespace Global.System.Data.SqlClient
    Public Class SqlConnection
        Implements IDisposable

        Private _inner As Global.Mono.Data.Sqlite.SqliteConnection
        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If _inner Is Nothing Then Return ConnectionState.Closed
                Return _inner.State
            End Get
        End Property

        ''' <summary>
        ''' The open SQLite connection that SqlCommand runs on.
        ''' </summary>
        Friend ReadOnly Property Inner As Global.Mono.Data.Sqlite.SqliteConnection
            Get
                Return _inner
            End Get
        End Property

        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("Die Verbindung ist bereits geöffnet.")
            If _inner Is Nothing Then _inner = New Global.Mono.Data.Sqlite.SqliteConnection(prf_sqlite_connection_string(ConnectionString))
            _inner.Open()
        End Sub

        Public Sub Close()
            If _inner IsNot Nothing Then _inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _inner IsNot Nothing Then _inner.Dispose()
            _inner = Nothing
        End Sub

        ''' <summary>
        ''' GUIDs are stored as text (BinaryGUID=False), so GUID literals in SQL text match them.
        ''' </summary>
        Private Shared Function prf_sqlite_connection_string(ByVal conn_str As String) As String
            If String.IsNullOrWhiteSpace(conn_str) Then Throw New InvalidOperationException("Die Verbindungszeichenfolge nennt keine Datenbankdatei.")
            Dim file As String = conn_str.Trim()
            If file.Contains("=") Then
                Dim parts As New Common.DbConnectionStringBuilder With {.ConnectionString = conn_str}
                file = Nothing
                For Each key As String In {"Data Source", "DataSource", "Server"}
                    If parts.ContainsKey(key) Then file = CStr(parts(key))
                Next
                If String.IsNullOrWhiteSpace(file) Then Throw New InvalidOperationException("Die Verbindungszeichenfolge nennt keine Datenbankdatei (Data Source).")
            End If
            Dim b As New Common.DbConnectionStringBuilder
            b("Data Source") = file
            b("Version") = "3"
            b("BinaryGUID") = "False"
            Return b.ConnectionString
        End Function
    End Class
End Namespace
