' Declares the client-side WCF contracts for a positions service: three data-contract enums that
' travel inside messages and one service contract with authenticate and submit-position
' operations. The enums hold no logic; DataContractSerializer maps each member by name under the
' contract name and XML namespace given in its attributes. The interface is the contract a
' ChannelFactory or ClientBase proxy implements, where each Action string selects the SOAP
' operation on the wire. Each operation has a synchronous and a Task-returning form that share one
' Action, so WCF treats each pair as a single operation and a caller may use either.
Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace AstrataPositions

    ''' <summary>
    ''' The Name and Namespace here must match the service schema exactly, or the value will not
    ''' bind. Because EnumMember sets no Value, each member is sent as its name text, so renaming a
    ''' member changes the wire format while renumbering it does not. A reply carrying a name not
    ''' listed here, for example a result code added only on the service side, makes deserialization
    ''' throw rather than fall back to Other = 99.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
   <System.Runtime.Serialization.DataContractAttribute(Name:="AuthenticationResults", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes")> _
    Public Enum AuthenticationResults As Integer

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Success = 0

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerUnknown = 1

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerLocked = 2

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        UserUnknown = 3

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        UserLocked = 4

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        InvalidPassword = 5

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        InvalidRequest = 6

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        InvalidAccessCode = 7

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        NotAllowed = 8

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Other = 99
    End Enum

    ''' <summary>
    ''' This enum sits under a different XML namespace from the other two, so the two namespace
    ''' strings must not be unified. Values are sparse, since MaybeDrive is 100 while the rest run 0
    ''' to 7, so code must not treat the integer range as continuous or use it as an array index.
    ''' [Event] is bracketed only because Event is a Visual Basic keyword; its wire name is still
    ''' Event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
   <System.Runtime.Serialization.DataContractAttribute(Name:="DriverActivity", [Namespace]:="http://schemas.datacontract.org/2004/07/FV.Enums.DriverHours")> _
    Public Enum DriverActivity As Integer

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        None = 0

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Drive = 1

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Work = 2

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Wait = 3

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Rest = 4

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        LongRest = 5

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        OffDuty = 6

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        [Event] = 7

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        MaybeDrive = 100
    End Enum

    ''' <summary>
    ''' Values run without gaps from 0 to 12 and are serialized by name. A new identifier kind
    ''' therefore needs a member whose name matches the service exactly. [Alias] is bracketed
    ''' because Alias is a Visual Basic keyword, and it is sent as Alias.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
   <System.Runtime.Serialization.DataContractAttribute(Name:="IdentifierType", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes")> _
    Public Enum IdentifierType As Integer

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Primary = 0

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        UnitId = 1

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        [Alias] = 2

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Name = 3

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        VIN = 4

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        DeviceMSISDN = 5

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        External = 6

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        GlobalLogin = 7

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        CID = 8

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        AccountNumber = 9

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SerialNumber = 10

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        TrailerNumber = 11

        '''<remarks/>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        VehicleTag = 12
    End Enum

    ''' <summary>
    ''' ConfigurationName is the key the endpoint's contract attribute in the application
    ''' configuration must use, so changing it breaks binding to configured endpoints.
    ''' Authenticate's Action sits under the Service path while SubmitPosition's sits under
    ''' PositionsService, and each must stay as written for the service to route the message.
    ''' SubmitPosition sends one Credentials object with an array of Position objects and gets back
    ''' an array of Response objects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
   <System.ServiceModel.ServiceContractAttribute([Namespace]:="QESE.QFV.QAP", ConfigurationName:="AstrataPositions.PositionsService")> _
    Public Interface PositionsService

        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="QESE.QFV.QAP/Service/Authenticate", ReplyAction:="QESE.QFV.QAP/Service/AuthenticateResponse")> _
        Function Authenticate(ByVal request As GallaFen.AstrataPositions.AuthenticationRequest) As GallaFen.AstrataPositions.AuthenticationResult

        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="QESE.QFV.QAP/Service/Authenticate", ReplyAction:="QESE.QFV.QAP/Service/AuthenticateResponse")> _
        Function AuthenticateAsync(ByVal request As GallaFen.AstrataPositions.AuthenticationRequest) As System.Threading.Tasks.Task(Of GallaFen.AstrataPositions.AuthenticationResult)

        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="QESE.QFV.QAP/PositionsService/SubmitPosition", ReplyAction:="QESE.QFV.QAP/PositionsService/SubmitPositionResponse")> _
        Function SubmitPosition(ByVal credentials As GallaFen.AstrataPositions.Credentials, ByVal positions() As GallaFen.AstrataPositions.Position) As GallaFen.AstrataPositions.Response()

        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="QESE.QFV.QAP/PositionsService/SubmitPosition", ReplyAction:="QESE.QFV.QAP/PositionsService/SubmitPositionResponse")> _
        Function SubmitPositionAsync(ByVal credentials As GallaFen.AstrataPositions.Credentials, ByVal positions() As GallaFen.AstrataPositions.Position) As System.Threading.Tasks.Task(Of GallaFen.AstrataPositions.Response())
    End Interface


End Namespace
