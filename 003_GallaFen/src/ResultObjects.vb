''' <summary>
''' Plain data holder for one result record, with properties grouped into identifier, address,
''' contact, coordinate, business-hour and grouping fields, and no logic of its own.
''' </summary>
Public Class ResultObjects
    Public Property geoobjectid As String
    Public Property name As String
    Public Property address1 As String
    Public Property address2 As String
    Public Property information As String
    Public Property type As String
    Public Property category As String
    Public Property description As String
    Public Property testingdate As String
    Public Property street As String
    Public Property housenumber As String
    Public Property code As String
    Public Property country As String
    Public Property city As String
    Public Property mobile As String
    Public Property email As String
    Public Property phone As String
    Public Property uniqueid As String
    ''' <summary>
    ''' Coordinates are kept as strings, as are the timestamp and date fields, so callers parse them
    ''' themselves.
    ''' </summary>
    Public Property lat As String
    Public Property lon As String
    ''' <summary>
    ''' distance, deviceid and nosync are the only Integer fields, and each reads 0 when never set.
    ''' </summary>
    Public Property distance As Integer
    Public Property ts As String
    Public Property deviceid As Integer
    Public Property deadline As String
    Public Property businesshourstart1 As String
    Public Property businesshourstop1 As String
    Public Property businesshourstart2 As String
    Public Property businesshourstop2 As String
    Public Property addressaddition As String
    Public Property icon As String
    Public Property points As String
    Public Property groups As String
    Public Property nosync As Integer
    Public Property extensions As String
End Class
