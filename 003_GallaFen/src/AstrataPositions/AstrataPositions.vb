' Defines serializable message contracts that carry a vehicle position plus either a text message,
' a driver or vehicle event, or a trailer status report. Each class extends the one above it
' (Request, then PositionBase, then a subtype) and adds private backing fields with public
' properties. Every setter compares the new value with the stored one, assigns it only if it
' differs, and then calls RaisePropertyChanged with the property's name, so listeners get one
' notification per real change. The DataContract, DataMember and KnownType attributes fix the XML
' shape, and the OptionalField marks govern how older binary streams load.
Option Strict Off
Option Explicit On

Namespace AstrataPositions
''' <summary>
''' Root of the position hierarchy. Its KnownType list names every descendant, grandchildren such as
''' TextQapMessage and DriverEvent included, because DataContractSerializer resolves a derived type
''' only if it has been told about it when the declared type is PositionBase. Dropping an entry
''' makes that subtype fail with a SerializationException when it travels through a
''' PositionBase-typed member. Every property here uses EmitDefaultValue false, so an unset reading
''' is left out of the XML rather than written empty.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PositionBase", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(QapMessage)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(TextQapMessage)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(EventBase)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(DriverEvent)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(VehicleEvent)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(TrailerStatusBase)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(GenericTrailerStatus)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(NovacomTrailerStatus)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(Position))>  _
Public Class PositionBase
    Inherits Request
    
    ''' <summary>
    ''' OptionalField lets a binary stream that lacks this field still deserialize, leaving the
    ''' field at its default, here Nothing. Every field in this class carries the mark.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AltitudeField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DirectionField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FuelLitresField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FuelUsedField As System.Nullable(Of Double)
    
    ''' <summary>
    ''' Unlike its neighbours this is a plain Integer, so it has no unknown state: an unset Ignition
    ''' and an Ignition of 0 look the same.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IgnitionField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LatitudeField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LongitudeField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MileageField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SpeedField As System.Nullable(Of Double)
    
    ''' <summary>
    ''' EmitDefaultValue false omits a Nullable(Of Double) only when it holds Nothing, the
    ''' nullable's default. A real 0.0 is not that default, so Altitude = 0.0 is written and comes
    ''' back as 0.0 rather than Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Altitude() As System.Nullable(Of Double)
        Get
            Return Me.AltitudeField
        End Get
        Set
            ' Nullable Equals counts two Nothing values as equal and otherwise compares the Double
            ' values. Setting Nothing over Nothing, or 12.5 over 12.5, therefore raises nothing,
            ' while going from Nothing to 0.0 raises "Altitude".
            If (Me.AltitudeField.Equals(value) <> true) Then
                Me.AltitudeField = value
                ' Listeners learn which member changed only from this literal, so it has to match
                ' the property name exactly; renaming the property without it leaves them watching
                ' the old name.
                Me.RaisePropertyChanged("Altitude")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' With no Order given, DataContractSerializer writes this class's members alphabetically
    ''' (Altitude, Direction, FuelLitres, FuelUsed, Ignition, Latitude, Longitude, Mileage, Speed)
    ''' after the Request members and reads them in that order. Renaming a property changes both its
    ''' element name and its position, which a peer using the old name will not match.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Direction() As System.Nullable(Of Double)
        Get
            Return Me.DirectionField
        End Get
        Set
            ' Double.Equals treats NaN as equal to NaN, unlike the = operator. Assigning NaN when
            ' Direction already holds NaN is therefore a no-op with no notification.
            If (Me.DirectionField.Equals(value) <> true) Then
                Me.DirectionField = value
                Me.RaisePropertyChanged("Direction")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property FuelLitres() As System.Nullable(Of Double)
        Get
            Return Me.FuelLitresField
        End Get
        Set
            ' FuelLitres and FuelUsed are independent members. Setting one neither changes nor
            ' checks the other, and each is serialized under its own element.
            If (Me.FuelLitresField.Equals(value) <> true) Then
                Me.FuelLitresField = value
                Me.RaisePropertyChanged("FuelLitres")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property FuelUsed() As System.Nullable(Of Double)
        Get
            Return Me.FuelUsedField
        End Get
        Set
            If (Me.FuelUsedField.Equals(value) <> true) Then
                Me.FuelUsedField = value
                Me.RaisePropertyChanged("FuelUsed")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Because Ignition is a non-nullable Integer with EmitDefaultValue false, a value of 0 is
    ''' never written. A reader finds no Ignition element and gets 0 back, so 0 survives the round
    ''' trip only by coincidence with the default.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Ignition() As Integer
        Get
            Return Me.IgnitionField
        End Get
        Set
            ' Integer Equals compares values: setting 1 twice raises "Ignition" once, and going
            ' from 1 back to 0 raises it again.
            If (Me.IgnitionField.Equals(value) <> true) Then
                Me.IgnitionField = value
                Me.RaisePropertyChanged("Ignition")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Latitude() As System.Nullable(Of Double)
        Get
            Return Me.LatitudeField
        End Get
        Set
            ' No range check is made, so a Latitude of 95.0 or -400.0 is stored and serialized
            ' unchanged. Any validation must happen before assignment or in the consumer.
            If (Me.LatitudeField.Equals(value) <> true) Then
                Me.LatitudeField = value
                Me.RaisePropertyChanged("Latitude")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Longitude() As System.Nullable(Of Double)
        Get
            Return Me.LongitudeField
        End Get
        Set
            ' Longitude is compared and stored on its own. Setting only one coordinate of a pair
            ' raises a single notification, and the other keeps its earlier value or Nothing.
            If (Me.LongitudeField.Equals(value) <> true) Then
                Me.LongitudeField = value
                Me.RaisePropertyChanged("Longitude")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Mileage() As System.Nullable(Of Double)
        Get
            Return Me.MileageField
        End Get
        Set
            ' The value is carried exactly as assigned, with no unit conversion or rounding in
            ' this class.
            If (Me.MileageField.Equals(value) <> true) Then
                Me.MileageField = value
                Me.RaisePropertyChanged("Mileage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Speed() As System.Nullable(Of Double)
        Get
            Return Me.SpeedField
        End Get
        Set
            ' As with the other readings, Nothing means absent and is omitted on output, while 0.0
            ' is a real value that is written.
            If (Me.SpeedField.Equals(value) <> true) Then
                Me.SpeedField = value
                Me.RaisePropertyChanged("Speed")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Extends PositionBase, so a message carries all the position readings as well. Its own KnownType
''' names only TextQapMessage, which is what lets a member declared as QapMessage hold one.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="QapMessage", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(TextQapMessage))>  _
Public Class QapMessage
    Inherits PositionBase
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private InReplyToField As Long
    
    ''' <summary>
    ''' This field lacks OptionalField, unlike the others in this class. A binary stream that has no
    ''' value for it therefore fails to load with a SerializationException instead of defaulting to
    ''' Nothing.
    ''' </summary>
    Private LanguageField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MsgDirectionField As System.Nullable(Of MsgClass)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PriorityField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReadReceiptForField As Long
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private RequiresReadReceiptField As Boolean
    
    ''' <summary>
    ''' These members keep the default EmitDefaultValue of true, unlike PositionBase. InReplyTo is
    ''' therefore always written, an explicit 0 included, and never silently dropped.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property InReplyTo() As Long
        Get
            Return Me.InReplyToField
        End Get
        Set
            ' Long Equals compares values, so reassigning the same id does nothing, and any
            ' change, including one back to 0, raises "InReplyTo".
            If (Me.InReplyToField.Equals(value) <> true) Then
                Me.InReplyToField = value
                Me.RaisePropertyChanged("InReplyTo")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' IsRequired true makes deserialization throw a SerializationException when the XML has no
    ''' Language element. On output a Nothing Language is still written, as a nil element, because
    ''' EmitDefaultValue stays true.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property Language() As String
        Get
            Return Me.LanguageField
        End Get
        Set
            ' ReferenceEquals compares identity, not text. A different String instance with the
            ' same characters, such as one built by concatenation, is stored and raises "Language"
            ' again; only the same instance, or Nothing over Nothing, is skipped.
            If (Object.ReferenceEquals(Me.LanguageField, value) <> true) Then
                Me.LanguageField = value
                Me.RaisePropertyChanged("Language")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The nullable type lets Nothing stand for an unspecified direction. Since EmitDefaultValue is
    ''' left true, Nothing is written as a nil element rather than omitted.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property MsgDirection() As System.Nullable(Of MsgClass)
        Get
            Return Me.MsgDirectionField
        End Get
        Set
            If (Me.MsgDirectionField.Equals(value) <> true) Then
                Me.MsgDirectionField = value
                Me.RaisePropertyChanged("MsgDirection")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Priority() As Integer
        Get
            Return Me.PriorityField
        End Get
        Set
            ' Any Integer is accepted with no range or meaning checked here. A Priority of 0 is
            ' written explicitly, like the other members of this class.
            If (Me.PriorityField.Equals(value) <> true) Then
                Me.PriorityField = value
                Me.RaisePropertyChanged("Priority")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ReadReceiptFor() As Long
        Get
            Return Me.ReadReceiptForField
        End Get
        Set
            ' ReadReceiptFor and RequiresReadReceipt are set independently. Setting
            ' RequiresReadReceipt = True fills in no id, and a nonzero ReadReceiptFor does not
            ' change the flag.
            If (Me.ReadReceiptForField.Equals(value) <> true) Then
                Me.ReadReceiptForField = value
                Me.RaisePropertyChanged("ReadReceiptFor")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' A False value is still written here, since EmitDefaultValue is not turned off, in contrast
    ''' to the Boolean members of EventBase, where False is omitted.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property RequiresReadReceipt() As Boolean
        Get
            Return Me.RequiresReadReceiptField
        End Get
        Set
            If (Me.RequiresReadReceiptField.Equals(value) <> true) Then
                Me.RequiresReadReceiptField = value
                Me.RaisePropertyChanged("RequiresReadReceipt")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Adds the message body. The KnownType entries on both QapMessage and PositionBase are what let an
''' instance come back as TextQapMessage when it is declared as either base.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="TextQapMessage", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>  _
Public Class TextQapMessage
    Inherits QapMessage
    
    ''' <summary>
    ''' Like LanguageField, this field carries no OptionalField mark, so the same binary-stream rule
    ''' applies to it.
    ''' </summary>
    Private TextField As String
    
    ''' <summary>
    ''' Incoming XML for a TextQapMessage must therefore contain both a Language element, required
    ''' by the base, and a Text element, or reading fails.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
    Public Property Text() As String
        Get
            Return Me.TextField
        End Get
        Set
            If (Object.ReferenceEquals(Me.TextField, value) <> true) Then
                Me.TextField = value
                Me.RaisePropertyChanged("Text")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Intermediate base for driver and vehicle events. Its own KnownType entries cover a member
''' declared as EventBase, while PositionBase's list covers one declared as PositionBase. On the
''' wire its members follow all PositionBase members.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="EventBase", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(DriverEvent)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(VehicleEvent))>  _
Public Class EventBase
    Inherits PositionBase
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ActivityField As DriverActivity
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CardIdField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CoCardIdField As String
    
    ''' <summary>
    ''' Delta is nullable but Duration below is not. A Delta of 0 is therefore written and kept
    ''' distinct from Nothing, whereas a Duration of 0 equals the default and is omitted.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DeltaField As System.Nullable(Of Integer)
    
    ''' <summary>
    ''' Because this is a non-nullable Integer with EmitDefaultValue false, an unset Duration and a
    ''' Duration of 0 both produce no element and read back as 0.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DurationField As Integer
    
    ''' <summary>
    ''' Holds the array instance exactly as assigned. The getter returns that same reference, so a
    ''' caller that edits elements is editing the object's own state.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private FieldsField() As EventBaseFieldType
    
    ''' <summary>
    ''' As a Boolean with EmitDefaultValue false, IsCo = False is never written. A reader gets False
    ''' from the missing element, and the same holds for Status below.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IsCoField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OdometerField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StatusField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SubActivityField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Activity() As DriverActivity
        Get
            Return Me.ActivityField
        End Get
        Set
            ' The stored value's own Equals decides whether a change happened, so two
            ' DriverActivity values it reports as equal raise nothing.
            If (Me.ActivityField.Equals(value) <> true) Then
                Me.ActivityField = value
                Me.RaisePropertyChanged("Activity")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' EmitDefaultValue false drops only Nothing. An empty string "" is not the default, so CardId
    ''' = "" is written as an empty element and read back as "" rather than Nothing; CoCardId
    ''' behaves the same way.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property CardId() As String
        Get
            Return Me.CardIdField
        End Get
        Set
            ' Identity comparison means assigning an equal card id held in a new String instance
            ' still raises "CardId".
            If (Object.ReferenceEquals(Me.CardIdField, value) <> true) Then
                Me.CardIdField = value
                Me.RaisePropertyChanged("CardId")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property CoCardId() As String
        Get
            Return Me.CoCardIdField
        End Get
        Set
            If (Object.ReferenceEquals(Me.CoCardIdField, value) <> true) Then
                Me.CoCardIdField = value
                Me.RaisePropertyChanged("CoCardId")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Delta() As System.Nullable(Of Integer)
        Get
            Return Me.DeltaField
        End Get
        Set
            If (Me.DeltaField.Equals(value) <> true) Then
                Me.DeltaField = value
                Me.RaisePropertyChanged("Delta")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Duration() As Integer
        Get
            Return Me.DurationField
        End Get
        Set
            If (Me.DurationField.Equals(value) <> true) Then
                Me.DurationField = value
                Me.RaisePropertyChanged("Duration")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Fields() As EventBaseFieldType()
        Get
            Return Me.FieldsField
        End Get
        Set
            ' ReferenceEquals on an array sees only a new array. Changing Fields(0) in place
            ' raises no notification, so a caller who needs one must assign a fresh array.
            If (Object.ReferenceEquals(Me.FieldsField, value) <> true) Then
                Me.FieldsField = value
                Me.RaisePropertyChanged("Fields")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property IsCo() As Boolean
        Get
            Return Me.IsCoField
        End Get
        Set
            If (Me.IsCoField.Equals(value) <> true) Then
                Me.IsCoField = value
                Me.RaisePropertyChanged("IsCo")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The type is Integer while Mileage on PositionBase is Double, and nothing links the two.
    ''' Under Option Strict Off a Double assigned here converts implicitly with VB rounding to even,
    ''' so 1234.5 is stored as 1234.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Odometer() As System.Nullable(Of Integer)
        Get
            Return Me.OdometerField
        End Get
        Set
            If (Me.OdometerField.Equals(value) <> true) Then
                Me.OdometerField = value
                Me.RaisePropertyChanged("Odometer")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Status() As Boolean
        Get
            Return Me.StatusField
        End Get
        Set
            If (Me.StatusField.Equals(value) <> true) Then
                Me.StatusField = value
                Me.RaisePropertyChanged("Status")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SubActivity() As System.Nullable(Of Integer)
        Get
            Return Me.SubActivityField
        End Get
        Set
            ' Nothing means no sub-activity and is omitted, while 0 is a real value that is
            ' written.
            If (Me.SubActivityField.Equals(value) <> true) Then
                Me.SubActivityField = value
                Me.RaisePropertyChanged("SubActivity")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Adds a parallel set of Segment members that mirror EventBase's Activity, Delta, Duration, Status
''' and SubActivity, plus EndSegment. No code copies values between the two sets, so each must be
''' set on its own. These members are written after all EventBase members, alphabetically.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="DriverEvent", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>  _
Public Class DriverEvent
    Inherits EventBase
    
    ''' <summary>
    ''' DateTimeOffset is not nullable here, so an unset EndSegment holds the type's zero value.
    ''' With EmitDefaultValue false that value is omitted, and a reader cannot tell it from a
    ''' missing end.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EndSegmentField As System.DateTimeOffset
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SegmentActivityField As DriverActivity
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SegmentDeltaField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SegmentDurationField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SegmentStatusField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SegmentSubActivityField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property EndSegment() As System.DateTimeOffset
        Get
            Return Me.EndSegmentField
        End Get
        Set
            ' DateTimeOffset Equals compares the UTC instant and ignores the offset. If 08:00
            ' +00:00 is stored and 10:00 +02:00 is assigned, they count as equal, so the new
            ' offset is not stored and no event is raised.
            If (Me.EndSegmentField.Equals(value) <> true) Then
                Me.EndSegmentField = value
                Me.RaisePropertyChanged("EndSegment")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SegmentActivity() As DriverActivity
        Get
            Return Me.SegmentActivityField
        End Get
        Set
            If (Me.SegmentActivityField.Equals(value) <> true) Then
                Me.SegmentActivityField = value
                Me.RaisePropertyChanged("SegmentActivity")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SegmentDelta() As System.Nullable(Of Integer)
        Get
            Return Me.SegmentDeltaField
        End Get
        Set
            ' Like Delta on the base, a nullable Segment delta keeps 0 distinct from Nothing.
            ' SegmentDuration below, a plain Integer, cannot make that distinction.
            If (Me.SegmentDeltaField.Equals(value) <> true) Then
                Me.SegmentDeltaField = value
                Me.RaisePropertyChanged("SegmentDelta")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SegmentDuration() As Integer
        Get
            Return Me.SegmentDurationField
        End Get
        Set
            If (Me.SegmentDurationField.Equals(value) <> true) Then
                Me.SegmentDurationField = value
                Me.RaisePropertyChanged("SegmentDuration")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SegmentStatus() As Boolean
        Get
            Return Me.SegmentStatusField
        End Get
        Set
            ' False equals the default and is omitted on output, so a reader sees SegmentStatus
            ' False whether it was set or never assigned.
            If (Me.SegmentStatusField.Equals(value) <> true) Then
                Me.SegmentStatusField = value
                Me.RaisePropertyChanged("SegmentStatus")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property SegmentSubActivity() As System.Nullable(Of Integer)
        Get
            Return Me.SegmentSubActivityField
        End Get
        Set
            If (Me.SegmentSubActivityField.Equals(value) <> true) Then
                Me.SegmentSubActivityField = value
                Me.RaisePropertyChanged("SegmentSubActivity")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Adds only a numeric event type on top of EventBase. Because the member is a plain Integer with
''' EmitDefaultValue false, type 0 is never written and reads back as 0.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="VehicleEvent", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>  _
Public Class VehicleEvent
    Inherits EventBase
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private VehicleEventTypeField As Integer
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property VehicleEventType() As Integer
        Get
            Return Me.VehicleEventTypeField
        End Get
        Set
            If (Me.VehicleEventTypeField.Equals(value) <> true) Then
                Me.VehicleEventTypeField = value
                Me.RaisePropertyChanged("VehicleEventType")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Trailer report carrying door, temperature, reefer, battery and identity data on top of the
''' position readings. Its KnownType entries cover its two status subclasses when a member is
''' declared as TrailerStatusBase. Every numeric reading here is nullable, so a stored 0 is written
''' and is distinguishable from an absent reading, which is omitted.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="TrailerStatusBase", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(GenericTrailerStatus)),  _
 System.Runtime.Serialization.KnownTypeAttribute(GetType(NovacomTrailerStatus))>  _
Public Class TrailerStatusBase
    Inherits PositionBase
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ConfigField As TrailerConfig
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DoorStatesField() As DoorStatus
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EBSStatusField As EBSStatus
    
    ''' <summary>
    ''' ExtendedTemperatures and Temperatures hold the same element type in two separate arrays.
    ''' Assigning one never touches the other, and each is serialized under its own element.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ExtendedTemperaturesField() As Temperature
    
    ''' <summary>
    ''' The type is a nullable Integer, not a Boolean, so any integer is accepted and stored
    ''' unchanged.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private HookedField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferActiveZonesField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferAlarmManufacturerField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferAlarmsField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferBatteryVoltageField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferConnectionField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferEngineHoursField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferFuelLevelField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferOperationModeField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferPowerModeField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferSpeedField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferStatusField As System.Nullable(Of Integer)
    
    ''' <summary>
    ''' Nothing ties this array to ReeferActiveZones. A zone count of 2 alongside a three-element
    ''' ReeferZones array is stored exactly as given.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReeferZonesField() As ReeferZone
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReportModeField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TemperaturesField() As Temperature
    
    ''' <summary>
    ''' TrailerBatteryLevel and TrailerBatteryVoltage are independent Double readings, and
    ''' TrailerBatteryStatus is a separate Integer. No value is derived from another.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TrailerBatteryLevelField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TrailerBatteryStatusField As System.Nullable(Of Integer)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TrailerBatteryVoltageField As System.Nullable(Of Double)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TruckIdentifierField As String
    
    ''' <summary>
    ''' Set independently of TruckIdentifier: either may be present without the other, and nothing
    ''' checks that they agree.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TruckIdentifierTypeField As System.Nullable(Of IdentifierType)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private VINField As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Config() As TrailerConfig
        Get
            Return Me.ConfigField
        End Get
        Set
            ' Only a different object instance triggers the update. Changing properties of the
            ' stored Config in place raises no "Config" notification here.
            If (Object.ReferenceEquals(Me.ConfigField, value) <> true) Then
                Me.ConfigField = value
                Me.RaisePropertyChanged("Config")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property DoorStates() As DoorStatus()
        Get
            Return Me.DoorStatesField
        End Get
        Set
            ' The array reference is stored as given, so the caller and this object share the same
            ' DoorStates elements after assignment.
            If (Object.ReferenceEquals(Me.DoorStatesField, value) <> true) Then
                Me.DoorStatesField = value
                Me.RaisePropertyChanged("DoorStates")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property EBSStatus() As EBSStatus
        Get
            Return Me.EBSStatusField
        End Get
        Set
            If (Object.ReferenceEquals(Me.EBSStatusField, value) <> true) Then
                Me.EBSStatusField = value
                Me.RaisePropertyChanged("EBSStatus")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ExtendedTemperatures() As Temperature()
        Get
            Return Me.ExtendedTemperaturesField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ExtendedTemperaturesField, value) <> true) Then
                Me.ExtendedTemperaturesField = value
                Me.RaisePropertyChanged("ExtendedTemperatures")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Hooked() As System.Nullable(Of Integer)
        Get
            Return Me.HookedField
        End Get
        Set
            ' Nothing means unknown and is omitted, while 0 is written as a real value.
            If (Me.HookedField.Equals(value) <> true) Then
                Me.HookedField = value
                Me.RaisePropertyChanged("Hooked")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferActiveZones() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferActiveZonesField
        End Get
        Set
            If (Me.ReeferActiveZonesField.Equals(value) <> true) Then
                Me.ReeferActiveZonesField = value
                Me.RaisePropertyChanged("ReeferActiveZones")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferAlarmManufacturer() As String
        Get
            Return Me.ReeferAlarmManufacturerField
        End Get
        Set
            ' Identity comparison again: an equal manufacturer name in a new String instance is
            ' stored and notified.
            If (Object.ReferenceEquals(Me.ReeferAlarmManufacturerField, value) <> true) Then
                Me.ReeferAlarmManufacturerField = value
                Me.RaisePropertyChanged("ReeferAlarmManufacturer")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferAlarms() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferAlarmsField
        End Get
        Set
            If (Me.ReeferAlarmsField.Equals(value) <> true) Then
                Me.ReeferAlarmsField = value
                Me.RaisePropertyChanged("ReeferAlarms")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferBatteryVoltage() As System.Nullable(Of Double)
        Get
            Return Me.ReeferBatteryVoltageField
        End Get
        Set
            If (Me.ReeferBatteryVoltageField.Equals(value) <> true) Then
                Me.ReeferBatteryVoltageField = value
                Me.RaisePropertyChanged("ReeferBatteryVoltage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferConnection() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferConnectionField
        End Get
        Set
            If (Me.ReeferConnectionField.Equals(value) <> true) Then
                Me.ReeferConnectionField = value
                Me.RaisePropertyChanged("ReeferConnection")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferEngineHours() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferEngineHoursField
        End Get
        Set
            If (Me.ReeferEngineHoursField.Equals(value) <> true) Then
                ' Stored as a nullable Integer, so only whole numbers are kept, with no unit
                ' conversion applied.
                Me.ReeferEngineHoursField = value
                Me.RaisePropertyChanged("ReeferEngineHours")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferFuelLevel() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferFuelLevelField
        End Get
        Set
            If (Me.ReeferFuelLevelField.Equals(value) <> true) Then
                Me.ReeferFuelLevelField = value
                Me.RaisePropertyChanged("ReeferFuelLevel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferOperationMode() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferOperationModeField
        End Get
        Set
            If (Me.ReeferOperationModeField.Equals(value) <> true) Then
                Me.ReeferOperationModeField = value
                Me.RaisePropertyChanged("ReeferOperationMode")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferPowerMode() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferPowerModeField
        End Get
        Set
            If (Me.ReeferPowerModeField.Equals(value) <> true) Then
                Me.ReeferPowerModeField = value
                Me.RaisePropertyChanged("ReeferPowerMode")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferSpeed() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferSpeedField
        End Get
        Set
            If (Me.ReeferSpeedField.Equals(value) <> true) Then
                Me.ReeferSpeedField = value
                Me.RaisePropertyChanged("ReeferSpeed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferStatus() As System.Nullable(Of Integer)
        Get
            Return Me.ReeferStatusField
        End Get
        Set
            If (Me.ReeferStatusField.Equals(value) <> true) Then
                Me.ReeferStatusField = value
                Me.RaisePropertyChanged("ReeferStatus")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReeferZones() As ReeferZone()
        Get
            Return Me.ReeferZonesField
        End Get
        Set
            ' Replacing the array raises "ReeferZones". Editing its elements in place does not,
            ' and does not update ReeferActiveZones either.
            If (Object.ReferenceEquals(Me.ReeferZonesField, value) <> true) Then
                Me.ReeferZonesField = value
                Me.RaisePropertyChanged("ReeferZones")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReportMode() As System.Nullable(Of Integer)
        Get
            Return Me.ReportModeField
        End Get
        Set
            If (Me.ReportModeField.Equals(value) <> true) Then
                Me.ReportModeField = value
                Me.RaisePropertyChanged("ReportMode")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Temperatures() As Temperature()
        Get
            Return Me.TemperaturesField
        End Get
        Set
            ' Temperatures uses the same reference rule as ExtendedTemperatures: assign a new
            ' array to get a notification.
            If (Object.ReferenceEquals(Me.TemperaturesField, value) <> true) Then
                Me.TemperaturesField = value
                Me.RaisePropertyChanged("Temperatures")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property TrailerBatteryLevel() As System.Nullable(Of Double)
        Get
            Return Me.TrailerBatteryLevelField
        End Get
        Set
            If (Me.TrailerBatteryLevelField.Equals(value) <> true) Then
                Me.TrailerBatteryLevelField = value
                Me.RaisePropertyChanged("TrailerBatteryLevel")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property TrailerBatteryStatus() As System.Nullable(Of Integer)
        Get
            Return Me.TrailerBatteryStatusField
        End Get
        Set
            If (Me.TrailerBatteryStatusField.Equals(value) <> true) Then
                Me.TrailerBatteryStatusField = value
                Me.RaisePropertyChanged("TrailerBatteryStatus")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property TrailerBatteryVoltage() As System.Nullable(Of Double)
        Get
            Return Me.TrailerBatteryVoltageField
        End Get
        Set
            ' The voltage is a nullable Double, so a reading of 0.0 is kept and written, distinct
            ' from an unset voltage.
            If (Me.TrailerBatteryVoltageField.Equals(value) <> true) Then
                Me.TrailerBatteryVoltageField = value
                Me.RaisePropertyChanged("TrailerBatteryVoltage")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property TruckIdentifier() As String
        Get
            Return Me.TruckIdentifierField
        End Get
        Set
            ' TruckIdentifier is not validated; any string, the empty string included, is stored
            ' and, unless Nothing, written.
            If (Object.ReferenceEquals(Me.TruckIdentifierField, value) <> true) Then
                Me.TruckIdentifierField = value
                Me.RaisePropertyChanged("TruckIdentifier")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property TruckIdentifierType() As System.Nullable(Of IdentifierType)
        Get
            Return Me.TruckIdentifierTypeField
        End Get
        Set
            If (Me.TruckIdentifierTypeField.Equals(value) <> true) Then
                Me.TruckIdentifierTypeField = value
                Me.RaisePropertyChanged("TruckIdentifierType")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property VIN() As String
        Get
            Return Me.VINField
        End Get
        Set
            ' VIN is stored and written as given, with no length or format check. An empty string
            ' is written as an empty element.
            If (Object.ReferenceEquals(Me.VINField, value) <> true) Then
                Me.VINField = value
                Me.RaisePropertyChanged("VIN")
            End If
        End Set
    End Property
End Class

''' <summary>
''' Adds no members. Its distinct contract name lets the serializer tag instances with this type, so
''' they deserialize back as GenericTrailerStatus rather than TrailerStatusBase, which works only
''' because both bases list it as a known type.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GenericTrailerStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>  _
Public Class GenericTrailerStatus
    Inherits TrailerStatusBase
    
End Class
End Namespace
