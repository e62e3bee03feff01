' Defines data-contract classes that DataContractSerializer maps to and from XML elements in one
' fixed contract namespace. Each class keeps nullable fields behind properties whose setters store
' a value and raise PropertyChanged only when the setter's equality check finds the value
' different. Each class also keeps elements it does not recognise in ExtensionData, so they are
' written back out when the same instance is serialized again. NovacomDoorState extends DoorStatus
' and is registered on it through KnownType, and it raises its events through the base class's
' helper. No call order is required: every member starts as Nothing, and members left unset are
' omitted from serialized output.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace AstrataPositions
    ''' <summary>
    ''' The Name and Namespace strings form the contract's identity, and the serializer matches
    ''' elements by these exact strings. Renaming the VB class is harmless, but changing either
    ''' string stops it matching the other side's payloads. Serializable also enables field-based
    ''' runtime serialization, which is separate from the data-contract path.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="TrailerConfig", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Class TrailerConfig
        Inherits Object
        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' ExtensionDataObject holds elements that DataContractSerializer read but could not map to
        ''' any member. NonSerialized keeps it out of the field-based Serializable path, so only a
        ''' data-contract round trip preserves those elements.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets field-based deserialization accept payloads that lack this field,
        ''' leaving it Nothing. Nothing throughout this class means that no value was supplied.
        ''' </summary>
        <OptionalField>
        Private EBSManufacturerField As Integer?

        <OptionalField>
        Private NumberOfCompartmentsField As Integer?

        <OptionalField>
        Private ReeferBatteryTypeField As Integer?

        <OptionalField>
        Private ReeferDataInterfaceField As Integer?

        ''' <summary>
        ''' This is the only Double field here. Double.Equals treats NaN as equal to NaN, so
        ''' assigning NaN a second time raises no event.
        ''' </summary>
        <OptionalField>
        Private ReeferFuelTankSizeField As Double?

        <OptionalField>
        Private ReeferManufacturerField As Integer?

        <OptionalField>
        Private TPMSManufacturerField As Integer?

        <OptionalField>
        Private TrailerBatteryTypeField As Integer?

        <OptionalField>
        Private TrailerManufacturerField As Integer?

        ''' <summary>
        ''' The serializer assigns this during deserialization. The setter deliberately skips change
        ''' notification, so handlers never see unknown-element bookkeeping.
        ''' </summary>
        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' EmitDefaultValue False compares the value against the default of Integer?, which is
        ''' Nothing. An unset value is therefore omitted, but 0 is still written. Members without an
        ''' Order are written in ordinal alphabetical order, and incoming elements out of that order
        ''' may end up in ExtensionData instead of the property.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False)>
        Public Property EBSManufacturer As Integer?
            Get
                Return Me.EBSManufacturerField
            End Get
            Set(value As Integer?)
                ' Nullable Equals boxes the argument, so Nothing against Nothing counts as equal
                ' and Nothing against 0 does not. For example, setting 3 over 3 is a no-op, while
                ' setting 3 over Nothing stores it and raises the event.
                If (Not Me.EBSManufacturerField.Equals(value)) Then
                    Me.EBSManufacturerField = value
                    ' The event is raised after assignment so handlers read the new value. The
                    ' literal must match the property name exactly, or bindings listening for this
                    ' property will not refresh.
                    Me.RaisePropertyChanged("EBSManufacturer")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property NumberOfCompartments As Integer?
            Get
                Return Me.NumberOfCompartmentsField
            End Get
            Set(value As Integer?)
                ' The same equality guard applies here. Setting Nothing over 4 counts as a change,
                ' so the value is cleared, the event fires, and the member then drops out of
                ' serialized output.
                If (Not Me.NumberOfCompartmentsField.Equals(value)) Then
                    Me.NumberOfCompartmentsField = value
                    Me.RaisePropertyChanged("NumberOfCompartments")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ReeferBatteryType As Integer?
            Get
                Return Me.ReeferBatteryTypeField
            End Get
            Set(value As Integer?)
                If (Not Me.ReeferBatteryTypeField.Equals(value)) Then
                    Me.ReeferBatteryTypeField = value
                    Me.RaisePropertyChanged("ReeferBatteryType")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ReeferDataInterface As Integer?
            Get
                Return Me.ReeferDataInterfaceField
            End Get
            Set(value As Integer?)
                If (Not Me.ReeferDataInterfaceField.Equals(value)) Then
                    Me.ReeferDataInterfaceField = value
                    Me.RaisePropertyChanged("ReeferDataInterface")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ReeferFuelTankSize As Double?
            Get
                Return Me.ReeferFuelTankSizeField
            End Get
            Set(value As Double?)
                ' Nullable Equals defers to Double.Equals, so 0.0 and -0.0 compare equal.
                ' Assigning -0.0 over 0.0 keeps the old field and raises nothing.
                If (Not Me.ReeferFuelTankSizeField.Equals(value)) Then
                    Me.ReeferFuelTankSizeField = value
                    Me.RaisePropertyChanged("ReeferFuelTankSize")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ReeferManufacturer As Integer?
            Get
                Return Me.ReeferManufacturerField
            End Get
            Set(value As Integer?)
                If (Not Me.ReeferManufacturerField.Equals(value)) Then
                    Me.ReeferManufacturerField = value
                    Me.RaisePropertyChanged("ReeferManufacturer")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property TPMSManufacturer As Integer?
            Get
                Return Me.TPMSManufacturerField
            End Get
            Set(value As Integer?)
                If (Not Me.TPMSManufacturerField.Equals(value)) Then
                    Me.TPMSManufacturerField = value
                    Me.RaisePropertyChanged("TPMSManufacturer")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property TrailerBatteryType As Integer?
            Get
                Return Me.TrailerBatteryTypeField
            End Get
            Set(value As Integer?)
                If (Not Me.TrailerBatteryTypeField.Equals(value)) Then
                    Me.TrailerBatteryTypeField = value
                    Me.RaisePropertyChanged("TrailerBatteryType")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property TrailerManufacturer As Integer?
            Get
                Return Me.TrailerManufacturerField
            End Get
            Set(value As Integer?)
                If (Not Me.TrailerManufacturerField.Equals(value)) Then
                    Me.TrailerManufacturerField = value
                    Me.RaisePropertyChanged("TrailerManufacturer")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every setter above raises this event, always after its field has been assigned.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters work on instances nobody
        ''' is listening to.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' EBSStatus follows the same pattern as TrailerConfig: nullable fields, guarded setters,
    ''' extension data and its own PropertyChanged event.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="EBSStatus", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Class EBSStatus
        Inherits Object
        Implements IExtensibleDataObject, INotifyPropertyChanged

        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        <OptionalField>
        Private AxleLoadSumField As Integer?

        ''' <summary>
        ''' DT is the one DateTimeOffset member in this class. Its equality rule differs from the
        ''' integer members, as the setter below shows.
        ''' </summary>
        <OptionalField>
        Private DTField As DateTimeOffset?

        <OptionalField>
        Private MileageField As Integer?

        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing omits the element, while an explicit 0 is still written.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False)>
        Public Property AxleLoadSum As Integer?
            Get
                Return Me.AxleLoadSumField
            End Get
            Set(value As Integer?)
                If (Not Me.AxleLoadSumField.Equals(value)) Then
                    Me.AxleLoadSumField = value
                    Me.RaisePropertyChanged("AxleLoadSum")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property DT As DateTimeOffset?
            Get
                Return Me.DTField
            End Get
            Set(value As DateTimeOffset?)
                ' DateTimeOffset equality compares UTC instants, not offsets. Assigning
                ' 10:00+02:00 over 08:00+00:00 counts as equal, so no event fires and the stored
                ' offset stays +00:00.
                If (Not Me.DTField.Equals(value)) Then
                    Me.DTField = value
                    Me.RaisePropertyChanged("DT")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Mileage As Integer?
            Get
                Return Me.MileageField
            End Get
            Set(value As Integer?)
                ' Integer? equality is used here, so repeating the same value is ignored and only
                ' real transitions, including to or from Nothing, raise the event.
                If (Not Me.MileageField.Equals(value)) Then
                    Me.MileageField = value
                    Me.RaisePropertyChanged("Mileage")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' KnownType lets a NovacomDoorState instance travel wherever DoorStatus is declared, with the
    ''' serializer marking the element's actual type. Without this registration, serializing the
    ''' derived instance through a DoorStatus-typed member would throw a SerializationException.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="DoorStatus", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP"), KnownType(GetType(NovacomDoorState))>
    Public Class DoorStatus
        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' Both DoorStatus and NovacomDoorState members share this one extension store, because the
        ''' subclass declares none of its own.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        <OptionalField>
        Private DTField As DateTimeOffset?

        ''' <summary>
        ''' This is the one reference-typed data field in this class, and its setter below uses a
        ''' different comparison from the nullable members.
        ''' </summary>
        <OptionalField>
        Private SealCodeField As String

        <OptionalField>
        Private SensorStateField As Integer?

        <OptionalField>
        Private ValueField As Integer?

        <OptionalField>
        Private ValueChangedField As Integer?

        ''' <summary>
        ''' In this class the event is declared before the properties. Declaration order has no
        ''' effect on serialization, which uses only DataMember members.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' DateTimeOffset equality compares instants here too, so the same moment carried with a
        ''' different offset is ignored.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False)>
        Public Property DT As DateTimeOffset?
            Get
                Return Me.DTField
            End Get
            Set(value As DateTimeOffset?)
                If (Not Me.DTField.Equals(value)) Then
                    Me.DTField = value
                    Me.RaisePropertyChanged("DT")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SealCode As String
            Get
                Return Me.SealCodeField
            End Get
            Set(value As String)
                ' ReferenceEquals compares instances, not text. A separately built string with
                ' identical characters counts as a change: it replaces the field and raises the
                ' event. Nothing over Nothing is ignored.
                If (Not Object.ReferenceEquals(Me.SealCodeField, value)) Then
                    Me.SealCodeField = value
                    Me.RaisePropertyChanged("SealCode")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SensorState As Integer?
            Get
                Return Me.SensorStateField
            End Get
            Set(value As Integer?)
                ' Nullable comparison applies here: Nothing and 0 are different values, so
                ' switching between them notifies listeners.
                If (Not Me.SensorStateField.Equals(value)) Then
                    Me.SensorStateField = value
                    Me.RaisePropertyChanged("SensorState")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Value As Integer?
            Get
                Return Me.ValueField
            End Get
            Set(newValue As Integer?)
                ' The parameter is named newValue rather than value, but it behaves the same as in
                ' the other setters.
                If (Not Me.ValueField.Equals(newValue)) Then
                    Me.ValueField = newValue
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ValueChanged As Integer?
            Get
                Return Me.ValueChangedField
            End Get
            Set(value As Integer?)
                If (Not Me.ValueChangedField.Equals(value)) Then
                    Me.ValueChangedField = value
                    Me.RaisePropertyChanged("ValueChanged")
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is Protected so that NovacomDoorState's setters can notify listeners. Visual Basic
        ''' does not let a derived class use RaiseEvent on an event declared in its base, so the
        ''' derived class has to go through this helper.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Temperature carries a Decimal value alongside two nullable integers, using the same
    ''' notify-on-change setters.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="Temperature", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Class Temperature
        Inherits Object
        Implements IExtensibleDataObject, INotifyPropertyChanged

        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        <OptionalField>
        Private LocationField As Integer?

        <OptionalField>
        Private SensorStateField As Integer?

        ''' <summary>
        ''' Decimal keeps its scale, so the serializer writes the stored representation exactly as
        ''' held, such as 2.5 or 2.50.
        ''' </summary>
        <OptionalField>
        Private ValueField As Decimal?

        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Location As Integer?
            Get
                Return Me.LocationField
            End Get
            Set(value As Integer?)
                ' Nothing and 0 are distinct, so clearing this value notifies listeners and
                ' removes it from output.
                If (Not Me.LocationField.Equals(value)) Then
                    Me.LocationField = value
                    Me.RaisePropertyChanged("Location")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SensorState As Integer?
            Get
                Return Me.SensorStateField
            End Get
            Set(value As Integer?)
                If (Not Me.SensorStateField.Equals(value)) Then
                    Me.SensorStateField = value
                    Me.RaisePropertyChanged("SensorState")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Value As Decimal?
            Get
                Return Me.ValueField
            End Get
            Set(newValue As Decimal?)
                ' Decimal.Equals compares numeric value and ignores scale. Assigning 2.50 over 2.5
                ' counts as equal, so no event fires and the field keeps 2.5.
                If (Not Me.ValueField.Equals(newValue)) Then
                    Me.ValueField = newValue
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' ReeferZone mixes nullable Decimal and Integer members with one string member, using the same
    ''' guarded setters.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="ReeferZone", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Class ReeferZone
        Inherits Object
        Implements IExtensibleDataObject, INotifyPropertyChanged

        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        <OptionalField>
        Private AlarmField As Integer?

        <OptionalField>
        Private ReturnTemperatureField As Decimal?

        <OptionalField>
        Private SetpointTemperatureField As Decimal?

        <OptionalField>
        Private StatusField As Integer?

        ''' <summary>
        ''' Strings have Nothing as their default, so EmitDefaultValue False omits a Nothing value.
        ''' An empty string is still written.
        ''' </summary>
        <OptionalField>
        Private StatusManufacturerField As String

        <OptionalField>
        Private SupplyTemperatureField As Decimal?

        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Alarm As Integer?
            Get
                Return Me.AlarmField
            End Get
            Set(value As Integer?)
                If (Not Me.AlarmField.Equals(value)) Then
                    Me.AlarmField = value
                    Me.RaisePropertyChanged("Alarm")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property ReturnTemperature As Decimal?
            Get
                Return Me.ReturnTemperatureField
            End Get
            Set(value As Decimal?)
                ' The same scale rule applies here: -18.0 over -18 compares equal and leaves the
                ' stored value unchanged.
                If (Not Me.ReturnTemperatureField.Equals(value)) Then
                    Me.ReturnTemperatureField = value
                    Me.RaisePropertyChanged("ReturnTemperature")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SetpointTemperature As Decimal?
            Get
                Return Me.SetpointTemperatureField
            End Get
            Set(value As Decimal?)
                ' The same Decimal rule applies here: any numerically equal value is ignored
                ' whatever its scale.
                If (Not Me.SetpointTemperatureField.Equals(value)) Then
                    Me.SetpointTemperatureField = value
                    Me.RaisePropertyChanged("SetpointTemperature")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property Status As Integer?
            Get
                Return Me.StatusField
            End Get
            Set(value As Integer?)
                If (Not Me.StatusField.Equals(value)) Then
                    Me.StatusField = value
                    Me.RaisePropertyChanged("Status")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property StatusManufacturer As String
            Get
                Return Me.StatusManufacturerField
            End Get
            Set(value As String)
                ' Instance comparison again: equal text in a new string object still replaces the
                ' field and raises the event.
                If (Not Object.ReferenceEquals(Me.StatusManufacturerField, value)) Then
                    Me.StatusManufacturerField = value
                    Me.RaisePropertyChanged("StatusManufacturer")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SupplyTemperature As Decimal?
            Get
                Return Me.SupplyTemperatureField
            End Get
            Set(value As Decimal?)
                ' Decimal equality applies, so only a numeric difference updates the field and
                ' notifies listeners.
                If (Not Me.SupplyTemperatureField.Equals(value)) Then
                    Me.SupplyTemperatureField = value
                    Me.RaisePropertyChanged("SupplyTemperature")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' The data contract for this class writes all DoorStatus members first and then its own two
    ''' members, each group in alphabetical order. ExtensionData, PropertyChanged and
    ''' RaisePropertyChanged are all inherited, not redeclared.
    ''' </summary>
    <Serializable, DebuggerStepThrough, GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="NovacomDoorState", Namespace:="http://schemas.datacontract.org/2004/07/QESE.QFV.Classes.QAP")>
    Public Class NovacomDoorState
        Inherits DoorStatus

        ''' <summary>
        ''' These fields add no extension data of their own. Unknown elements still land in the
        ''' inherited DoorStatus store.
        ''' </summary>
        <OptionalField>
        Private LinkStateField As Integer?

        <OptionalField>
        Private SensorStateChangedField As Integer?

        <DataMember(EmitDefaultValue:=False)>
        Public Property LinkState As Integer?
            Get
                Return Me.LinkStateField
            End Get
            Set(value As Integer?)
                If (Not Me.LinkStateField.Equals(value)) Then
                    Me.LinkStateField = value
                    ' This calls the inherited Protected helper, so subscribers to the DoorStatus
                    ' event also receive this name.
                    Me.RaisePropertyChanged("LinkState")
                End If
            End Set
        End Property

        <DataMember(EmitDefaultValue:=False)>
        Public Property SensorStateChanged As Integer?
            Get
                Return Me.SensorStateChangedField
            End Get
            Set(value As Integer?)
                If (Not Me.SensorStateChangedField.Equals(value)) Then
                    Me.SensorStateChangedField = value
                    ' Nullable comparison applies, and the literal must match the property name
                    ' for bindings to see the update.
                    Me.RaisePropertyChanged("SensorStateChanged")
                End If
            End Set
        End Property

    End Class

End Namespace
