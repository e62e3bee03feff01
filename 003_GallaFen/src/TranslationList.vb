''' <summary>
''' Holds translation entries, each a pair of strings, in a form the XML serializer can read and
''' write. The array property is what gets serialized, code works through the List property, and
''' each setter rebuilds the other view.
''' </summary>
<Serializable()>
Public Class UnitTranslationList
    Private _unitTranslations As UnitTranslation()
    Private _List As List(Of UnitTranslation) = New List(Of UnitTranslation)

    Public Sub New()
        ' default constructor for the serializer
    End Sub


    <Xml.Serialization.XmlElement(GetType(UnitTranslation))>
    Public Property UnitTranslations As UnitTranslation()
        Get
            ' Rebuilt from the list on every read, so each call returns a new array; adding or
            ' removing items in it does not change the list.
            _unitTranslations = _List.ToArray
            Return _unitTranslations
        End Get
        Set(value As UnitTranslation())
            _unitTranslations = value
            ' A Nothing value leaves the previous list in place, so the next read returns the old
            ' entries.
            If Not value Is Nothing Then
                _List = _unitTranslations.ToList
            End If
        End Set
    End Property

    ''' <summary>
    ''' Left out of the XML so each entry is written once, through the array property.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property List As List(Of UnitTranslation)
        Get
            Return _List
        End Get
        Set(value As List(Of UnitTranslation))
            _List = value
            If Not value Is Nothing Then
                _unitTranslations = _List.ToArray
            End If
        End Set
    End Property

End Class

<Serializable()> _
Public Class UnitTranslation


#Region "Constructor"
    Public Sub New()
        ' default constructor for the serializer
    End Sub
#End Region

#Region "Properties"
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


#End Region

    Public Function Clone() As UnitTranslation
        Dim myClone As UnitTranslation
        ' The copy gets both string fields, and since strings are immutable, no change made
        ' through one object shows in the other.
        myClone = CType(MemberwiseClone(), UnitTranslation)
        Return myClone
    End Function

End Class
