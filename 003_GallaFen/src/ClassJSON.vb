' Defines data classes shaped like a GPX route document, a file-list entry type for JSON data
' contracts, and a holder that parses a status string. gpx nests author, rte and extensions, and
' all three are created when gpx is constructed, so a new gpx already has non-null children to
' fill in. rte carries a list of rtept, and each rtept has its own extensions block. Result is
' used by calling SetResult after result has been assigned.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Public Class GpxPackage
    <Serializable()>
    Public Class gpx
        ' Root element
        Public Property name As String = "50006"
        Public Property desc As String = "JOB"
        Public Property author As New author()
        Public Property copyright As String = "Example Telematik GmbH"
        Public Property rte As New rte()
        Public Property duetime As String
        Public Property extensions As New extensions()
    End Class
End Class

<Serializable()>
Public Class author
    Public Property name As String = "Example Telematik GmbH"
    Public Property email As String = "support@telematik.example"
    Public Property link As String = "www.telematik.example"
End Class

<Serializable()>
Public Class rte
    ' Route element with route points
    Public Property name As String
    Public Property cmt As String
    Public Property src As String
    Public Property number As String
    Public Property type As String
    ''' <summary>
    ''' XmlElement on the list makes XmlSerializer write each point as a sibling rtept element
    ''' directly under rte, with no wrapping list element.
    ''' </summary>
    <XmlElement(Type:=GetType(rtept))>
    Public Property rtept As New List(Of rtept)
End Class

<Serializable()>
Public Class rtept
    ' Route point element with latitude, longitude and description
    <XmlAttribute>
    Public Property lat As String
    <XmlAttribute>
    Public Property lon As String
    Public Property description As String
    Public Property extensions As New extensions
    Public type As String
End Class

<Serializable()>
Public Class extensions
    Public Property number As String
    Public Property nummer As String
    Public Property country As String
    Public Property city As String
    Public Property street As String
    Public Property code As String
    Public Property houseNumber As String
    Public Property label As String
    Public Property uniqueid As String
    Public Property reminder As String = Nothing
    Public Property duetime As String
    Public Property SendposId As String
    Public Property TourID As String
    Public Property StationID As String
    Public Property ladestationid As String
    Public Property entladestationid As String
    Public Property kundenauftragsnummer As String
    Public Property description As String
    Public Property gewicht As String
    Public Property volumen As String
    Public Property lademeter As String
    Public Property stellplaetze As String
    Public Property ladeinfo As String
    Public Property lieferinfo As String
    Public Property DeviceID As String
    Public Property pos As String
    Public Property typ As String
    Public Property amount As String
    Public Property unitType As String
    Public Property due As String
    Public Property infotext As String
    Public Property type As String
End Class





''' <summary>
''' Under a DataContract serializer, only members marked DataMember are read or written, and every
''' value is kept as text.
''' </summary>
<DataContract>
Public Class JSON_Return_Filelist
    <DataMember>
    Public Property id As String '':	'1',
    <DataMember>
    Public Property deviceid As String '': '00100001',
    <DataMember>
    Public Property refid As String '':	'',
    <DataMember>
    Public Property filename As String '':	'32M_2022011320060204',
    <DataMember>
    Public Property inout As String '':	'2',
    <DataMember>
    Public Property data As String '2022010820060202',
    <DataMember>
    Public Property writetime As String '': '2022-01-09-14.35.49.972000',
    <DataMember>
    Public Property read As String '': '0',
    <DataMember>
    Public Property readtime As String '': 'None',
    <DataMember>
    Public Property service As String '': 'pass',
    <DataMember>
    Public Property uniqueid As String '': '8f8352ff-4b27-4907-8cd1-d2f95c538691',
    <DataMember>
    Public Property filesize As String '': '0'

End Class

Public Class Result
    Public Property [return] As Integer
    Public Property anzahl As Integer
    Public Property reason As String
    Public Property result As String
    ''' <summary>
    ''' Reads a text of the form "return:=1;anzahl:=5". Splitting on ";" gives "return:=1" and
    ''' "anzahl:=5". Each part has ":=" turned into ";" and is split again, so t becomes
    ''' {"return","1"}.
    ''' </summary>
    Public Sub SetResult()
        Try
            Dim s() As String = result.Split(";")
            Dim t() As String = s(0).Replace(":=", ";").Split(";")
            ' The key is matched without regard to case; if it does not match, return keeps its
            ' earlier value.
            If t(0).ToLower = "return" Then
                Try
                    ' The text is converted to Integer implicitly. A value that is not numeric, or
                    ' a missing value after the key, throws and falls back to 0.
                    [return] = t(1)
                Catch ex As Exception
                    [return] = 0
                End Try
            End If
            ' anzahl is taken only from the second segment, so the order of the two parts matters.
            ' A result with no ";" fails here and the error reaches the caller.
            t = s(1).Replace(":=", ";").Split(";")
            If t(0).ToLower = "anzahl" Then
                Try
                    anzahl = t(1)
                Catch ex As Exception
                    anzahl = 0
                End Try
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
