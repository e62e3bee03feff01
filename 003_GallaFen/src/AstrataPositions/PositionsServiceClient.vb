Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace AstrataPositions

    ''' <summary>
    ''' Reply to one submitted position: Status 0 means accepted, otherwise Message tells why not.
    ''' </summary>
    <DataContract(Name:="Response", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"), Serializable()>
    Public Class Response
        <DataMember()> Public Property Status As Integer
        <DataMember()> Public Property Message As String
    End Class

    ''' <summary>
    ''' Direction of a QapMessage.
    ''' </summary>
    <DataContract(Name:="MsgClass", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Enum MsgClass As Integer
        <EnumMember()> ToVehicle = 0
        <EnumMember()> FromVehicle = 1
    End Enum

    ''' <summary>
    ''' One named value of an EventBase.
    ''' </summary>
    <DataContract(Name:="EventBaseFieldType", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"), Serializable()>
    Public Class EventBaseFieldType
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Value As String
    End Class

    ''' <summary>
    ''' Trailer status sent by Novacom devices; its fields are those of TrailerStatusBase.
    ''' </summary>
    <DataContract(Name:="NovacomTrailerStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"), Serializable()>
    Public Class NovacomTrailerStatus
        Inherits TrailerStatusBase
    End Class

    ''' <summary>
    ''' WCF client of PositionsService; the endpoint comes from the application's .config by its name.
    ''' </summary>
    Partial Public Class PositionsServiceClient
        Inherits ClientBase(Of PositionsService)
        Implements PositionsService

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Function Authenticate(ByVal request As AuthenticationRequest) As AuthenticationResult Implements PositionsService.Authenticate
            Return Channel.Authenticate(request)
        End Function

        Public Function AuthenticateAsync(ByVal request As AuthenticationRequest) As System.Threading.Tasks.Task(Of AuthenticationResult) Implements PositionsService.AuthenticateAsync
            Return Channel.AuthenticateAsync(request)
        End Function

        Public Function SubmitPosition(ByVal credentials As Credentials, ByVal positions() As Position) As Response() Implements PositionsService.SubmitPosition
            Return Channel.SubmitPosition(credentials, positions)
        End Function

        Public Function SubmitPositionAsync(ByVal credentials As Credentials, ByVal positions() As Position) As System.Threading.Tasks.Task(Of Response()) Implements PositionsService.SubmitPositionAsync
            Return Channel.SubmitPositionAsync(credentials, positions)
        End Function
    End Class

End Namespace
