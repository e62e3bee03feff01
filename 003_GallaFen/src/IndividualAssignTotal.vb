' Keeps per-type assignment settings. An outer object holds the selected type, an emulation name,
' a picture path and a list of per-type entries. Each entry owns a text template, a list of CSV
' column names and a list of sequence-to-emulation assignments. Callers reach an entry through
' puf_get_IndividualAssignList, which creates and stores the entry the first time a type is asked
' for, so AssignList grows as new type keys are requested. All three classes are marked
' Serializable, so the whole tree can be stored as one object.
Imports System.Collections.Generic
<Serializable()> _
Public Class IndividualAssignTotal
    ''' <summary>
    ''' Kept as a string; a fresh object reports "0" before any type is chosen.
    ''' </summary>
    Public Property selectedType As String = "0"
    Public Property emulationName As String = ""
    Public Property emulationPicturePath As String = ""
    ''' <summary>
    ''' Starts as an empty list, so puf_get_IndividualAssignList can search and append on a new
    ''' object without any setup.
    ''' </summary>
    Public Property AssignList As List(Of IndividualAssignListType) = New List(Of IndividualAssignListType)

    ''' <summary>
    ''' Get-or-create by type: returns the first entry whose Type equals type; otherwise it appends
    ''' a new entry with that Type and an empty template and returns it. For example, with entries
    ''' for "1" and "2", asking for "3" adds a third entry. Asking for "3" again returns that same
    ''' instance, so this method never adds a second entry for a key it already holds.
    ''' </summary>
    Public Function puf_get_IndividualAssignList(type As String) As IndividualAssignListType
        Try
            For Each item In Me.AssignList
                If item.Type = type Then Return item
            Next

            Dim x As New IndividualAssignListType
            With x
                .Type = type
                .Text_template = ""
            End With
            Me.AssignList.Add(x)
            puf_get_IndividualAssignList = x
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    <Serializable()> _
    Public Class IndividualAssignListType

        Private _type As String
        Private _text_template As String
        ''' <summary>
        ''' Both lists start empty, so a newly created entry can be filled without first assigning
        ''' them.
        ''' </summary>
        Private _IndividualAssignList As List(Of IndividualAssign) = New List(Of IndividualAssign)
        Private _CSV_Column_List As List(Of String) = New List(Of String)

        Public Property Type() As String
            Get
                Return _type
            End Get
            Set(value As String)
                _type = value
            End Set
        End Property

        Public Property IndividualAssignList() As List(Of IndividualAssign)
            Get
                Return _IndividualAssignList
            End Get
            Set(value As List(Of IndividualAssign))
                _IndividualAssignList = value
            End Set
        End Property

        Public Property Text_template() As String
            Get
                Return _text_template
            End Get
            Set(value As String)
                _text_template = value
            End Set
        End Property

        Public Property CSV_Column_List() As List(Of String)
            Get
                Return _CSV_Column_List
            End Get
            Set(value As List(Of String))
                _CSV_Column_List = value
            End Set
        End Property

        <Serializable()> _
        Public Class IndividualAssign
            Private _sequence As String
            Private _emulation As String
            Private _taltabex As String
            ''' <summary>
            ''' Defaults to "0" like selectedType; the other assignment fields stay Nothing until
            ''' set.
            ''' </summary>
            Private _textedtior As String = "0"

            Public Property Sequence() As String
                Get
                    Return _sequence
                End Get
                Set(ByVal value As String)
                    _sequence = value
                End Set
            End Property

            Public Property Emulation() As String
                Get
                    Return _emulation
                End Get
                Set(ByVal value As String)
                    _emulation = value
                End Set
            End Property

            Public Property TaltaBex() As String
                Get
                    Return _taltabex
                End Get
                Set(ByVal value As String)
                    _taltabex = value
                End Set
            End Property

            Public Property Texteditor() As String
                Get
                    Return _textedtior
                End Get
                Set(ByVal value As String)
                    _textedtior = value
                End Set
            End Property
        End Class
    End Class


End Class
