' Keeps a collection of file exception records in a form that both code and XML serialization can
' use. Callers work with the List, while the serializer reads and writes the FileExceptions array.
' Each accessor copies between the two, so the list stays the working store and the array is
' rebuilt from it on every read.
Imports System.Data.Common

<Serializable> _
Public Class FileExceptionList

    Private _FileExceptions As FileException()
    Private _List As List(Of FileException)

    Public Sub New()
        ' Creating the list here lets the FileExceptions getter call ToArray on a freshly
        ' constructed object; an empty list yields an empty array and so no elements in the XML.
        _List = New List(Of FileException)      'Creates the List which will be used for working
    End Sub

    <Xml.Serialization.XmlIgnore> _
    Public Property List As List(Of FileException)
        Get
            Return _List
        End Get
        Set(value As List(Of FileException))
            _List = value

            'Whenever the list gets set, update the array so it will be serialized correctly
            If value IsNot Nothing Then
                _FileExceptions = value.ToArray
            End If
        End Set
    End Property

    <Xml.Serialization.XmlElement(Type:=GetType(FileException))> _
    Public Property FileExceptions As FileException()

        Get
            'Whenever the array gets called, update it and return it, so it will be updated correctly for external access
            _FileExceptions = _List.ToArray
            Return _FileExceptions
        End Get

        Set(value As FileException())
            _FileExceptions = value

            'When the array is set (e.g. serializing), update the list 
            If value IsNot Nothing Then
                ' On deserialization the array is assigned here and the list is rebuilt from it; a
                ' Nothing value keeps the existing list.
                _List = value.ToList
            End If

        End Set

    End Property


    <Serializable> _
    Public Class FileException


        Private _order As String
        Public Property order() As String
            Get
                Return _order
            End Get
            Set(value As String)
                _order = value
            End Set

        End Property

        Private _extension As String
        Public Property [extension]() As String
            Get
                Return _extension
            End Get
            Set(value As String)
                _extension = value
            End Set
        End Property

        Private _filename As String
        Public Property filename() As String
            Get
                Return _filename
            End Get
            Set(value As String)
                _filename = value
            End Set
        End Property

        Private _destinationpath As String
        Public Property destinationpath() As String
            Get
                Return _destinationpath
            End Get
            Set(value As String)
                _destinationpath = value
            End Set
        End Property

        Private _movecopy As String
        Public Property movecopy() As String
            Get
                Return _movecopy
            End Get
            Set(value As String)
                _movecopy = value
            End Set
        End Property

        Private _devicename As String
        Public Property devicename() As String
            Get
                Return _devicename
            End Get
            Set(value As String)
                _devicename = value
            End Set
        End Property

    End Class

End Class
