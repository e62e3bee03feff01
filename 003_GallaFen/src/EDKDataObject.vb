' Holds the fields that prs_EDK fills and serializes to JSON for each .edk file it posts.
Partial Class TALNOTIX
    Public Class EDKDataObject
        Public Property user As Integer
        Public Property password As String
        Public Property mac As String
        Public Property timestamp As String
        Public Property source As Integer
    End Class
End Class
