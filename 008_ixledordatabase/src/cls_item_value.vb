''' <summary>
''' Carries one query column entry: a name (item), an optional table, a value, an operator (default
''' Equals), an ascending flag (default True) and a function flag. puss_value_add appends a new
''' entry to lst, copying the value only when it is not Nothing and setting Ascending only when
''' _ascending is True, so omitting _ascending leaves Ascending True. A Nothing lst fails on Add and
''' is rethrown.
''' </summary>
Public Class cls_item_value
    Public Enum Operator_Type
        [Equals]
        Greater_Than
        Less_Than
        [Is]
        Greater_Equals
        Less_Equals
        Not_Equal
        [Like]
    End Enum
    Public Property item As String
    Private _value As Object
    Public Property value() As Object
        Get
            Return Me._value
        End Get
        Set(value As Object)
            Me._value = value
        End Set
    End Property
    Public Property [Function] As Boolean = False
    Private _distinct As Boolean = False
    Public Property Ascending As Boolean = True
    Public Property Table As String
    Public Property [Operator] As Operator_Type = Operator_Type.Equals

    Public Shared Sub puss_value_add(ByRef lst As List(Of cls_item_value), _item As String, Optional _value As Object = Nothing, Optional _ascending As Boolean = False)
        Try
            Dim cls As New cls_item_value
            With cls
                .item = _item
                If Not _value Is Nothing Then .value = _value
                If _ascending Then .Ascending = _ascending
            End With
            lst.Add(cls)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
