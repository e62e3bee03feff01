' Stand-in for the layout model of Infragistics.Win.UltraWinGrid: layout, bands, columns, headers,
' override and the enums. The UltraGrid control (UltraGrid.vb) shows this model through a DataGridView.
' Layouts are saved and loaded as a plain XML format of this stand-in (see LayoutXml below).
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Infragistics.Win.UltraWinGrid
    Public Enum Activation
        AllowEdit = 0
        ActivateOnly = 1
        NoEdit = 2
        Disabled = 3
    End Enum
    Public Enum AllowAddNew
        [Default] = 0
        No = 1
        Yes = 2
        TemplateOnTop = 3
        TemplateOnBottom = 4
        FixedAddRowOnTop = 5
        FixedAddRowOnBottom = 6
    End Enum
    Public Enum AllowRowSummaries
        [Default] = 0
        [False] = 1
        [True] = 2
    End Enum
    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns = 1
        ExtendLastColumn = 2
    End Enum
    Public Enum CellClickAction
        [Default] = 0
        Edit = 1
        EditAndSelectText = 2
        RowSelect = 3
        CellSelect = 4
        ActivateCell = 5
    End Enum
    Public Enum ColumnStyle
        [Default] = 0
        Edit = 1
        CheckBox = 2
        DropDown = 3
        DropDownList = 4
        Button = 5
    End Enum
    Public Enum EditAreaDisplayStyle
        [Default] = 0
        DisplayText = 1
        DisplayTextAndPicture = 2
    End Enum
    Public Enum ExcludeFromColumnChooser
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    Public Enum FilterOperatorDefaultValue
        [Default] = 0
        Equals = 1
        NotEquals = 2
        Contains = 3
        StartsWith = 4
        [Like] = 5
    End Enum
    Public Enum FilterUIType
        [Default] = 0
        HeaderIcons = 1
        FilterRow = 2
    End Enum
    Public Enum HeaderClickAction
        [Default] = 0
        [Select] = 1
        SortSingle = 2
        SortMulti = 3
    End Enum
    <Flags>
    Public Enum PropertyCategories
        None = 0
        AppearanceCollection = 1
        Bands = 2
        ColumnFilters = 4
        General = 8
        SortedColumns = 16
        All = &HFFFF
    End Enum
    Public Enum RowEditTemplateUIType
        [Default] = 0
        None = 1
        OnEnterEditMode = 2
        OnDoubleClickRow = 3
    End Enum
    Public Enum RowSelectorHeaderStyle
        [Default] = 0
        None = 1
        ExtendRowSelector = 2
        SeparateElement = 3
        ColumnChooserButton = 4
    End Enum
    Public Enum ScrollBounds
        [Default] = 0
        ScrollToLastItem = 1
        ScrollToFill = 2
    End Enum
    Public Enum ScrollStyle
        [Default] = 0
        Deferred = 1
        Immediate = 2
    End Enum
    Public Enum SelectType
        [Default] = 0
        None = 1
        [Single] = 2
        Extended = 3
    End Enum
    Public Enum SortIndicator
        [Default] = 0
        None = 1
        Ascending = 2
        Descending = 3
        Disabled = 4
    End Enum
    <Flags>
    Public Enum SummaryDisplayAreas
        None = 0
        [Default] = 1
        Top = 2
        Bottom = 4
        BottomFixed = 8
    End Enum
    Public Enum UltraComboStyle
        DropDown = 0
        DropDownList = 1
    End Enum
    Public Enum ViewStyle
        MultiBand = 0
        SingleBand = 1
    End Enum
    Public Enum ViewStyleBand
        Vertical = 0
        Horizontal = 1
        OutlookGroupBy = 2
    End Enum

    ''' <summary>The grid's message texts (Resources.Customizer).</summary>
    Public NotInheritable Class Resources
        Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer
        Public Shared ReadOnly Property Customizer As Infragistics.Shared.ResourceCustomizer
            Get
                Return _customizer
            End Get
        End Property
    End Class

    Public Class ColumnHeader
        Friend Column As UltraGridColumn
        Private _caption As String
        Private _visiblePosition As Integer = -1
        ''' <summary>Header text; the column key until set.</summary>
        Public Property Caption As String
            Get
                Return If(_caption, If(Column IsNot Nothing, Column.Key, ""))
            End Get
            Set(ByVal value As String)
                _caption = value
                Column?.Changed()
            End Set
        End Property
        Public Property VisiblePosition As Integer
            Get
                Return _visiblePosition
            End Get
            Set(ByVal value As Integer)
                _visiblePosition = value
                Dim grid = Column?.Band?.Layout?.Grid
                If grid IsNot Nothing Then grid.MoveColumn(Column, value) Else Column?.Changed()
            End Set
        End Property
        ''' <summary>Takes the position the grid shows the column at, without moving it.</summary>
        Friend Sub TakePosition(ByVal position As Integer)
            _visiblePosition = position
        End Sub
    End Class

    Public Class UltraGridColumn
        Friend Band As UltraGridBand
        ''' <summary>True for a column that the DataSource supplies (false for one added with Columns.Add).</summary>
        Friend IsBound As Boolean
        ''' <summary>True for a column added with Columns.Add; it stays when the DataSource changes.</summary>
        Friend Unbound As Boolean
        Public Sub New(ByVal key As String)
            Me.New(key, -1)
        End Sub
        Public Sub New(ByVal key As String, ByVal index As Integer)
            Me.Key = key
            _index = index
            Header = New ColumnHeader With {.Column = Me}
        End Sub
        Public ReadOnly Property Key As String
        Private _index As Integer
        Public ReadOnly Property Index As Integer
            Get
                If Band IsNot Nothing Then Return Band.Columns.IndexOf(Me)
                Return _index
            End Get
        End Property
        Public ReadOnly Property Header As ColumnHeader
        Public Property CellAppearance As New Appearance
        Public Property DataType As Type = GetType(String)
        Public Property ExcludeFromColumnChooser As ExcludeFromColumnChooser
        Public Property FilterOperatorDefaultValue As FilterOperatorDefaultValue
        Private _hidden As Boolean, _width As Integer = 100, _format As String, _activation As Activation
        Private _editor As Object, _sort As SortIndicator, _style As ColumnStyle
        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(ByVal value As Boolean)
                _hidden = value
                Changed()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value
                Changed()
            End Set
        End Property
        Public Property Format As String
            Get
                Return _format
            End Get
            Set(ByVal value As String)
                _format = value
                Changed()
            End Set
        End Property
        Public Property CellActivation As Activation
            Get
                Return _activation
            End Get
            Set(ByVal value As Activation)
                _activation = value
                Changed()
            End Set
        End Property
        ''' <summary>Editor control used for the cells: a combo editor gives a drop-down, a text editor with buttons a button.</summary>
        Public Property EditorComponent As Object
            Get
                Return _editor
            End Get
            Set(ByVal value As Object)
                _editor = value
                Changed()
            End Set
        End Property
        Public Property SortIndicator As SortIndicator
            Get
                Return _sort
            End Get
            Set(ByVal value As SortIndicator)
                _sort = value
                If Band IsNot Nothing AndAlso Band.Layout IsNot Nothing AndAlso Band.Layout.Grid IsNot Nothing Then Band.Layout.Grid.SortBy(Me)
            End Set
        End Property
        Public Property Style As ColumnStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ColumnStyle)
                _style = value
                Changed()
            End Set
        End Property
        Friend Sub Changed()
            If Band IsNot Nothing AndAlso Band.Layout IsNot Nothing Then Band.Layout.Changed()
        End Sub
    End Class

    Public Class ColumnsCollection
        Implements IEnumerable(Of UltraGridColumn)
        Private ReadOnly _list As New List(Of UltraGridColumn)
        Private ReadOnly _band As UltraGridBand
        Friend Sub New(ByVal band As UltraGridBand)
            _band = band
        End Sub
        ''' <summary>Adds an unbound column.</summary>
        Public Function Add(ByVal key As String) As UltraGridColumn
            Return Add(key, key)
        End Function
        Public Function Add(ByVal key As String, ByVal caption As String) As UltraGridColumn
            Dim c As New UltraGridColumn(key) With {.Unbound = True}
            c.Header.Caption = caption
            Insert(c)
            _band.Layout?.Changed()
            Return c
        End Function
        Public Sub AddRange(ByVal columns As Object())
            For Each c As UltraGridColumn In columns
                Insert(c)
            Next
            _band.Layout?.Changed()
        End Sub
        Friend Sub Insert(ByVal c As UltraGridColumn)
            c.Band = _band
            _list.Add(c)
        End Sub
        Friend Sub SetAll(ByVal columns As IEnumerable(Of UltraGridColumn))
            Dim l = columns.ToList()
            _list.Clear()
            For Each c In l
                Insert(c)
            Next
        End Sub
        Friend Function Find(ByVal key As String) As UltraGridColumn
            Return _list.FirstOrDefault(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Exists(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function
        Public Function Contains(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function
        Public Function Contains(ByVal column As UltraGridColumn) As Boolean
            Return _list.Contains(column)
        End Function
        Public Function IndexOf(ByVal column As UltraGridColumn) As Integer
            Return _list.IndexOf(column)
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                Dim c = Find(key)
                If c Is Nothing Then Throw New ArgumentException("Key not found: " & key, "key")
                Return c
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return _list(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of UltraGridColumn) Implements IEnumerable(Of UltraGridColumn).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Filter conditions per column key; the grid shows only rows whose cell text contains (or equals) them.</summary>
    Public Class ColumnFiltersCollection
        Private ReadOnly _band As UltraGridBand
        Friend ReadOnly Filters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(ByVal band As UltraGridBand)
            _band = band
        End Sub
        Public Sub ClearAllFilters()
            Filters.Clear()
            _band.Layout?.Changed()
        End Sub
    End Class

    Public Class UltraGridBand
        Friend Layout As UltraGridLayout
        Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
            Me.Key = key
            Me.ParentIndex = parentIndex
            Columns = New ColumnsCollection(Me)
            ColumnFilters = New ColumnFiltersCollection(Me)
        End Sub
        Public ReadOnly Property Key As String
        Friend ReadOnly ParentIndex As Integer
        Public ReadOnly Property Index As Integer
            Get
                If Layout Is Nothing Then Return -1
                Return Layout.Bands.IndexOf(Me)
            End Get
        End Property
        Public ReadOnly Property Columns As ColumnsCollection
        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
        Public Property Override As New UltraGridOverride
        Public Property CardView As Boolean
        Public Property Hidden As Boolean
        Public Property RowEditTemplate As UltraGridRowEditTemplate
    End Class

    Public Class BandsCollection
        Implements IEnumerable(Of UltraGridBand)
        Private ReadOnly _list As New List(Of UltraGridBand)
        Private ReadOnly _layout As UltraGridLayout
        Friend Sub New(ByVal layout As UltraGridLayout)
            _layout = layout
        End Sub
        Friend Sub Add(ByVal band As UltraGridBand)
            band.Layout = _layout
            _list.Add(band)
        End Sub
        Friend Sub Clear()
            _list.Clear()
        End Sub
        Public Function IndexOf(ByVal band As UltraGridBand) As Integer
            Return _list.IndexOf(band)
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                ' An unbound grid still has its root band (no columns yet).
                If index = 0 AndAlso _list.Count = 0 Then Return _layout.EnsureBand(0, "")
                Return _list(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridBand
            Get
                Return _list.First(Function(b) String.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of UltraGridBand) Implements IEnumerable(Of UltraGridBand).GetEnumerator
            Return _list.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>Bands written by the form designer; they become the layout's bands.</summary>
    Public Class BandsSerializer
        Private ReadOnly _layout As UltraGridLayout
        Friend Sub New(ByVal layout As UltraGridLayout)
            _layout = layout
        End Sub
        Public Sub Add(ByVal band As UltraGridBand)
            _layout.Bands.Add(band)
            _layout.Changed()
        End Sub
    End Class

    Public Class GroupByBox
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property PromptAppearance As New Appearance
        Public Property Hidden As Boolean
    End Class

    ''' <summary>Behaviour and appearance defaults of the grid; the grid applies the behaviour ones.</summary>
    Public Class UltraGridOverride
        Friend Layout As UltraGridLayout
        Public Property ActiveCardCaptionAppearance As New Appearance
        Public Property ActiveCellAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property CardAreaAppearance As New Appearance
        Public Property CardCaptionAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property FilterRowAppearance As New Appearance
        Public Property FixedHeaderAppearance As New Appearance
        Public Property GroupByRowAppearance As New Appearance
        Public Property HeaderAppearance As New Appearance
        Public Property HotTrackHeaderAppearance As New Appearance
        Public Property RowAppearance As New Appearance
        Public Property RowSelectorHeaderAppearance As New Appearance
        Public Property SelectedRowAppearance As New Appearance
        Public Property TemplateAddRowAppearance As New Appearance
        Public Property AllowRowSummaries As AllowRowSummaries
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellPadding As Integer
        Public Property FilterOperatorDefaultValue As FilterOperatorDefaultValue
        Public Property FilterRowPrompt As String
        Public Property FilterRowSpacingAfter As Integer
        Public Property FilterUIType As FilterUIType
        Public Property HeaderStyle As HeaderStyle
        Public Property RowEditTemplateUIType As RowEditTemplateUIType
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property SummaryDisplayArea As SummaryDisplayAreas
        Public Property WrapHeaderText As DefaultableBoolean
        Private _addNew As AllowAddNew, _delete As DefaultableBoolean, _click As CellClickAction
        Private _headerClick As HeaderClickAction, _selectRow As SelectType, _rowSelectors As DefaultableBoolean
        Public Property AllowAddNew As AllowAddNew
            Get
                Return _addNew
            End Get
            Set(ByVal value As AllowAddNew)
                _addNew = value
                Layout?.Changed()
            End Set
        End Property
        Public Property AllowDelete As DefaultableBoolean
            Get
                Return _delete
            End Get
            Set(ByVal value As DefaultableBoolean)
                _delete = value
                Layout?.Changed()
            End Set
        End Property
        Public Property CellClickAction As CellClickAction
            Get
                Return _click
            End Get
            Set(ByVal value As CellClickAction)
                _click = value
                Layout?.Changed()
            End Set
        End Property
        Public Property HeaderClickAction As HeaderClickAction
            Get
                Return _headerClick
            End Get
            Set(ByVal value As HeaderClickAction)
                _headerClick = value
                Layout?.Changed()
            End Set
        End Property
        Public Property SelectTypeRow As SelectType
            Get
                Return _selectRow
            End Get
            Set(ByVal value As SelectType)
                _selectRow = value
                Layout?.Changed()
            End Set
        End Property
        Public Property RowSelectors As DefaultableBoolean
            Get
                Return _rowSelectors
            End Get
            Set(ByVal value As DefaultableBoolean)
                _rowSelectors = value
                Layout?.Changed()
            End Set
        End Property
    End Class

    ''' <summary>The layout of a grid or combo: bands with their columns, override and the layout-wide settings.</summary>
    Public Class UltraGridLayout
        Friend Grid As UltraGrid
        Private _suspend As Integer
        Friend Sub New(ByVal grid As UltraGrid)
            Me.Grid = grid
            Bands = New BandsCollection(Me)
            BandsSerializer = New BandsSerializer(Me)
            Override = New UltraGridOverride With {.Layout = Me}
        End Sub
        Public ReadOnly Property Bands As BandsCollection
        Public ReadOnly Property BandsSerializer As BandsSerializer
        Public ReadOnly Property Override As UltraGridOverride
        Public Property Appearance As New Appearance
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property UseFixedHeaders As Boolean
        Public Property ViewStyle As ViewStyle
        Public Property ViewStyleBand As ViewStyleBand
        Private _autoFit As AutoFitStyle
        Public Property AutoFitStyle As AutoFitStyle
            Get
                Return _autoFit
            End Get
            Set(ByVal value As AutoFitStyle)
                _autoFit = value
                Changed()
            End Set
        End Property
        ''' <summary>The element of the whole grid, for hit tests (ElementFromPoint).</summary>
        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement(Grid, Nothing)
            End Get
        End Property

        Friend Sub Changed()
            If _suspend = 0 AndAlso Grid IsNot Nothing Then Grid.SyncLayout()
        End Sub
        ''' <summary>True while a layout file is being applied.</summary>
        Friend ReadOnly Property Loading As Boolean
            Get
                Return _suspend > 0
            End Get
        End Property

        ''' <summary>Band 0, made when the layout has none yet.</summary>
        Friend Function EnsureBand(ByVal index As Integer, ByVal key As String) As UltraGridBand
            While Bands.Count <= index
                Bands.Add(New UltraGridBand(If(Bands.Count = index, key, ""), Bands.Count - 1))
            End While
            Return Bands(index)
        End Function

        ''' <summary>
        ''' The categories argument is ignored in this stub, so every non-default property, each
        ''' band with its columns and the filters are always written; the Infragistics layout saves
        ''' only the property categories that are passed.
        ''' </summary>
        Public Sub SaveAsXml(ByVal stream As Stream, ByVal categories As PropertyCategories)
            Using w = Xml.XmlWriter.Create(stream, New Xml.XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False), .Indent = True})
                LayoutXml.Write(Me).Save(w)
            End Using
        End Sub
        Public Sub SaveAsXml(ByVal filename As String)
            Using f = File.Create(filename)
                SaveAsXml(f, PropertyCategories.All)
            End Using
        End Sub
        ''' <summary>
        ''' The categories argument is ignored here, and the whole file is applied, bands, columns
        ''' and filters included; the Infragistics layout loads only the property categories that
        ''' are passed.
        ''' </summary>
        Public Sub LoadFromXml(ByVal stream As Stream, ByVal categories As PropertyCategories)
            Apply(XDocument.Load(stream), True)
        End Sub
        Public Sub LoadFromXml(ByVal filename As String)
            Apply(XDocument.Load(filename), True)
        End Sub
        Friend Sub Apply(ByVal doc As XDocument, ByVal withColumns As Boolean)
            _suspend += 1
            Try
                LayoutXml.Read(doc.Root, Me, withColumns)
            Finally
                _suspend -= 1
            End Try
            Changed()
        End Sub
    End Class

    ''' <summary>
    ''' The layout file format of this stand-in: one element per object, scalar properties as attributes
    ''' (enums by name, colours as ARGB hex), nested appearances as child elements:
    ''' &lt;Layout ViewStyleBand=".."&gt;&lt;Override ..&gt;&lt;HeaderAppearance ForeColor=".."/&gt;&lt;/Override&gt;
    ''' &lt;Band Index="0" Key=".."&gt;&lt;Column Key=".." Hidden="True" Width=".."&gt;&lt;Header Caption=".." VisiblePosition=".."/&gt;&lt;/Column&gt;&lt;/Band&gt;&lt;/Layout&gt;
    ''' </summary>
    Friend Module LayoutXml
        Private Function IsScalar(ByVal t As Type) As Boolean
            Return t.IsEnum OrElse t.IsPrimitive OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Color)
        End Function
        Private Function ToText(ByVal v As Object) As String
            If TypeOf v Is Color Then Return CType(v, Color).ToArgb().ToString("X8")
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function
        Private Function FromText(ByVal s As String, ByVal t As Type) As Object
            If t.IsEnum Then Return [Enum].Parse(t, s, True)
            If t Is GetType(Color) Then Return Color.FromArgb(Integer.Parse(s, Globalization.NumberStyles.HexNumber))
            Return Convert.ChangeType(s, t, Globalization.CultureInfo.InvariantCulture)
        End Function
        Private Function Props(ByVal t As Type) As IEnumerable(Of PropertyInfo)
            Return t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.GetIndexParameters().Length = 0)
        End Function
        ''' <summary>Element with the scalar properties of obj as attributes and its Appearance/Header/Override/FontData properties as children.</summary>
        ''' <summary>A fresh object of the type, to leave out values that are still at their default.</summary>
        Private Function DefaultOf(ByVal t As Type) As Object
            If t Is GetType(UltraGridLayout) Then Return New UltraGridLayout(Nothing)
            If t Is GetType(UltraGridBand) Then Return New UltraGridBand("", 0)
            If t Is GetType(UltraGridColumn) Then Return New UltraGridColumn("")
            Return Activator.CreateInstance(t, True)
        End Function
        Friend Function WriteObj(ByVal name As String, ByVal obj As Object) As XElement
            Dim el As New XElement(name)
            Dim dflt = DefaultOf(obj.GetType())
            For Each p In Props(obj.GetType())
                If p.Name.EndsWith("AsString") Then Continue For
                If p.CanWrite AndAlso IsScalar(p.PropertyType) Then
                    Dim v = p.GetValue(obj, Nothing)
                    If v IsNot Nothing AndAlso Not v.Equals(p.GetValue(dflt, Nothing)) Then el.SetAttributeValue(p.Name, ToText(v))
                ElseIf p.PropertyType Is GetType(Appearance) OrElse p.PropertyType Is GetType(ColumnHeader) OrElse p.PropertyType Is GetType(FontData) OrElse p.PropertyType Is GetType(UltraGridOverride) Then
                    Dim v = p.GetValue(obj, Nothing)
                    If v IsNot Nothing Then
                        Dim child = WriteObj(p.Name, v)
                        If child.HasAttributes OrElse child.HasElements Then el.Add(child)
                    End If
                End If
            Next
            Return el
        End Function
        Friend Sub ReadObj(ByVal el As XElement, ByVal obj As Object)
            For Each a In el.Attributes()
                Dim p = obj.GetType().GetProperty(a.Name.LocalName)
                If p IsNot Nothing AndAlso p.CanWrite AndAlso IsScalar(p.PropertyType) Then p.SetValue(obj, FromText(a.Value, p.PropertyType), Nothing)
            Next
            For Each c In el.Elements()
                Dim p = obj.GetType().GetProperty(c.Name.LocalName)
                If p IsNot Nothing AndAlso Not IsScalar(p.PropertyType) AndAlso p.GetIndexParameters().Length = 0 Then
                    Dim v = p.GetValue(obj, Nothing)
                    If v IsNot Nothing Then ReadObj(c, v)
                End If
            Next
        End Sub
        Friend Function Write(ByVal layout As UltraGridLayout) As XDocument
            Dim root = WriteObj("Layout", layout)
            For Each b In layout.Bands
                Dim be = WriteObj("Band", b)
                be.SetAttributeValue("Index", b.Index)
                be.SetAttributeValue("Key", b.Key)
                For Each c In b.Columns
                    Dim ce = WriteObj("Column", c)
                    ce.SetAttributeValue("Key", c.Key)
                    be.Add(ce)
                Next
                For Each f In b.ColumnFilters.Filters
                    be.Add(New XElement("Filter", New XAttribute("Key", f.Key), New XAttribute("Value", f.Value)))
                Next
                root.Add(be)
            Next
            Return New XDocument(root)
        End Function
        ''' <summary>Applies a layout element; columns named in it are created when missing, so a layout can be loaded before the data.</summary>
        Friend Sub Read(ByVal root As XElement, ByVal layout As UltraGridLayout, ByVal withColumns As Boolean)
            For Each a In root.Attributes()
                Dim p = GetType(UltraGridLayout).GetProperty(a.Name.LocalName)
                If p IsNot Nothing AndAlso p.CanWrite AndAlso IsScalar(p.PropertyType) Then p.SetValue(layout, FromText(a.Value, p.PropertyType), Nothing)
            Next
            For Each c In root.Elements().Where(Function(x) x.Name.LocalName <> "Band")
                Dim p = GetType(UltraGridLayout).GetProperty(c.Name.LocalName)
                If p IsNot Nothing Then ReadObj(c, p.GetValue(layout, Nothing))
            Next
            If Not withColumns Then Return
            For Each be In root.Elements("Band")
                Dim index = CInt(be.Attribute("Index").Value)
                Dim band = layout.EnsureBand(index, CStr(be.Attribute("Key")))
                ReadObj(be, band)
                Dim ordered As New List(Of UltraGridColumn)
                For Each ce In be.Elements("Column")
                    Dim key = ce.Attribute("Key").Value
                    Dim col = band.Columns.Find(key)
                    If col Is Nothing Then col = New UltraGridColumn(key)
                    ReadObj(ce, col)
                    ordered.Add(col)
                Next
                ordered.AddRange(band.Columns.Where(Function(c) Not ordered.Contains(c)))
                band.Columns.SetAll(ordered)
                band.ColumnFilters.Filters.Clear()
                For Each fe In be.Elements("Filter")
                    band.ColumnFilters.Filters(fe.Attribute("Key").Value) = fe.Attribute("Value").Value
                Next
            Next
        End Sub
    End Module
End Namespace
