' Data contracts exchanged with a service through the data-contract serializer: an authentication
' request and its result, a set of credentials, a position type, and a general request envelope.
' Each class keeps its values in private backing fields behind public properties. Each setter
' stores a new value and raises PropertyChanged only when the value differs from the stored one,
' so bound views refresh only on real changes. Each class carries ExtensionData so that elements
' the serializer does not recognise survive a read-then-write round trip. The classes share no
' state and need no call order; any property can be set at any time, and serialization reads
' whatever the fields hold at that moment.
Imports System.ComponentModel

Namespace AstrataPositions
    ''' <summary>
    ''' The contract Name and Namespace, not the class name, decide the element names on the wire,
    ''' so renaming the class is harmless but editing either string breaks matching with the peer.
    ''' Serializable opens a second path through formatter-based serializers, which read the private
    ''' fields directly, and DebuggerStepThrough makes the debugger skip over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="AuthenticationRequest", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),
     System.Serializable(), System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class AuthenticationRequest
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' NonSerialized keeps this field out of the formatter path only; the data-contract
        ''' serializer reaches it through the ExtensionData property instead, so unknown elements
        ''' are preserved on that path alone.
        ''' </summary>
        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        ''' <summary>
        ''' OptionalField on every field of this class lets a formatter-based reader accept a stream
        ''' that lacks the field and leave it at its default, instead of failing the whole object.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BrowserField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CIDField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ClientAddressField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CustomerNameField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private IsPasswordHashedField As Boolean
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private PasswordField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private RequireTPIPermissionField As Boolean
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private RequireUIPermissionField As Boolean
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private SessionIdField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private UserNameField As String

        ''' <summary>
        ''' On read, the serializer stores unrecognised elements here, and on write it emits them
        ''' again, so a newer peer's extra members are passed back unchanged. Browsable(False) hides
        ''' it from property grids. Unlike the other setters, this one raises no PropertyChanged.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(False)>
        Public Property ExtensionData As Runtime.Serialization.ExtensionDataObject Implements Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' With EmitDefaultValue False, a Browser that is Nothing is left out of the output
        ''' entirely rather than written as an empty element, so the receiver sees it as absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property Browser As String
            Get
                Return Me.BrowserField
            End Get
            Set(value As String)
                ' String setters compare references, not text: assigning the very same instance,
                ' or Nothing over Nothing, raises nothing, but assigning a different instance
                ' holding equal text still counts as a change and raises the event.
                If (Object.ReferenceEquals(Me.BrowserField, value) <> True) Then
                    Me.BrowserField = value
                    Me.RaisePropertyChanged("Browser")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CID As Integer
            Get
                Return Me.CIDField
            End Get
            Set(value As Integer)
                ' Value-type setters compare by value, so setting 5 over 5 is silent. Because CID
                ' is marked EmitDefaultValue False, a CID of 0 is never written, and the receiver
                ' cannot tell 0 from a missing CID.
                If (Me.CIDField.Equals(value) <> True) Then
                    Me.CIDField = value
                    Me.RaisePropertyChanged("CID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property ClientAddress As String
            Get
                Return Me.ClientAddressField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.ClientAddressField, value) <> True) Then
                    Me.ClientAddressField = value
                    Me.RaisePropertyChanged("ClientAddress")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CustomerName As String
            Get
                Return Me.CustomerNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.CustomerNameField, value) <> True) Then
                    Me.CustomerNameField = value
                    Me.RaisePropertyChanged("CustomerName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' A False value is omitted from the output, so a receiver reading the element's absence
        ''' gets False either way; only True is ever sent explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property IsPasswordHashed As Boolean
            Get
                Return Me.IsPasswordHashedField
            End Get
            Set(value As Boolean)
                If (Me.IsPasswordHashedField.Equals(value) <> True) Then
                    Me.IsPasswordHashedField = value
                    Me.RaisePropertyChanged("IsPasswordHashed")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property Password As String
            Get
                Return Me.PasswordField
            End Get
            Set(value As String)
                ' Same reference-comparison rule as the other string setters; the value is stored
                ' and serialized exactly as given, with no transformation in this class.
                If (Object.ReferenceEquals(Me.PasswordField, value) <> True) Then
                    Me.PasswordField = value
                    Me.RaisePropertyChanged("Password")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Both permission flags follow the omit-when-False rule, so only requested permissions
        ''' appear in the serialized request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property RequireTPIPermission As Boolean
            Get
                Return Me.RequireTPIPermissionField
            End Get
            Set(value As Boolean)
                If (Me.RequireTPIPermissionField.Equals(value) <> True) Then
                    Me.RequireTPIPermissionField = value
                    Me.RaisePropertyChanged("RequireTPIPermission")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property RequireUIPermission As Boolean
            Get
                Return Me.RequireUIPermissionField
            End Get
            Set(value As Boolean)
                If (Me.RequireUIPermissionField.Equals(value) <> True) Then
                    Me.RequireUIPermissionField = value
                    Me.RaisePropertyChanged("RequireUIPermission")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing here is omitted on write; an empty string is a non-default reference and is
        ''' still written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property SessionId As String
            Get
                Return Me.SessionIdField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.SessionIdField, value) <> True) Then
                    Me.SessionIdField = value
                    Me.RaisePropertyChanged("SessionId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property UserName As String
            Get
                Return Me.UserNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raised synchronously on the thread that calls the setter, after the backing field
        ''' already holds the new value, so handlers that read the property see the updated value.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters work without
        ''' subscribers. The name passed in is a literal string and must match the property name
        ''' exactly, or bindings listening for that property will not refresh.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    ''' <summary>
    ''' Response counterpart of the request: same field-plus-notifying-property pattern, same
    ''' contract namespace, and every member optional and omitted when at its default.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="AuthenticationResult", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),
     System.Serializable(), System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class AuthenticationResult
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CIDField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CustomerNameField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ErrorDetailsField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private IsAdminField As Boolean
        ''' <summary>
        ''' The field's type is the AuthenticationResults enum, so its default is the enum's zero
        ''' value, and under EmitDefaultValue False that value is never written. A receiver that
        ''' finds Result missing therefore reads back zero.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ResultField As AuthenticationResults
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private UserNameField As String

        <Global.System.ComponentModel.BrowsableAttribute(False)>
        Public Property ExtensionData As Runtime.Serialization.ExtensionDataObject Implements Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CID As Integer
            Get
                Return Me.CIDField
            End Get
            Set(value As Integer)
                If (Me.CIDField.Equals(value) <> True) Then
                    Me.CIDField = value
                    Me.RaisePropertyChanged("CID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CustomerName As String
            Get
                Return Me.CustomerNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.CustomerNameField, value) <> True) Then
                    Me.CustomerNameField = value
                    Me.RaisePropertyChanged("CustomerName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property ErrorDetails As String
            Get
                Return Me.ErrorDetailsField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.ErrorDetailsField, value) <> True) Then
                    Me.ErrorDetailsField = value
                    Me.RaisePropertyChanged("ErrorDetails")
                End If
            End Set
        End Property

        ''' <summary>
        ''' IsAdmin False is omitted on write, so a reader cannot distinguish an explicit False from
        ''' an absent flag.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property IsAdmin As Boolean
            Get
                Return Me.IsAdminField
            End Get
            Set(value As Boolean)
                If (Me.IsAdminField.Equals(value) <> True) Then
                    Me.IsAdminField = value
                    Me.RaisePropertyChanged("IsAdmin")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property Result As AuthenticationResults
            Get
                Return Me.ResultField
            End Get
            Set(value As AuthenticationResults)
                ' Enum Equals compares the underlying value, so reassigning the current result is
                ' silent and any different member raises the event.
                If (Me.ResultField.Equals(value) <> True) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property UserName As String
            Get
                Return Me.UserNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    ''' <summary>
    ''' Unlike the two authentication classes, every member of Credentials is mandatory on the wire,
    ''' and no field carries OptionalField.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="Credentials", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),
     System.Serializable(), System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class Credentials
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        ''' <summary>
        ''' Without OptionalField, a formatter-based reader fails if a stream lacks any of these
        ''' four fields. This mirrors the IsRequired rule the data-contract path applies to the
        ''' matching properties.
        ''' </summary>
        Private ClientField As String
        Private PasswordField As String
        Private UserNameField As String
        Private VersionField As String

        <Global.System.ComponentModel.BrowsableAttribute(False)>
        Public Property ExtensionData As Runtime.Serialization.ExtensionDataObject Implements Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' IsRequired True makes data-contract deserialization fail when the Client element is
        ''' missing. EmitDefaultValue keeps its default of True, so the element is always written,
        ''' as a nil element when Client is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property Client As String
            Get
                Return Me.ClientField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.ClientField, value) <> True) Then
                    Me.ClientField = value
                    Me.RaisePropertyChanged("Client")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sent as whatever text the caller assigned; this class has no hashed flag, unlike the
        ''' authentication request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property Password As String
            Get
                Return Me.PasswordField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.PasswordField, value) <> True) Then
                    Me.PasswordField = value
                    Me.RaisePropertyChanged("Password")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property UserName As String
            Get
                Return Me.UserNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required like the other three members, so a caller must set it, or accept a nil element,
        ''' before the object is sent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property Version As String
            Get
                Return Me.VersionField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.VersionField, value) <> True) Then
                    Me.VersionField = value
                    Me.RaisePropertyChanged("Version")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    ''' <summary>
    ''' Adds no members of its own; everything it carries comes from PositionBase. It gives that
    ''' content the separate contract name Position, which is why it is also listed as a known type
    ''' on Request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="Position", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),
     System.Serializable(), System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class Position
        Inherits PositionBase

    End Class

    ''' <summary>
    ''' Each KnownType entry registers that type with the serializer whenever a Request graph is
    ''' written or read. An element tagged with one of those contract types can then be resolved
    ''' instead of rejected. Any type sent through this graph but not listed here fails to
    ''' deserialize.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="Request", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),
     System.Serializable(), System.Diagnostics.DebuggerStepThroughAttribute(),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(PositionBase)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(QapMessage)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(TextQapMessage)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(EventBase)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(DriverEvent)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(VehicleEvent)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(TrailerStatusBase)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GenericTrailerStatus)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(NovacomTrailerStatus)),
     System.Runtime.Serialization.KnownTypeAttribute(GetType(Position))>
    Public Class Request
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Same round-trip storage as the other contracts; excluded from the formatter path.
        ''' </summary>
        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private AliasField As String
        ''' <summary>
        ''' AssetCategory, DT, From, IdentifierType, RequestId and Version carry no OptionalField,
        ''' and they are exactly the members marked IsRequired below, so both serialization paths
        ''' treat the same six members as mandatory.
        ''' </summary>
        Private AssetCategoryField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CIDField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CustomerNameField As String
        ''' <summary>
        ''' Stored as DateTimeOffset so the offset travels with the instant rather than being lost
        ''' to a local or UTC conversion.
        ''' </summary>
        Private DTField As System.DateTimeOffset
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private DeviceTypeField As Integer
        Private FromField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private GatewayMsgIdField As String
        Private IdentifierTypeField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private InternalIdField As System.Guid
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private MSISDNField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private NetworkField As Integer
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private PrimaryIdentifierField As String
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private RecordIdField As Long
        Private RequestIdField As String
        Private VersionField As String

        <Global.System.ComponentModel.BrowsableAttribute(False)>
        Public Property ExtensionData As Runtime.Serialization.ExtensionDataObject Implements Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets let the reserved word Alias serve as a property name; the notification still
        ''' uses the plain text Alias.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property [Alias] As String
            Get
                Return Me.AliasField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.AliasField, value) <> True) Then
                    Me.AliasField = value
                    Me.RaisePropertyChanged("Alias")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required members are written even at their default, so an AssetCategory of 0 appears
        ''' explicitly in the output, unlike the optional integers.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property AssetCategory As Integer
            Get
                Return Me.AssetCategoryField
            End Get
            Set(value As Integer)
                If (Me.AssetCategoryField.Equals(value) <> True) Then
                    Me.AssetCategoryField = value
                    Me.RaisePropertyChanged("AssetCategory")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CID As Integer
            Get
                Return Me.CIDField
            End Get
            Set(value As Integer)
                If (Me.CIDField.Equals(value) <> True) Then
                    Me.CIDField = value
                    Me.RaisePropertyChanged("CID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property CustomerName As String
            Get
                Return Me.CustomerNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.CustomerNameField, value) <> True) Then
                    Me.CustomerNameField = value
                    Me.RaisePropertyChanged("CustomerName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required, so an unset DT is still sent, carrying DateTimeOffset's default value rather
        ''' than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property DT As System.DateTimeOffset
            Get
                Return Me.DTField
            End Get
            Set(value As System.DateTimeOffset)
                ' DateTimeOffset.Equals compares instants, not offsets: with 12:00 +00:00 stored,
                ' assigning 13:00 +01:00 is the same instant, so the setter neither stores the new
                ' value nor raises the event, and the old offset stays.
                If (Me.DTField.Equals(value) <> True) Then
                    Me.DTField = value
                    Me.RaisePropertyChanged("DT")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property DeviceType As Integer
            Get
                Return Me.DeviceTypeField
            End Get
            Set(value As Integer)
                If (Me.DeviceTypeField.Equals(value) <> True) Then
                    Me.DeviceTypeField = value
                    Me.RaisePropertyChanged("DeviceType")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required string; Nothing is written as a nil element, not left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property From As String
            Get
                Return Me.FromField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.FromField, value) <> True) Then
                    Me.FromField = value
                    Me.RaisePropertyChanged("From")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Optional and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property GatewayMsgId As String
            Get
                Return Me.GatewayMsgIdField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.GatewayMsgIdField, value) <> True) Then
                    Me.GatewayMsgIdField = value
                    Me.RaisePropertyChanged("GatewayMsgId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property IdentifierType As Integer
            Get
                Return Me.IdentifierTypeField
            End Get
            Set(value As Integer)
                If (Me.IdentifierTypeField.Equals(value) <> True) Then
                    Me.IdentifierTypeField = value
                    Me.RaisePropertyChanged("IdentifierType")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guid.Empty is the default here, so an unassigned InternalId is never written and a
        ''' reader gets Guid.Empty back.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property InternalId As System.Guid
            Get
                Return Me.InternalIdField
            End Get
            Set(value As System.Guid)
                If (Me.InternalIdField.Equals(value) <> True) Then
                    Me.InternalIdField = value
                    Me.RaisePropertyChanged("InternalId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reference-compared like the other strings and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property MSISDN As String
            Get
                Return Me.MSISDNField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.MSISDNField, value) <> True) Then
                    Me.MSISDNField = value
                    Me.RaisePropertyChanged("MSISDN")
                End If
            End Set
        End Property

        ''' <summary>
        ''' An integer 0 is omitted, so a receiver must treat a missing Network as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property Network As Integer
            Get
                Return Me.NetworkField
            End Get
            Set(value As Integer)
                If (Me.NetworkField.Equals(value) <> True) Then
                    Me.NetworkField = value
                    Me.RaisePropertyChanged("Network")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Optional; identifies nothing on the wire unless set to a non-Nothing value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property PrimaryIdentifier As String
            Get
                Return Me.PrimaryIdentifierField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.PrimaryIdentifierField, value) <> True) Then
                    Me.PrimaryIdentifierField = value
                    Me.RaisePropertyChanged("PrimaryIdentifier")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Long default 0 is omitted on write, matching the rule for the other optional numbers.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False)>
        Public Property RecordId As Long
            Get
                Return Me.RecordIdField
            End Get
            Set(value As Long)
                If (Me.RecordIdField.Equals(value) <> True) Then
                    Me.RecordIdField = value
                    Me.RaisePropertyChanged("RecordId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required; together with Version it is always present in the serialized request, even
        ''' when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property RequestId As String
            Get
                Return Me.RequestIdField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.RequestIdField, value) <> True) Then
                    Me.RequestIdField = value
                    Me.RaisePropertyChanged("RequestId")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required like RequestId; this Version is separate from the Credentials Version and is
        ''' set on its own.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property Version As String
            Get
                Return Me.VersionField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.VersionField, value) <> True) Then
                    Me.VersionField = value
                    Me.RaisePropertyChanged("Version")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Subscribers receive the name of the one property that changed; there is no bulk
        ''' notification with an empty name.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected, so classes deriving from Request can raise notifications for their own
        ''' properties through the same event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
