''' <summary>
''' Test records: a vehicle (GUID key) and a trip (IDENTITY key) that refers to a vehicle.
''' </summary>
Public Class cls_fahrzeug
    Inherits cls_functions
    Public Property id As Guid
    Public Property Name As String
    Public Property km As Integer
    Public Property aktiv As Boolean
End Class

Public Class cls_fahrt
    Inherits cls_functions
    Public Property nr As Integer
    Public Property id_fahrzeug As Guid
    Public Property ziel As String
End Class

Public Class cls_fahrt_ansicht
    Public Property Name As String
    Public Property ziel As String
End Class
