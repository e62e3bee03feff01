' Wraps lists of vehicle records for XML serialization, in a plain form (Vehicle) and a form that
' also carries account, driver and driver-card fields (VehicleWithExtensions). Each list class
' keeps a List plus an array exposed to the serializer. Reading Vehicles copies the list into a
' fresh array, and assigning Vehicles replaces the list with a copy of the array, so the List
' holds the current state. Both record classes offer Clone for a shallow copy.
Imports System.Xml.Serialization

<Serializable()> Public Class Vehiclelist
    Private _Vehicles() As Vehicle
    Private _List As New List(Of Vehicle)

    ''' <summary>
    ''' XmlElement on an array writes each vehicle as its own Vehicles element directly inside the
    ''' parent element, with no wrapper around them. On load, the serializer builds the array and
    ''' passes it to the setter.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(Vehicle))>
    Public Property Vehicles() As Vehicle()
        Get
            ' The array is rebuilt on each read, so items added through List show up here. With
            ' three vehicles in List this returns three, and after List.Add the next read returns
            ' four; an array returned earlier is not updated.
            _Vehicles = _List.ToArray
            Return _Vehicles
        End Get
        Set(ByVal value As Vehicle())
            _Vehicles = value
            ' A Nothing array leaves the current list in place. Otherwise the list becomes a new
            ' copy, so later changes to the array do not reach it.
            If value IsNot Nothing Then _List = value.ToList
        End Set
    End Property

    <XmlIgnore()>
    Public Property List() As List(Of Vehicle)
        Get
            Return _List
        End Get
        Set(ByVal value As List(Of Vehicle))
            _List = value
            ' The array is refreshed only if one was built before, but the Vehicles getter
            ' rebuilds it on every read anyway.
            If _Vehicles IsNot Nothing Then _Vehicles = value.ToArray
        End Set
    End Property
End Class

<Serializable()> Public Class Vehicle
    Private _TaltaBex As String
    Private _Emulation As String
    Public Property TaltaBex() As String
        Get
            Return _TaltaBex
        End Get
        Set(ByVal value As String)
            _TaltaBex = value
        End Set
    End Property
    Public Property Emulation() As String
        Get
            Return _Emulation
        End Get
        Set(ByVal value As String)
            _Emulation = value
        End Set
    End Property
    ''' <summary>
    ''' MemberwiseClone copies the field references. Both fields are immutable strings, so changing
    ''' a property on the clone leaves the original unchanged.
    ''' </summary>
    Public Function Clone() As Vehicle
        Return DirectCast(Me.MemberwiseClone(), Vehicle)
    End Function
End Class

<Serializable()> Public Class VehiclelistWithExtensions
    Private _Vehicles() As VehicleWithExtensions
    Private _List As New List(Of VehicleWithExtensions)

    <System.Xml.Serialization.XmlElement(GetType(VehicleWithExtensions))>
    Public Property Vehicles() As VehicleWithExtensions()
        Get
            _Vehicles = _List.ToArray
            Return _Vehicles
        End Get
        Set(ByVal value As VehicleWithExtensions())
            _Vehicles = value
            If value IsNot Nothing Then _List = value.ToList
        End Set
    End Property

    <XmlIgnore()>
    Public Property List() As List(Of VehicleWithExtensions)
        Get
            Return _List
        End Get
        Set(ByVal value As List(Of VehicleWithExtensions))
            _List = value
            If _Vehicles IsNot Nothing Then _Vehicles = value.ToArray
        End Set
    End Property
End Class

<Serializable()> Public Class VehicleWithExtensions
    Private _TaltaBex As String
    Private _Emulation As String

    ''' <summary>
    ''' KontoID is an Integer, so it is 0 until assigned or loaded, while the string fields start as
    ''' Nothing.
    ''' </summary>
    Private _KontoID As Integer
    Private _FahrerID As String
    Private _Fahrerkartennummer As String
    Public Property TaltaBex() As String
        Get
            Return _TaltaBex
        End Get
        Set(ByVal value As String)
            _TaltaBex = value
        End Set
    End Property
    Public Property Emulation() As String
        Get
            Return _Emulation
        End Get
        Set(ByVal value As String)
            _Emulation = value
        End Set
    End Property

    Public Property KontoID() As Integer
        Get
            Return _KontoID
        End Get
        Set(ByVal value As Integer)
            _KontoID = value
        End Set
    End Property

    Public Property FahrerID() As String
        Get
            Return _FahrerID
        End Get
        Set(ByVal value As String)
            _FahrerID = value
        End Set
    End Property

    Public Property Fahrerkartennummer() As String
        Get
            Return _Fahrerkartennummer
        End Get
        Set(ByVal value As String)
            _Fahrerkartennummer = value
        End Set
    End Property
    Public Function Clone() As VehicleWithExtensions
        Return DirectCast(Me.MemberwiseClone(), VehicleWithExtensions)
    End Function
End Class
