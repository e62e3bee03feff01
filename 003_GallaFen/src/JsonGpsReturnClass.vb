' Turns JSON replies from the tracking gateway into typed objects. A generic helper runs a JSON
' string through DataContractJsonSerializer, using the runtime type of a sample object it is
' given. The nested DataContract classes under JSON_Return describe the reply shapes that can be
' read this way. Only properties marked DataMember are filled, and JSON keys must match their
' names exactly. Keys with no matching property are skipped, and members with no key keep their
' default. Status change entries carry two unserialised fields, and callers must set these before
' sorting a list of entries by time.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

Public Class JsonGpsReturnClass
    ''' <summary>
    ''' The contract comes from objekt.GetType rather than from T, so objekt must be a non-Nothing
    ''' instance; it only selects the type and is never filled itself. A Nothing objekt, malformed
    ''' JSON or a result that won't convert to T all end in the Catch, and the caller receives
    ''' Nothing.
    ''' </summary>
    Public Shared Function pusf_JSONDeserialisieren(Of T)(ByVal jsonString As String, ByVal objekt As T) As T
        Dim stream1 As MemoryStream = Nothing

        Try
            Dim objekttyp As Type = objekt.GetType
            Dim ser As New DataContractJsonSerializer(objekttyp)
            ' The gateway reply was decoded with Encoding.Default (prsf_GetData), so the same
            ' encoding gives back the bytes as the gateway sent them.
            stream1 = New MemoryStream(System.Text.Encoding.Default.GetBytes(jsonString))
            ' ReadObject returns Object and the assignment converts it to T inside the Try, so a
            ' type mismatch is also swallowed by the Catch.
            Dim obj As T = ser.ReadObject(stream1)

            Return obj

        Catch ex As Exception

            ' For a value type T this yields its default, for example 0 for Integer, not a null.
            Return Nothing
        Finally
            ' Finally runs after either Return, so the stream is released whether parsing
            ' succeeded or failed.
            If Not stream1 Is Nothing Then stream1.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Root contract for a status change reply: a return flag kept as a string plus a list of
    ''' entries. The other reply shapes are declared inside it.
    ''' </summary>
    <DataContract> Class JSON_Return
        '{"return":"1","statuschanges":[{"name":"SKTR-Before","desc":"SKTR-Before","cmt":"15.05.24 09:43 SKTR-Before","time":"2024-05-15 09:43:16","timeoffset":"0","jobid":"11898841","country":"DE","code":"","city":"","street":"","deviceid":"","lat":"","lon":"","extensions":{"jobstatusid":"2183608339","read":"1","pos":"2","StationID":"692","TourID":"80","jobid":"11898841","Typ":"1"}}]}

        <DataMember> Public Property [return] As String
        ''' <summary>
        ''' One status change; the JSON keys map one to one onto the DataMember properties below,
        ''' all kept as raw strings.
        ''' </summary>
        <DataContract> Public Class cls_statuschanges
            Implements IComparable(Of cls_statuschanges)

            <DataMember> Public Property name As String
            <DataMember> Public Property desc As String
            <DataMember> Public Property cmt As String
            <DataMember> Public Property time As String
            <DataMember> Public Property timeoffset As String
            <DataMember> Public Property jobid As String
            <DataMember> Public Property country As String
            <DataMember> Public Property code As String
            <DataMember> Public Property city As String
            <DataMember> Public Property street As String
            <DataMember> Public Property deviceid As String
            <DataMember> Public Property lat As String
            <DataMember> Public Property lon As String
            ''' <summary>
            ''' Nested object; a reply without the extensions key leaves this Nothing, so check it
            ''' before reading its fields.
            ''' </summary>
            <DataMember> Public Property extensions As cls_Extensions
            ''' <summary>
            ''' Each key that a given reply lacks stays Nothing, so callers cannot assume any of
            ''' these is set.
            ''' </summary>
            <DataContract> Public Class cls_Extensions
                <DataMember> Public Property jobstatusid As String
                <DataMember> Public Property read As String
                <DataMember> Public Property pos As String
                <DataMember> Public Property StationID As String
                <DataMember> Public Property TourID As String
                <DataMember> Public Property jobid As String
                <DataMember> Public Property Typ As String
                <DataMember> Public Property firstName As String
                <DataMember> Public Property lastName As String
                <DataMember> Public Property type As String
                <DataMember> Public Property data As String
            End Class
            ''' <summary>
            ''' Neither tourID nor datetime has DataMember, so deserialisation leaves them at
            ''' Nothing and Date.MinValue; set datetime before sorting, or every entry compares
            ''' equal.
            ''' </summary>
            Public Property tourID As String
            Public Property datetime As Date

            ''' <summary>
            ''' Orders entries by datetime ascending, which is what List.Sort uses; other must not
            ''' be Nothing, or the call throws.
            ''' </summary>
            Public Function CompareTo(ByVal other As cls_statuschanges) As Integer Implements IComparable(Of cls_statuschanges).CompareTo
                Return datetime.CompareTo(other.datetime)
            End Function
        End Class
        ''' <summary>
        ''' The serializer builds objects without running constructors or initialisers, so a reply
        ''' lacking statuschanges leaves this Nothing rather than an empty list.
        ''' </summary>
        <DataMember> Public Property statuschanges As New List(Of cls_statuschanges)

        ''' <summary>
        ''' Job summary fields; create, change and due stay unparsed strings, so any conversion to
        ''' numbers or dates is up to the caller.
        ''' </summary>
        <DataContract> Public Class Data
            <DataMember> Public Property jobid As String
            <DataMember> Public Property id As String
            <DataMember> Public Property istemplate As String
            <DataMember> Public Property deviceid As String
            <DataMember> Public Property uniqueid As String
            <DataMember> Public Property name As String
            <DataMember> Public Property service As String
            <DataMember> Public Property mode As String
            <DataMember> Public Property status As String
            <DataMember> Public Property statuslbl As String
            <DataMember> Public Property create As String
            <DataMember> Public Property change As String
            <DataMember> Public Property due As String

        End Class

        ''' <summary>
        ''' Maps the keys of the job object, with every value kept as the raw string the gateway
        ''' sent.
        ''' </summary>
        <DataContract> Class JSON_Return_Tour
            '{"result":{"job":{"jobid":"11705766","uniqueid":"","name":"","description":"","templateid":"720025","template":"","deviceid":"689","mode":"0","type":"3","status":"4","statuslbl":"Terminated","statusmsg":"SKTR Before","gpx":"","start":"0","scheduledstart":"0","create":"1668677958","change":"1689153873","complete":"1684423620","geofencing":"0","geosms":"","geoemail":"","due":"0","reminder":"10","email":"0","sms":"0","jobuid":""}}}

            <DataMember> Public Property jobid As String
            <DataMember> Public Property uniqueid As String
            <DataMember> Public Property name As String
            <DataMember> Public Property description As String
            <DataMember> Public Property templateid As String
            <DataMember> Public Property template As String
            <DataMember> Public Property deviceid As String
            <DataMember> Public Property mode As String
            <DataMember> Public Property type As String
            <DataMember> Public Property status As String
            <DataMember> Public Property statuslbl As String
            <DataMember> Public Property statusmsg As String
            <DataMember> Public Property gpx As String
            <DataMember> Public Property start As String
            <DataMember> Public Property scheduledstart As String
            <DataMember> Public Property create As String
            <DataMember> Public Property change As String
            <DataMember> Public Property complete As String
            <DataMember> Public Property geofencing As String
            <DataMember> Public Property geosms As String
            <DataMember> Public Property geoemail As String
            <DataMember> Public Property due As String
            <DataMember> Public Property reminder As String
            <DataMember> Public Property email As String
            <DataMember> Public Property sms As String
            <DataMember> Public Property jobuid As String

        End Class

        ''' <summary>
        ''' Reply to an extension request: the return flag string plus one Extensions object.
        ''' </summary>
        <DataContract> Class JSON_Extension
            '{"return":"1","extensions":{"jobstatusid":"1842946434","read":"1","pos":"1","StationID":"692","TourID":"50","jobid":"11897048","ReferenzId":""}}
            <DataMember> Public Property [return] As String
            <DataMember> Public Property extensions As Extensions
        End Class

        ''' <summary>
        ''' Unlike cls_Extensions, this shape has ReferenzId and none of the firstName, lastName,
        ''' type or data fields.
        ''' </summary>
        <DataContract> Class Extensions
            <DataMember> Public Property jobstatusid As String
            <DataMember> Public Property read As String
            <DataMember> Public Property pos As String
            <DataMember> Public Property StationID As String
            <DataMember> Public Property TourID As String
            <DataMember> Public Property jobid As String
            <DataMember> Public Property ReferenzId As String
        End Class

        ''' <summary>
        ''' Only engine_speed is declared, so the serializer skips every other key in the reply,
        ''' axle loads included.
        ''' </summary>
        <DataContract> Class FMS
            '{"return":"1","fms":{"alert_fmschanged":"1","alert_speed":"0","alert_speeding":"250","alert_registration":"0","protocol":"2","engine_speed":"10192","gas_pedal_position":"16","axle_load_sum":"167.825","axle_load1":"10.25","axle_load2":"8.5","axle_load3":"60","axle_load4":"0","axle_load5":"33.5","axle_load6":"56.5","axle_load7":"0","axle_load8":"0","axle_load9":0,"axle_load10":0,"chassis_prev_axle_load_sum":"0","trailer_prev_axle_load_sum":"0","pto_engaged":"0"}}
            <DataMember> Public Property engine_speed As String
        End Class

        ''' <summary>
        ''' Count and remaining stay strings, while the per-day rows are parsed into typed entries.
        ''' </summary>
        <DataContract> Class Timesheet
            '{"return":"1","result":{"count":"24","remaining":"83","details":[{"work":"14","drive":"2","rest":"847","pause":"0","date":"17.11.2023"}
            <DataMember> Public Property count As String
            <DataMember> Public Property remaining As String

            ''' <summary>
            ''' Name maps the JSON key details onto this differently named property.
            ''' </summary>
            <DataMember(Name:="details")> Public Property TimesheetDetail As New List(Of TimesheetDetail)
        End Class

        <DataContract> Public Class TimesheetDetail
            '{"work":"14","drive":"2","rest":"847","pause":"0","date":"17.11.2023"}
            <DataMember(Name:="work")> Public Property Work As Integer
            <DataMember(Name:="drive")> Public Property Drive As Integer
            <DataMember(Name:="rest")> Public Property Rest As Integer
            <DataMember(Name:="pause")> Public Property Pause As Integer
            ''' <summary>
            ''' Date is bracketed because it is a type keyword; the value stays text and is not
            ''' parsed into a Date.
            ''' </summary>
            <DataMember(Name:="date")> Public Property [Date] As String

        End Class

        ''' <summary>
        ''' Result is read as an array of Geoobject entries.
        ''' </summary>
        <DataContract> Class Rootobject
            '{"return":"1","result":[{"geoobjectid":"126722","index":1,"description":"","symbol":"0","entry":"0","exit":"0","timeoffset":"0.2","number":2}]}

            <DataMember> Public Property result As New List(Of Geoobject)

        End Class

        ''' <summary>
        ''' Each entry keeps only geoobjectid; the serializer drops index, description and the other
        ''' keys.
        ''' </summary>
        <DataContract> Class Geoobject
            <DataMember> Public Property geoobjectid As String

        End Class
    End Class

End Class
