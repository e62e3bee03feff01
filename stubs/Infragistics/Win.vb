' Stand-in for Infragistics.Win (shared enums, Appearance, ValueListItem, UIElement) and
' Infragistics.Shared.ResourceCustomizer: plain types that the controls of this stand-in use.
Namespace Infragistics.Shared
    ''' <summary>Holds customised resource strings by name (SetCustomizedString / GetCustomizedString).</summary>
    Public Class ResourceCustomizer
        Private ReadOnly _strings As New Dictionary(Of String, String)
        Public Sub SetCustomizedString(ByVal name As String, ByVal value As String)
            _strings(name) = value
        End Sub
        Public Function GetCustomizedString(ByVal name As String) As String
            Dim s As String = Nothing
            _strings.TryGetValue(name, s)
            Return s
        End Function
        Public Sub ResetAllCustomizedStrings()
            _strings.Clear()
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win
    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    Public Enum AutoCompleteMode
        [Default] = 0
        None = 1
        Append = 2
        Suggest = 3
        SuggestAppend = 4
    End Enum
    Public Enum DropDownResizeHandleStyle
        [Default] = 0
        None = 1
        VerticalResize = 2
        DiagonalResize = 3
    End Enum
    Public Enum DropDownStyle
        [Default] = 0
        DropDown = 1
        DropDownList = 2
    End Enum
    Public Enum EmbeddableElementDisplayStyle
        [Default] = 0
        Standard = 1
        System = 2
        VisualStudio2005 = 3
        Office2007 = 4
        Office2010 = 5
        Office2013 = 6
    End Enum
    Public Enum GradientAlignment
        [Default] = 0
        Element = 1
        Client = 2
        Form = 3
        Container = 4
    End Enum
    Public Enum GradientStyle
        [Default] = 0
        None = 1
        Vertical = 2
        Horizontal = 3
    End Enum
    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum
    Public Enum VAlign
        [Default] = 0
        Top = 1
        Middle = 2
        Bottom = 3
    End Enum
    Public Enum HeaderStyle
        [Default] = 0
        Standard = 1
        WindowsXPCommand = 2
    End Enum
    Public Enum TextTrimming
        [Default] = 0
        None = 1
        Character = 2
        EllipsisCharacter = 3
    End Enum
    Public Enum ToolTipDisplayStyle
        [Default] = 0
        Standard = 1
        Office2007 = 2
        WindowsVista = 3
    End Enum
    Public Enum ToolTipImage
        [Default] = 0
        None = 1
        [Error] = 2
        Info = 3
        Warning = 4
        Custom = 5
    End Enum
    Public Enum ToolTipTextStyle
        [Default] = 0
        Raw = 1
        Formatted = 2
    End Enum
    Public Enum UIElementBorderStyle
        [Default] = 0
        None = 1
        Solid = 2
        Dotted = 3
        Dashed = 4
    End Enum
    Public Enum UIElementButtonStyle
        [Default] = 0
        Button = 1
        Button3D = 2
        Flat = 3
        FlatBorderless = 4
        WindowsXPCommandButton = 5
        WindowsVistaButton = 6
        Office2007CommandButton = 7
        Office2007RibbonButton = 8
        Office2013Button = 9
    End Enum
    Public Enum ValueListSortStyle
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    ''' <summary>Bold and the other font flags of an Appearance.</summary>
    Public Class FontData
        Public Property Bold As DefaultableBoolean
        Public Property Italic As DefaultableBoolean
        Public Property Underline As DefaultableBoolean
        Public Property Name As String
        Public Property SizeInPoints As Single
    End Class

    ''' <summary>Colours, image and alignment of an element. The grid reads ForeColor, BackColor, TextHAlign and FontData.Bold when it paints cells.</summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderColor2 As Color = Color.Empty
        Public Property BorderColor3DBase As Color = Color.Empty
        Public ReadOnly Property FontData As New FontData
        Public Property ForeColor As Color = Color.Empty
        Public Property ForeColorDisabled As Color = Color.Empty
        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(ByVal value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property
        Public Property TextVAlignAsString As String
            Get
                Return TextVAlign.ToString()
            End Get
            Set(ByVal value As String)
                TextVAlign = CType([Enum].Parse(GetType(VAlign), value, True), VAlign)
            End Set
        End Property

        ''' <summary>Alignment for a WinForms cell style.</summary>
        Friend Function ToContentAlignment(ByVal fallback As DataGridViewContentAlignment) As DataGridViewContentAlignment
            Select Case TextHAlign
                Case HAlign.Left : Return DataGridViewContentAlignment.MiddleLeft
                Case HAlign.Center : Return DataGridViewContentAlignment.MiddleCenter
                Case HAlign.Right : Return DataGridViewContentAlignment.MiddleRight
            End Select
            Return fallback
        End Function

        ''' <summary>Image as a Bitmap, taken from an ImageList when Image is an index or key.</summary>
        Friend Function ResolveImage(ByVal list As ImageList) As Image
            If TypeOf Image Is Image Then Return CType(Image, Image)
            If list Is Nothing OrElse Image Is Nothing Then Return Nothing
            If TypeOf Image Is Integer AndAlso CInt(Image) >= 0 AndAlso CInt(Image) < list.Images.Count Then Return list.Images(CInt(Image))
            If TypeOf Image Is String AndAlso list.Images.ContainsKey(CStr(Image)) Then Return list.Images(CStr(Image))
            Return Nothing
        End Function
    End Class

    ''' <summary>An entry of a combo: the stored DataValue and the DisplayText shown.</summary>
    Public Class ValueListItem
        Public Sub New()
        End Sub
        Public Sub New(ByVal dataValue As Object, ByVal displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub
        Public Property Appearance As New Appearance
        Public Property DataValue As Object
        Private _displayText As String
        Public Property DisplayText As String
            Get
                If _displayText Is Nothing AndAlso DataValue IsNot Nothing Then Return DataValue.ToString()
                Return _displayText
            End Get
            Set(ByVal value As String)
                _displayText = value
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return If(DisplayText, "")
        End Function
    End Class

    ''' <summary>Items of a combo; every change is mirrored into the WinForms ComboBox that owns it.</summary>
    Public Class ValueListItemsCollection
        Implements IEnumerable(Of ValueListItem)
        Private ReadOnly _list As New List(Of ValueListItem)
        Private ReadOnly _box As ComboBox
        Friend Sub New(ByVal box As ComboBox)
            _box = box
        End Sub
        Public Function Add(ByVal item As ValueListItem) As ValueListItem
            _list.Add(item)
            If _box IsNot Nothing AndAlso _box.DataSource Is Nothing Then _box.Items.Add(item)
            Return item
        End Function
        Public Function Add(ByVal dataValue As Object) As ValueListItem
            Return Add(New ValueListItem(dataValue, Nothing))
        End Function
        Public Function Add(ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
            Return Add(New ValueListItem(dataValue, displayText))
        End Function
        Public Sub AddRange(ByVal items As ValueListItem())
            For Each i In items
                Add(i)
            Next
        End Sub
        Public Sub Clear()
            _list.Clear()
            If _box IsNot Nothing AndAlso _box.DataSource Is Nothing Then _box.Items.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As ValueListItem
            Get
                Return _list(index)
            End Get
        End Property
        Public Function IndexOf(ByVal item As ValueListItem) As Integer
            Return _list.IndexOf(item)
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ValueListItem) Implements IEnumerable(Of ValueListItem).GetEnumerator
            Return _list.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>A hit-test result: the element of a control at a point and the grid row it belongs to.</summary>
    Public Class UIElement
        Private ReadOnly _control As Control
        Private ReadOnly _context As Object
        Friend Sub New(ByVal control As Control, ByVal context As Object)
            _control = control
            _context = context
        End Sub
        Public ReadOnly Property Control As Control
            Get
                Return _control
            End Get
        End Property
        ''' <summary>The element under a point in client coordinates; its context is the grid row there, if any.</summary>
        Public Function ElementFromPoint(ByVal point As Point) As UIElement
            Dim grid = TryCast(_control, UltraWinGrid.UltraGrid)
            If grid Is Nothing Then Return New UIElement(_control, Nothing)
            ' This stub always returns a new element, even for a point outside the control, unlike
            ' Infragistics, where ElementFromPoint gives Nothing when no element lies under the
            ' point.
            Return New UIElement(_control, grid.RowFromPoint(point))
        End Function
        ''' <summary>Returns the context object when it is of the asked type (or derives from it).</summary>
        Public Function GetContext(ByVal type As Type, ByVal checkParentElements As Boolean) As Object
            ' checkParentElements is ignored in this stub: only the element's own context (here
            ' the grid row or Nothing) is tested, whereas in Infragistics a True value also
            ' searches the contexts of the parent elements.
            If _context IsNot Nothing AndAlso type.IsInstanceOfType(_context) Then Return _context
            Return Nothing
        End Function
        Public Function GetContext(ByVal type As Type) As Object
            Return GetContext(type, True)
        End Function
    End Class

    ''' <summary>Turns the small markup of formatted texts (p, b, br, …) into plain text.</summary>
    Friend Module FormattedText
        Friend Function ToPlain(ByVal formatted As String) As String
            If formatted Is Nothing Then Return ""
            Dim s = System.Text.RegularExpressions.Regex.Replace(formatted, "<br\s*/?>|</p>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = System.Text.RegularExpressions.Regex.Replace(s, "<[^>]+>", "")
            Return System.Net.WebUtility.HtmlDecode(s).Trim()
        End Function
    End Module
End Namespace
