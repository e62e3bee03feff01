Imports System.Data.Common

<Serializable>
Public Class Stationlist
    ''' <summary>
    ''' This uses the same pairing as FileExceptionList. Station is the array XmlSerializer reads
    ''' and writes, and List is the working copy.
    ''' </summary>
    Private _Station As Stations()
    Private _List As List(Of Stations)

    Public Sub New()
        _List = New List(Of Stations)      'Creates the List which will be used for working
    End Sub

    ''' <summary>
    ''' Each read returns a fresh copy of the list. Assigning into its slots does not change the
    ''' stations, so edit List or set a whole new array instead.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(Stations))>
    Public Property Station As Stations()

        Get
            'Whenever the array gets called, update it and return it, so it will be updated correctly for external access
            _Station = _List.ToArray
            Return _Station

        End Get

        Set(value As Stations())
            _Station = value

            'When the array is set (e.g. serializing), update the list 
            If value IsNot Nothing Then
                _List = value.ToList
            End If
        End Set

    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property List As List(Of Stations)
        Get
            Return _List
        End Get
        Set(value As List(Of Stations))
            _List = value

            'Whenever the list gets set, update the array so it will be serialized correctly
            If value IsNot Nothing Then
                _Station = value.ToArray
            End If
        End Set
    End Property

End Class

<Serializable>
Public Class Stations
    Private _TaltaBex As String
    Public Property TaltaBex() As String
        Get
            Return _TaltaBex
        End Get
        Set(value As String)
            _TaltaBex = value
        End Set
    End Property

    Private _Emulation As String
    Public Property Emulation() As String
        Get
            Return _Emulation
        End Get
        Set(value As String)
            _Emulation = value
        End Set
    End Property

    Private _typ As String
    Public Property Typ() As String
        Get
            Return _typ
        End Get
        Set(value As String)
            _typ = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone copies the fields shallowly. Every field is an immutable string, so editing
    ''' the clone never changes the original.
    ''' </summary>
    Public Function Clone() As Stations
        Return Me.MemberwiseClone
    End Function

End Class
