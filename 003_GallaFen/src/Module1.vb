' Holds the list types that are written to and read from XML. These are order and FMS status
' entries, each pairing a TaltaBex value with an emulation, and emulation type descriptions with
' an optional picture. Orderlist and FMSStatuslist each keep a List for code to work with. They
' expose the same data as an array marked XmlElement, which is the property the XML serializer
' reads and writes, while the List property is XmlIgnore. Emulationtype loads its Bitmap from disk
' when its picture path is set, so a deserialized entry gets its picture back without the image
' itself being stored.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.Xml.Serialization
Imports Newtonsoft.Json


''' <summary>
''' Stationsliste der Emulationen
''' </summary>
<Serializable()> _
Public Class Orderlist

    ''' <summary>
    '''   Datenablagen für die Liste
    ''' </summary>
    Private _Order() As Orders
    ''' <summary>
    ''' The List is the working copy; _Order is refreshed from it only when Order is read or List is
    ''' assigned.
    ''' </summary>
    Private _List As New List(Of Orders)
    ''' <summary>
    '''   Setzt die liste in ein Array um
    ''' </summary>
    ''' 
    <XmlElement(GetType(Orders))> _
    Public Property Order() As Orders()
        Get
            ' Rebuilt on every read, so the array is a snapshot. Replacing a slot in the returned
            ' array does not change _List, though both hold the same Orders objects.
            Me._Order = Me._List.ToArray()
            Return Me._Order
        End Get
        Set(ByVal value As Orders())
            Me._Order = value
            ' XmlSerializer assigns the collected array here after reading. Nothing leaves _List
            ' as it was, so a later read of Order still returns the earlier entries.
            If value IsNot Nothing Then
                Me._List = Me._Order.ToList()
            End If
        End Set
    End Property
    ''' <summary>
    '''   Setzt die liste in ein Array um
    ''' </summary>
    ''' 
    <XmlIgnore()> _
    Public Property List() As List(Of Orders)
        Get
            Return Me._List
        End Get
        Set(ByVal value As List(Of Orders))
            Me._List = value
            If value IsNot Nothing Then
                Me._Order = value.ToArray()
            End If
        End Set
    End Property


End Class

<Serializable()> _
Public Class Orders

    Private _TaltaBex As String
    Public Property TaltaBex() As String
        Get
            Return _TaltaBex
        End Get
        Set(ByVal value As String)
            _TaltaBex = value
        End Set
    End Property
    Private _Emulation As String
    Public Property Emulation() As String
        Get
            Return _Emulation
        End Get
        Set(ByVal value As String)
            _Emulation = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone copies both string references; because strings are immutable, setting a
    ''' property on the clone leaves the original unchanged.
    ''' </summary>
    Public Function Clone() As Orders
        Return DirectCast(Me.MemberwiseClone(), Orders)
    End Function
End Class

''' <summary>
''' Stationsliste der Emulationen
''' </summary>
<Serializable()> _
Public Class Emulationtypelist

    ''' <summary>
    '''   Datenablagen für die Liste
    ''' </summary>
    Public List_Emulationtype As List(Of Emulationtype) = New List(Of Emulationtype)

    <Serializable()> _
    Public Class Emulationtype
        Private _picture_path As String

        Public Property number As String
        Public Property name As String
        Public Property picture_path() As String
            Get
                Return _picture_path
            End Get
            Set(ByVal value As String)
                ' Only a changed path triggers a load, so setting the same path again does not
                ' reread the file. VB treats Nothing and "" as equal here, so assigning "" to a
                ' new entry does nothing.
                If value <> _picture_path Then
                    _picture_path = value
                    ' A missing file leaves picture as it was, so changing the path to a file that
                    ' does not exist keeps the previous bitmap.
                    If System.IO.File.Exists(value) Then
                        Dim bmp As New Bitmap(_picture_path)
                        picture = bmp
                    End If
                End If
            End Set
        End Property
        Public Property selected As String
        Public Property show_picture_in_list As Boolean = True
        ''' <summary>
        ''' Not written to XML; on reading, the serializer sets picture_path, and that setter
        ''' rebuilds this bitmap from the file.
        ''' </summary>
        <XmlIgnore()> _
        Public Property picture As Bitmap
        Public Property description As String
        Public Property emulation_config_description As String
    End Class

End Class

''' <summary>
''' Stationsliste für gps.ini in der Serviceversion
''' </summary>
<Serializable()> _
Public Class FMSStatuslist

    ''' <summary>
    '''   Datenablagen für die Liste
    ''' </summary>
    Private _FMSStatus() As FMSStatus
    Private _List As New List(Of FMSStatus)
    ''' <summary>
    '''   Setzt die liste in ein Array um
    ''' </summary>
    ''' 
    <XmlElement(GetType(FMSStatus))> _
    Public Property FMSStatus() As FMSStatus()
        Get
            ' Same snapshot rule as Orderlist.Order: each read copies _List into a new array.
            Me._FMSStatus = Me._List.ToArray()
            Return Me._FMSStatus
        End Get
        Set(ByVal value As FMSStatus())
            Me._FMSStatus = value
            If value IsNot Nothing Then
                Me._List = Me._FMSStatus.ToList()
            End If
        End Set
    End Property
    ''' <summary>
    '''   Setzt die liste in ein Array um
    ''' </summary>
    ''' 
    <XmlIgnore()> _
    Public Property List() As List(Of FMSStatus)
        Get
            Return Me._List
        End Get
        Set(ByVal value As List(Of FMSStatus))
            Me._List = value
            If value IsNot Nothing Then
                Me._FMSStatus = value.ToArray()
            End If
        End Set
    End Property


End Class

''' <summary>
''' Stationsupdate für gps.ini
''' </summary>
<Serializable()> _
Public Class FMSStatus


    ''' <summary>
    '''   Statusstation neu setzten
    ''' </summary>
    Private _TaltaBex As String
    Public Property TaltaBex() As String
        Get
            Return _TaltaBex
        End Get
        Set(ByVal value As String)
            _TaltaBex = value
        End Set
    End Property
    Private _Emulation As String
    Public Property Emulation() As String
        Get
            Return _Emulation
        End Get
        Set(ByVal value As String)
            _Emulation = value
        End Set
    End Property
    Private _typ As String
    Public Property Typ() As String
        Get
            Return _typ
        End Get
        Set(ByVal value As String)
            _typ = value
        End Set
    End Property

    ''' <summary>
    ''' Shallow copy; all three fields are strings, so the copy can be changed independently.
    ''' </summary>
    Public Function Clone() As FMSStatus
        Return DirectCast(Me.MemberwiseClone(), FMSStatus)
    End Function
End Class
