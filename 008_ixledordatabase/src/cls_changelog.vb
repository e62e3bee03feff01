''' <summary>
''' Holds a change record's three Guid ids, a table name, an integer action code, and a timestamp
''' that defaults to the local time at creation.
''' </summary>
Public Class cls_changelog

    Public Property Id As Guid
    Public Property Id_data As Guid
    Public Property Id_user As Guid
    Public Property Table As String
    Public Property Action As Integer
    Public Property Timestamp As Date = Date.Now

End Class
