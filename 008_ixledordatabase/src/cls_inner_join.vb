''' <summary>
''' Holds one join between two tables as two table names and the linking column in each; the
''' constructor sets all four.
''' </summary>
Public Class cls_inner_join
    Public Property Table_1 As String
    Public Property Table_2 As String
    Public Property Link_column_1 As String
    Public Property Link_column_2 As String

    Public Sub New(ByVal table_1 As String, ByVal table_2 As String, ByVal link_column_1 As String, ByVal link_column_2 As String)
        Me.Table_1 = table_1
        Me.Table_2 = table_2
        Me.Link_column_1 = link_column_1
        Me.Link_column_2 = link_column_2
    End Sub
End Class
