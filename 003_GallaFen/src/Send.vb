''' <summary>
''' Flat request record with one public field per parameter name. Callers set the fields they need,
''' and the rest stay Nothing. Serializable lets the record be stored or passed as a whole.
''' </summary>
<Serializable()> _
Public Class Send


    ''' <summary>
    ''' The brackets escape VB keywords, so module, to and return keep exactly these names as
    ''' fields.
    ''' </summary>
    Public [module] As String
    Public action As String
    Public mode As String
    Public user As String
    Public pwd As String
    Public password As String
    Public deviceid As String
    Public data As String
    Public data64 As String
    Public product As String
    Public catid As String
    Public nozlib As String
    Public nameonly As String
    Public ts As String
    Public fmsfield As String
    Public fields As String
    Public format As String
    Public uniqueid As String
    Public gpxpackage As String
    Public duetime As String
    Public jobid As String
    Public from As String
    Public [to] As String
    Public device As String
    Public jobstatusid As String
    Public maxcount As String
    Public newonly As String
    Public messageid As String
    Public serv As String
    Public isread As String
    Public dataid As String
    Public remoteid As String
    Public count As String
    Public name As String
    Public code As String
    Public city As String
    Public street As String
    Public housenumber As String
    Public description As String
    Public reminder As String
    Public drivernr As String
    Public type As String
    Public geoobjectid As String
    ''' <summary>
    ''' return and anzahl are Integer and default to 0; gpsResult is Object and can hold a value of
    ''' any type.
    ''' </summary>
    Public [return] As Integer
    Public reason As String
    Public anzahl As Integer
    Public template As String
    Public job1 As String
    Public lat As String
    Public lon As String
    Public gpx As String
    Public pos As String
    Public speed As String
    Public direction As String
    Public gpsResult As Object

End Class
