''' <summary>
''' Converts DBNull.Value to Nothing and Nothing to DBNull.Value, as two inverse helpers. The type
''' check accepts every Nullable(Of T) whatever T is, byte arrays, TimeSpan, and any type whose Name
''' matches a DbType member name, ignoring case. For example, Integer has the Name Int32, which
''' matches DbType.Int32, so it passes, while List(Of String) has the Name List`1 and fails. The
''' change-state check returns True as soon as it reaches an item whose puf_getChangestate is true,
''' and returns False for an empty sequence.
''' </summary>
Public Class Global_Functions
    Public Shared Function pusf_check_DBNULL(ByVal obj As Object) As Object
        Try
            If obj Is DBNull.Value Then
                Return Nothing
            Else
                Return obj
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function pusf_check_Nothing(ByVal obj As Object) As Object
        Try
            If obj Is Nothing Then
                Return DBNull.Value
            Else
                Return obj
            End If
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

    Public Shared Function pusf_check_valid_dbtyp(t As Type) As Boolean
        Try
            ' check nullable generic
            Dim inner_type As Type = Nullable.GetUnderlyingType(t)
            If inner_type IsNot Nothing Then
                Return True
            End If
            ' check byte array
            Dim u As Byte() = New Byte(0) {}
            If t Is u.GetType Then
                Return True
            End If
            ' check timespan
            If t Is (New TimeSpan).GetType Then
                Return True
            End If

            ' check default types
            Dim tmp_type As DbType
            If [Enum].TryParse(t.Name, True, tmp_type) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function pusf_Get_ChangeState(ByVal lst As IEnumerable(Of cls_functions)) As Boolean
        Try
            For Each itm In lst
                If itm.puf_getChangestate Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
