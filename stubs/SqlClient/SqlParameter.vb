' Stand-in for System.Data.SqlClient.SqlParameter and SqlParameterCollection (Microsoft SQL
' Server). Holds name, type and value; SqlCommand hands them on to SQLite (Mono.Data.Sqlite).
Namespace Global.System.Data.SqlClient
    Public Class SqlParameter
        Public Property ParameterName As String
        Public Property SqlDbType As SqlDbType = SqlDbType.NVarChar
        Public Property Value As Object

        ''' <summary>
        ''' Unlike the public SqlParameter, which infers SqlDbType from the value, this constructor
        ''' leaves the type at NVarChar.
        ''' </summary>
        Public Sub New(ByVal parameterName As String, ByVal value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal dbType As SqlDbType)
            Me.ParameterName = parameterName
            Me.SqlDbType = dbType
        End Sub
    End Class

    Public Class SqlParameterCollection
        Inherits Collections.Generic.List(Of SqlParameter)

        Public Overloads Function Add(ByVal parameterName As String, ByVal dbType As SqlDbType) As SqlParameter
            Dim p As New SqlParameter(parameterName, dbType)
            Add(p)
            Return p
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqlParameter
            Dim p As New SqlParameter(parameterName, value)
            Add(p)
            Return p
        End Function
    End Class
End Namespace
