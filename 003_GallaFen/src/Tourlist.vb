Imports System.Data.Common

<Serializable>
Public Class Tourlist
    ''' <summary>
    ''' This mirrors Stationlist. Tour is the serialized array and List is the XmlIgnore working
    ''' copy. They stay in step only because the setters and the Tour getter copy one into the
    ''' other.
    ''' </summary>
    Private _Tour As Tours()
    Private _List As List(Of Tours)

    Public Sub New()
        _List = New List(Of Tours)      'Creates the List which will be used for working
    End Sub

    ''' <summary>
    ''' Every read allocates a new array, so read it once before a loop rather than indexing Tour
    ''' repeatedly.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(Tours))>
    Public Property Tour As Tours()

        Get
            'Whenever the array gets called, update it and return it, so it will be updated correctly for external access
            _Tour = _List.ToArray
            Return _Tour

        End Get

        Set(value As Tours())
            _Tour = value

            'When the array is set (e.g. serializing), update the list 
            If value IsNot Nothing Then
                _List = value.ToList
            End If
        End Set

    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property List As List(Of Tours)
        Get
            Return _List
        End Get
        Set(value As List(Of Tours))
            _List = value

            'Whenever the list gets set, update the array so it will be serialized correctly
            If value IsNot Nothing Then
                _Tour = value.ToArray
            End If
        End Set
    End Property

End Class

<Serializable>
Public Class Tours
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

    ''' <summary>
    ''' Both fields are strings, so this shallow copy is independent of the original.
    ''' </summary>
    Public Function Clone() As Tours
        Return Me.MemberwiseClone
    End Function

End Class
