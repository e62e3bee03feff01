''' <summary>
''' Serializable container for an ordered list of rules, each holding a sequence number, start text,
''' end text and an ignore flag.
''' </summary>
<Serializable()> Public Class FileEnable
    Property lst_FileEnablePosition As List(Of structure_FileEnablePosition) = New List(Of structure_FileEnablePosition)

    <Serializable()> Public Class structure_FileEnablePosition
        Property Sequence As Integer
        Property Starts_with As String
        Property Ends_with As String
        Property Ignore As Boolean
    End Class
End Class
