' Describes one selectable emulation type by number, name and a selected flag, each passed through
' its property unchanged.
Imports System.Xml.Serialization

<Serializable()>
Public Class emulation_type

    ''' <summary>
    ''' As a public field, this list is written by XML serialization as nested elements, and each
    ''' item carries its own list.
    ''' </summary>
    Public lst_emulation_type As New List(Of emulation_type)

    Private _number As String
    Private _name As String
    Private _selected As Boolean

    Public Property number() As String
        Get
            Return _number
        End Get
        Set(ByVal value As String)
            _number = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

End Class
