' Stand-in for the controls of Infragistics.Win.UltraWinGrid: UltraGrid (a DataGridView that shows and
' edits its DataSource through the layout model of Grid.vb), its rows, cells, selection and event args,
' UltraCombo (a ComboBox with a layout) and UltraGridRowEditTemplate (a panel shown as a dialog for a row).
Imports System.Xml.Linq
Imports Infragistics.Win.UltraWinEditors

Namespace Infragistics.Win.UltraWinGrid
    Public Class CellEventArgs
        Inherits EventArgs
        Public Sub New(ByVal cell As UltraGridCell)
            Me.Cell = cell
        End Sub
        Public ReadOnly Property Cell As UltraGridCell
    End Class
    Public Class RowEventArgs
        Inherits EventArgs
        Public Sub New(ByVal row As UltraGridRow)
            Me.Row = row
        End Sub
        Public ReadOnly Property Row As UltraGridRow
    End Class
    Public Class InitializeRowEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As UltraGridRow, ByVal reInitialize As Boolean)
            MyBase.New(row)
            Me.ReInitialize = reInitialize
        End Sub
        Public ReadOnly Property ReInitialize As Boolean
    End Class
    Public Class DoubleClickRowEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As UltraGridRow)
            MyBase.New(row)
        End Sub
    End Class

    Public Class UltraGridCell
        Private ReadOnly _activation As Activation
        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub
        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn
        Private ReadOnly Property Grid As UltraGrid
            Get
                Return Row.Grid
            End Get
        End Property
        Friend Function DgvCell() As DataGridViewCell
            Dim dc = Grid.DgvColumn(Column.Key)
            If dc Is Nothing Then Return Nothing
            Return Row.DgvRow.Cells(dc.Index)
        End Function
        ''' <summary>The cell's value; a bound cell writes through to the list object.</summary>
        Public Property Value As Object
            Get
                Dim item = Row.ListObject
                If item IsNot Nothing AndAlso Column.IsBound Then
                    Dim pd = TypeDescriptor.GetProperties(item).Find(Column.Key, True)
                    If pd IsNot Nothing Then Return pd.GetValue(item)
                End If
                Dim c = DgvCell()
                Return If(c Is Nothing, Nothing, c.Value)
            End Get
            Set(ByVal v As Object)
                Dim item = Row.ListObject
                If item IsNot Nothing AndAlso Column.IsBound Then
                    Dim pd = TypeDescriptor.GetProperties(item).Find(Column.Key, True)
                    If pd IsNot Nothing AndAlso Not pd.IsReadOnly Then
                        Dim t = If(Nullable.GetUnderlyingType(pd.PropertyType), pd.PropertyType)
                        pd.SetValue(item, If(v Is Nothing OrElse TypeOf v Is DBNull OrElse t.IsInstanceOfType(v), v, Convert.ChangeType(v, t)))
                        Grid.InvalidateRow(Row.Index)
                        Grid.OnCellUpdated(Me)
                        Return
                    End If
                End If
                Dim c = DgvCell()
                If c IsNot Nothing Then c.Value = v
            End Set
        End Property
        ''' <summary>The shown text; while the cell is being edited, the edited text.</summary>
        Public ReadOnly Property Text As String
            Get
                Dim c = DgvCell()
                If c Is Nothing Then Return ""
                Return Convert.ToString(If(c Is Grid.CurrentCell AndAlso Grid.IsCurrentCellInEditMode, c.EditedFormattedValue, c.FormattedValue))
            End Get
        End Property
        ''' <summary>NoEdit, ActivateOnly and Disabled make the cell read-only.</summary>
        Public Property Activation As Activation
            Get
                Dim c = DgvCell()
                ' A cell set to ActivateOnly or Disabled reads back as NoEdit or as the column's
                ' setting, not as the value set. All three only make the cell read-only, so it can
                ' still be entered and selected. The library keeps the value set, and a Disabled
                ' cell takes no focus there.
                Return If(c IsNot Nothing AndAlso c.ReadOnly AndAlso Column.CellActivation = Activation.AllowEdit, Activation.NoEdit, Column.CellActivation)
            End Get
            Set(ByVal value As Activation)
                Dim c = DgvCell()
                If c IsNot Nothing Then c.ReadOnly = (value <> Activation.AllowEdit)
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Dim c = DgvCell()
                Return c IsNot Nothing AndAlso c.Selected
            End Get
            Set(ByVal value As Boolean)
                Dim c = DgvCell()
                If c IsNot Nothing Then c.Selected = value
            End Set
        End Property
    End Class

    Public Class CellsCollection
        Private ReadOnly _row As UltraGridRow
        Private ReadOnly _cells As New Dictionary(Of UltraGridColumn, UltraGridCell)
        Friend Sub New(ByVal row As UltraGridRow)
            _row = row
        End Sub
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                Return Item(_row.Grid.DisplayLayout.Bands(0).Columns(key))
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                Return Item(_row.Grid.DisplayLayout.Bands(0).Columns(index))
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
            Get
                Dim c As UltraGridCell = Nothing
                If Not _cells.TryGetValue(column, c) Then
                    c = New UltraGridCell(_row, column)
                    _cells(column) = c
                End If
                Return c
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _row.Grid.DisplayLayout.Bands(0).Columns.Count
            End Get
        End Property
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly DgvRow As DataGridViewRow
        Friend Sub New(ByVal grid As UltraGrid, ByVal row As DataGridViewRow)
            Me.Grid = grid
            DgvRow = row
            Cells = New CellsCollection(Me)
        End Sub
        Public ReadOnly Property Cells As CellsCollection
        Public ReadOnly Property Index As Integer
            Get
                Return DgvRow.Index
            End Get
        End Property
        Public ReadOnly Property Band As UltraGridBand
            Get
                Return Grid.DisplayLayout.Bands(0)
            End Get
        End Property
        ''' <summary>False for the add-row at the end of the grid.</summary>
        Public ReadOnly Property IsDataRow As Boolean
            Get
                Return Not DgvRow.IsNewRow
            End Get
        End Property
        ''' <summary>The list object shown in the row.</summary>
        Public ReadOnly Property ListObject As Object
            Get
                If DgvRow.IsNewRow OrElse DgvRow.Index < 0 Then Return Nothing
                Return DgvRow.DataBoundItem
            End Get
        End Property
        Public Property Hidden As Boolean
            Get
                Return Not DgvRow.Visible
            End Get
            Set(ByVal value As Boolean)
                DgvRow.Visible = Not value
            End Set
        End Property
        ''' <summary>Opens the band's row edit template for this row.</summary>
        Public Sub ShowEditTemplate()
            If Band.RowEditTemplate IsNot Nothing Then Band.RowEditTemplate.ShowFor(Me)
        End Sub
    End Class

    Public Class RowsCollection
        Implements IEnumerable(Of UltraGridRow)
        Private ReadOnly _grid As UltraGrid
        Friend Sub New(ByVal grid As UltraGrid)
            _grid = grid
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _grid.BaseRows.Count - If(_grid.AllowUserToAddRows AndAlso _grid.BaseRows.Count > 0, 1, 0)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return _grid.RowOf(_grid.BaseRows(index))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of UltraGridRow) Implements IEnumerable(Of UltraGridRow).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A row of a grid bound to a list of strings.</summary>
    Public Class StringListItem
        Public Property Value As String
    End Class

    Public Class SelectedRowsCollection
        Implements IEnumerable(Of UltraGridRow)
        Private ReadOnly _rows As List(Of UltraGridRow)
        Friend Sub New(ByVal rows As IEnumerable(Of UltraGridRow))
            _rows = rows.ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _rows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return _rows(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of UltraGridRow) Implements IEnumerable(Of UltraGridRow).GetEnumerator
            Return _rows.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _rows.GetEnumerator()
        End Function
    End Class

    Public Class Selected
        Private ReadOnly _grid As UltraGrid
        Friend Sub New(ByVal grid As UltraGrid)
            _grid = grid
        End Sub
        ''' <summary>The selected data rows, in grid order.</summary>
        Public ReadOnly Property Rows As SelectedRowsCollection
            Get
                ' Rows of selected cells count here as selected rows, whereas the library keeps
                ' selected cells in Selected.Cells, apart from Selected.Rows.
                Dim idx = _grid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index) _
                    .Union(_grid.SelectedCells.Cast(Of DataGridViewCell).Select(Function(c) c.RowIndex)).Distinct().OrderBy(Function(i) i)
                Return New SelectedRowsCollection(idx.Where(Function(i) i >= 0 AndAlso Not _grid.BaseRows(i).IsNewRow).Select(Function(i) _grid.RowOf(_grid.BaseRows(i))))
            End Get
        End Property
    End Class

    ''' <summary>DataGridView showing the DataSource as band 0 of DisplayLayout; column and override settings of the layout are applied to it.</summary>
    Public Class UltraGrid
        Inherits DataGridView
        Private ReadOnly _layout As UltraGridLayout
        Private ReadOnly _rows As RowsCollection
        Private ReadOnly _rowMap As New Dictionary(Of DataGridViewRow, UltraGridRow)
        Private _dataSource As Object
        Private _syncing, _binding As Boolean
        Private _lastActive As Integer = -2
        Private _dragStart As Point = Point.Empty

        Public Sub New()
            _layout = New UltraGridLayout(Me)
            _rows = New RowsCollection(Me)
            AutoGenerateColumns = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            BackgroundColor = SystemColors.Window
            SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return _layout
            End Get
        End Property
        ''' <summary>
        ''' Only stored; no shown code reads it, so images from this list are not drawn by this
        ''' stub.
        ''' </summary>
        Public Property ImageList As ImageList
        Public Shadows ReadOnly Property Rows As RowsCollection
            Get
                Return _rows
            End Get
        End Property
        Friend ReadOnly Property BaseRows As DataGridViewRowCollection
            Get
                Return MyBase.Rows
            End Get
        End Property
        Public ReadOnly Property Selected As Selected
            Get
                Return New Selected(Me)
            End Get
        End Property

        Public Event AfterCellUpdate(ByVal sender As Object, ByVal e As CellEventArgs)
        Public Event AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs)
        Public Event AfterRowInsert(ByVal sender As Object, ByVal e As RowEventArgs)
        Public Event CellChange(ByVal sender As Object, ByVal e As CellEventArgs)
        Public Event DoubleClickRow(ByVal sender As Object, ByVal e As DoubleClickRowEventArgs)
        Public Event InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Public Event SelectionDrag(ByVal sender As Object, ByVal e As CancelEventArgs)

        Friend Function RowOf(ByVal r As DataGridViewRow) As UltraGridRow
            Dim w As UltraGridRow = Nothing
            If Not _rowMap.TryGetValue(r, w) Then
                w = New UltraGridRow(Me, r)
                _rowMap(r) = w
            End If
            Return w
        End Function
        Friend Function RowFromPoint(ByVal p As Point) As UltraGridRow
            Dim h = HitTest(p.X, p.Y)
            If h.RowIndex < 0 Then Return Nothing
            Return RowOf(MyBase.Rows(h.RowIndex))
        End Function
        Friend Function DgvColumn(ByVal key As String) As DataGridViewColumn
            Return MyBase.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) String.Equals(c.Name, key, StringComparison.OrdinalIgnoreCase))
        End Function
        Private Function ModelColumn(ByVal dc As DataGridViewColumn) As UltraGridColumn
            If _layout.Bands.Count = 0 Then Return Nothing
            Return _layout.Bands(0).Columns.Find(dc.Name)
        End Function

        ''' <summary>The list shown; setting it builds band 0 (and child bands for list properties) from the list's properties.</summary>
        Public Shadows Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(ByVal value As Object)
                If _list IsNot Nothing Then RemoveHandler _list.ListChanged, AddressOf List_ListChanged
                _list = TryCast(If(value Is Nothing, Nothing, ListBindingHelper.GetList(value)), IBindingList)
                If _list IsNot Nothing Then AddHandler _list.ListChanged, AddressOf List_ListChanged
                _dataSource = value
                ' A list of strings shows one column "Value", as in the grid stood in for.
                If TypeOf value Is IEnumerable(Of String) Then value = CType(value, IEnumerable(Of String)).Select(Function(x) New StringListItem With {.Value = x}).ToList()
                _binding = True
                Try
                    _rowMap.Clear()
                    _lastActive = -2
                    If value IsNot Nothing Then BuildBands(value)
                    If BindingContext Is Nothing Then BindingContext = New BindingContext
                    MyBase.DataSource = value
                Finally
                    _binding = False
                End Try
                SyncLayout()
                ' As in the grid stood in for, the bound rows are initialized when they are first shown.
                _initPending = True
                FollowCurrentRow()
            End Set
        End Property

        Private _list As IBindingList
        Private _initPending As Boolean

        ''' <summary>After a change of the list (once the DataGridView has shown it) the rows are initialized again.</summary>
        Private Sub List_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If _binding Then Return
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub() AfterListChanged(e))) Else AfterListChanged(e)
        End Sub

        Private Sub AfterListChanged(ByVal e As ListChangedEventArgs)
            If e.ListChangedType = ListChangedType.ItemChanged Then
                If e.NewIndex >= 0 AndAlso e.NewIndex < MyBase.Rows.Count AndAlso Not MyBase.Rows(e.NewIndex).IsNewRow Then RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(RowOf(MyBase.Rows(e.NewIndex)), True))
                Return
            End If
            SyncLayout()
            InitializeAllRows(True)
        End Sub

        Private Shared Function IsChildList(ByVal t As Type) As Boolean
            Return t IsNot GetType(String) AndAlso Not t.IsArray AndAlso GetType(IList).IsAssignableFrom(t)
        End Function

        Private Sub BuildBands(ByVal source As Object)
            Dim band = _layout.EnsureBand(0, ListBindingHelper.GetListName(source, Nothing))
            Dim cols As New List(Of UltraGridColumn)
            Dim childIndex = 1
            For Each pd As PropertyDescriptor In ListBindingHelper.GetListItemProperties(source)
                ' Child bands get columns, but only band 0 is ever shown. The library shows each
                ' parent row's child rows beneath it.
                If IsChildList(pd.PropertyType) Then
                    Dim child = _layout.EnsureBand(childIndex, pd.Name)
                    childIndex += 1
                    child.Columns.SetAll(ListBindingHelper.GetListItemProperties(pd.PropertyType).Cast(Of PropertyDescriptor) _
                        .Select(Function(cp) New UltraGridColumn(cp.Name) With {.IsBound = True, .DataType = cp.PropertyType}))
                    Continue For
                End If
                Dim col = band.Columns.Find(pd.Name)
                If col Is Nothing Then col = New UltraGridColumn(pd.Name)
                col.IsBound = True
                col.Unbound = False
                col.DataType = pd.PropertyType
                cols.Add(col)
            Next
            cols.AddRange(band.Columns.Where(Function(c) c.Unbound))
            band.Columns.SetAll(cols)
        End Sub

        ''' <summary>Raises InitializeRow for every data row.</summary>
        Private Sub InitializeAllRows(ByVal again As Boolean)
            For i = 0 To MyBase.Rows.Count - 1
                If Not MyBase.Rows(i).IsNewRow Then RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(RowOf(MyBase.Rows(i)), again))
            Next
        End Sub

        ''' <summary>Applies the layout (override, columns, captions, widths, order, editors, filters) to the DataGridView.</summary>
        Friend Sub SyncLayout()
            If _syncing OrElse _binding Then Return
            _syncing = True
            Dim newColumns = False
            Try
                Dim ov = _layout.Override
                Dim bindable = TryCast(ListBindingHelper.GetList(_dataSource), IBindingList)
                MyBase.AllowUserToAddRows = ov.AllowAddNew <> AllowAddNew.No AndAlso ov.AllowAddNew <> AllowAddNew.Default AndAlso (_dataSource Is Nothing OrElse (bindable IsNot Nothing AndAlso bindable.AllowNew))
                MyBase.AllowUserToDeleteRows = (ov.AllowDelete = DefaultableBoolean.True)
                MultiSelect = (ov.SelectTypeRow <> SelectType.Single AndAlso ov.SelectTypeRow <> SelectType.None)
                SelectionMode = If(ov.CellClickAction = CellClickAction.RowSelect, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.RowHeaderSelect)
                MyBase.ReadOnly = (ov.CellClickAction = CellClickAction.RowSelect)
                RowHeadersVisible = (ov.RowSelectors <> DefaultableBoolean.False)
                If _layout.Bands.Count = 0 Then Return
                Dim band = _layout.Bands(0)
                For Each col In band.Columns
                    Dim dc = EnsureDgvColumn(col, newColumns)
                    dc.HeaderText = col.Header.Caption
                    dc.Visible = Not col.Hidden
                    If _layout.AutoFitStyle = AutoFitStyle.None Then dc.Width = col.Width
                    dc.DefaultCellStyle.Format = If(col.Format, "")
                    dc.ReadOnly = (col.CellActivation <> Activation.AllowEdit)
                    dc.SortMode = If(ov.HeaderClickAction = HeaderClickAction.Select, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
                    If TypeOf dc Is DataGridViewButtonColumn OrElse TypeOf dc Is DataGridViewCheckBoxColumn OrElse TypeOf dc Is DataGridViewImageColumn Then dc.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                For Each dc As DataGridViewColumn In MyBase.Columns
                    If band.Columns.Find(dc.Name) Is Nothing Then dc.Visible = False
                Next
                ' Display order: by VisiblePosition (column order where none is set); the positions become 0..n-1.
                Dim order = band.Columns.Select(Function(c, i) New With {.Col = c, .Pos = If(c.Header.VisiblePosition >= 0, c.Header.VisiblePosition, i), .I = i}) _
                    .OrderBy(Function(x) x.Pos).ThenBy(Function(x) x.I).Select(Function(x) x.Col).ToList()
                SetOrder(order)
                Dim visible = MyBase.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
                For Each dc In visible
                    Dim fill = _layout.AutoFitStyle = AutoFitStyle.ResizeAllColumns OrElse (_layout.AutoFitStyle = AutoFitStyle.ExtendLastColumn AndAlso dc Is visible.Last())
                    dc.AutoSizeMode = If(fill, DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.None)
                Next
                ShowFilterRow(band)
                ApplyFilters(band)
            Finally
                _syncing = False
            End Try
            If newColumns Then InitializeAllRows(True)
        End Sub

        ''' <summary>Moves a column to a display position; the others shift.</summary>
        Friend Sub MoveColumn(ByVal col As UltraGridColumn, ByVal position As Integer)
            If _layout.Loading OrElse _binding OrElse _syncing OrElse col.Band Is Nothing OrElse position < 0 Then Return
            Dim order = col.Band.Columns.OrderBy(Function(c) c.Header.VisiblePosition).ToList()
            order.Remove(col)
            order.Insert(Math.Min(position, order.Count), col)
            For i = 0 To order.Count - 1
                order(i).Header.TakePosition(i)
            Next
            SyncLayout()
        End Sub

        ''' <summary>Gives the columns the display positions 0..n-1 in the given order (columns outside the layout come last).</summary>
        Private Sub SetOrder(ByVal order As List(Of UltraGridColumn))
            Dim all = order.Select(Function(c) DgvColumn(c.Key)).Where(Function(d) d IsNot Nothing).ToList()
            all.AddRange(MyBase.Columns.Cast(Of DataGridViewColumn).Where(Function(d) Not all.Contains(d)).OrderBy(Function(d) d.DisplayIndex).ToList())
            ' Each column in turn goes to the end, so the last one moved is last. (Mono renumbers the
            ' columns after every change and needs an index above all others; .NET takes Count - 1.)
            Dim toEnd = MyBase.Columns.Count - If(Type.GetType("Mono.Runtime") Is Nothing, 1, 0)
            If all.Select(Function(d) d.DisplayIndex).SequenceEqual(Enumerable.Range(0, all.Count)) = False Then
                For Each d In all
                    d.DisplayIndex = toEnd
                Next
            End If
            For i = 0 To order.Count - 1
                order(i).Header.TakePosition(i)
            Next
        End Sub

        ''' <summary>The DataGridView column of a layout column, replaced when its editor needs another kind of cell.</summary>
        Private Function EnsureDgvColumn(ByVal col As UltraGridColumn, ByRef created As Boolean) As DataGridViewColumn
            Dim existing = DgvColumn(col.Key)
            Dim combo = TryCast(col.EditorComponent, UltraComboEditor)
            Dim textEditor = TryCast(col.EditorComponent, UltraTextEditor)
            Dim wanted As Type
            If col.Style = ColumnStyle.CheckBox OrElse col.DataType Is GetType(Boolean) Then
                wanted = GetType(DataGridViewCheckBoxColumn)
            ElseIf combo IsNot Nothing Then
                wanted = GetType(DataGridViewComboBoxColumn)
            ElseIf textEditor IsNot Nothing AndAlso textEditor.ButtonsRight.Count > 0 Then
                wanted = GetType(DataGridViewButtonColumn)
            ElseIf existing IsNot Nothing AndAlso Not (TypeOf existing Is DataGridViewComboBoxColumn OrElse TypeOf existing Is DataGridViewButtonColumn) Then
                Return existing
            Else
                wanted = GetType(DataGridViewTextBoxColumn)
            End If
            Dim dc As DataGridViewColumn = existing
            If existing Is Nothing OrElse existing.GetType() IsNot wanted Then
                dc = CType(Activator.CreateInstance(wanted), DataGridViewColumn)
                If TypeOf dc Is DataGridViewComboBoxColumn Then dc.CellTemplate = New ValueComboCell
                If TypeOf dc Is DataGridViewCheckBoxColumn Then dc.CellTemplate = New TextCheckCell
                ' A check box of a text column is stored as "True"/"False".
                If col.IsBound Then dc.CellTemplate.ValueType = col.DataType
                dc.Name = col.Key
                dc.DataPropertyName = If(col.IsBound, col.Key, "")
                Dim at = If(existing Is Nothing, MyBase.Columns.Count, existing.Index)
                If existing IsNot Nothing Then MyBase.Columns.Remove(existing)
                MyBase.Columns.Insert(at, dc)
                created = True
            End If
            If combo IsNot Nothing Then
                Dim cc = CType(dc, DataGridViewComboBoxColumn)
                If combo.DataSource IsNot Nothing Then
                    cc.DataSource = combo.DataSource
                    cc.ValueMember = combo.ValueMember
                    cc.DisplayMember = combo.DisplayMember
                Else
                    cc.DataSource = combo.Items.Select(Function(i) New ComboEntry With {.DataValue = i.DataValue, .DisplayText = i.DisplayText}).ToList()
                    cc.ValueMember = "DataValue"
                    cc.DisplayMember = "DisplayText"
                End If
                cc.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            End If
            Return dc
        End Function

        Private Class ComboEntry
            Public Property DataValue As Object
            Public Property DisplayText As String
        End Class

        ''' <summary>A check box cell of a text column: "True"/"False" (or a number) shows as ticked or not.</summary>
        Private Class TextCheckCell
            Inherits DataGridViewCheckBoxCell
            Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
                Dim v = MyBase.GetValue(rowIndex)
                Dim text = TryCast(v, String)
                If text Is Nothing Then Return v
                Dim b As Boolean, d As Double
                If Boolean.TryParse(text, b) Then Return b
                Return Double.TryParse(text, d) AndAlso d <> 0
            End Function
        End Class

        ''' <summary>A combo cell that holds the value of the chosen item (Mono's cell would store the shown text).</summary>
        Private Class ValueComboCell
            Inherits DataGridViewComboBoxCell
            Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
                Dim list = TryCast(ListBindingHelper.GetList(DataSource), IList)
                If list IsNot Nothing AndAlso Not String.IsNullOrEmpty(ValueMember) AndAlso Not String.IsNullOrEmpty(DisplayMember) Then
                    For Each entry As Object In list
                        Dim props = TypeDescriptor.GetProperties(entry)
                        If String.Equals(Convert.ToString(props.Find(DisplayMember, True).GetValue(entry)), Convert.ToString(formattedValue)) Then Return props.Find(ValueMember, True).GetValue(entry)
                    Next
                End If
                Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
            End Function
        End Class

        ''' <summary>Hides the rows that do not match the band's filters, compared by each column's filter operator.</summary>
        Private Sub ApplyFilters(ByVal band As UltraGridBand)
            Dim show As New Dictionary(Of DataGridViewRow, Boolean)
            For Each r As DataGridViewRow In MyBase.Rows
                If r.IsNewRow Then Continue For
                Dim ok = True
                For Each f In band.ColumnFilters.Filters
                    Dim col = band.Columns.Find(f.Key)
                    Dim dc = DgvColumn(f.Key)
                    If col IsNot Nothing AndAlso dc IsNot Nothing AndAlso Not Matches(Convert.ToString(r.Cells(dc.Index).FormattedValue), f.Value, col) Then ok = False
                Next
                If r.Visible <> ok Then show(r) = ok
            Next
            If show.Count = 0 Then Return
            ' The row at the list position cannot be hidden: the position moves to a row that stays, or
            ' the binding is suspended while rows are hidden.
            If CurrentRow IsNot Nothing AndAlso show.ContainsKey(CurrentRow) AndAlso Not show(CurrentRow) Then
                Dim stays = MyBase.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) Not r.IsNewRow AndAlso If(show.ContainsKey(r), show(r), r.Visible))
                Dim first = MyBase.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
                CurrentCell = If(stays Is Nothing OrElse first Is Nothing, Nothing, stays.Cells(first.Index))
            End If
            Dim cm = If(DataSource Is Nothing OrElse BindingContext Is Nothing, Nothing, TryCast(BindingContext(DataSource), CurrencyManager))
            If cm IsNot Nothing Then cm.SuspendBinding()
            Try
                For Each kv In show
                    Try
                        kv.Key.Visible = kv.Value
                    Catch ex As InvalidOperationException
                    End Try
                Next
            Finally
                If cm IsNot Nothing Then cm.ResumeBinding()
            End Try
        End Sub

        Private Function Matches(ByVal text As String, ByVal filter As String, ByVal col As UltraGridColumn) As Boolean
            Dim op = If(col.FilterOperatorDefaultValue <> FilterOperatorDefaultValue.Default, col.FilterOperatorDefaultValue, _layout.Override.FilterOperatorDefaultValue)
            Dim c = StringComparison.CurrentCultureIgnoreCase
            Select Case op
                Case FilterOperatorDefaultValue.Equals : Return String.Equals(text, filter, c)
                Case FilterOperatorDefaultValue.NotEquals : Return Not String.Equals(text, filter, c)
                Case FilterOperatorDefaultValue.StartsWith : Return text.StartsWith(filter, c)
                Case FilterOperatorDefaultValue.Like : Return text Like filter
                Case FilterOperatorDefaultValue.Contains : Return text.IndexOf(filter, c) >= 0
            End Select
            ' Default: text columns by their beginning, other columns by equal text.
            Return If(col.DataType Is GetType(String), text.StartsWith(filter, c), String.Equals(text, filter, c))
        End Function

        ' Filter row: with FilterUIType.FilterRow the column headers are twice as high and hold one text box
        ' per visible column; typing into it sets the column's filter.
        Private ReadOnly _filterBoxes As New Dictionary(Of String, TextBox)(StringComparer.OrdinalIgnoreCase)
        Private _filterRowShown As Boolean
        Private _headerHeight As Integer

        Private Sub ShowFilterRow(ByVal band As UltraGridBand)
            Dim wanted = (_layout.Override.FilterUIType = FilterUIType.FilterRow)
            If wanted <> _filterRowShown Then
                _filterRowShown = wanted
                If wanted Then
                    _headerHeight = ColumnHeadersHeight
                    ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    ColumnHeadersHeight = _headerHeight * 2 + _layout.Override.FilterRowSpacingAfter \ 2
                    ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 0, 0, ColumnHeadersHeight - _headerHeight)
                Else
                    ColumnHeadersHeight = _headerHeight
                    ColumnHeadersDefaultCellStyle.Padding = Padding.Empty
                    For Each tb In _filterBoxes.Values
                        tb.Dispose()
                    Next
                    _filterBoxes.Clear()
                End If
            End If
            If Not wanted Then Return
            For Each col In band.Columns
                Dim tb As TextBox = Nothing
                If Not _filterBoxes.TryGetValue(col.Key, tb) Then
                    tb = New TextBox With {.BorderStyle = BorderStyle.FixedSingle, .Tag = col.Key}
                    AddHandler tb.TextChanged, AddressOf FilterBox_TextChanged
                    _filterBoxes(col.Key) = tb
                    Controls.Add(tb)
                End If
                Dim f As String = Nothing
                band.ColumnFilters.Filters.TryGetValue(col.Key, f)
                If tb.Text <> If(f, "") Then tb.Text = If(f, "")
            Next
            PlaceFilterBoxes()
        End Sub

        Private Sub PlaceFilterBoxes()
            If Not _filterRowShown Then Return
            For Each kv In _filterBoxes
                Dim dc = DgvColumn(kv.Key)
                If dc Is Nothing OrElse Not dc.Visible Then
                    kv.Value.Visible = False
                    Continue For
                End If
                Dim rect = GetColumnDisplayRectangle(dc.Index, False)
                kv.Value.Visible = rect.Width > 0
                kv.Value.SetBounds(rect.X + 1, ColumnHeadersHeight - kv.Value.Height - 2, Math.Max(rect.Width - 2, 0), kv.Value.Height)
                kv.Value.BringToFront()
            Next
        End Sub

        Private Sub FilterBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _syncing OrElse _layout.Bands.Count = 0 Then Return
            Dim tb = CType(sender, TextBox)
            Dim filters = _layout.Bands(0).ColumnFilters.Filters
            If tb.Text = "" Then filters.Remove(CStr(tb.Tag)) Else filters(CStr(tb.Tag)) = tb.Text
            ApplyFilters(_layout.Bands(0))
        End Sub

        Protected Overrides Sub OnScroll(ByVal e As ScrollEventArgs)
            MyBase.OnScroll(e)
            PlaceFilterBoxes()
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            PlaceFilterBoxes()
        End Sub

        ''' <summary>Sorts by a column after its SortIndicator was set (lists that can sort only).</summary>
        Friend Sub SortBy(ByVal col As UltraGridColumn)
            Dim dc = DgvColumn(col.Key)
            If dc Is Nothing OrElse (col.SortIndicator <> SortIndicator.Ascending AndAlso col.SortIndicator <> SortIndicator.Descending) Then Return
            Try
                ' The DataGridView sorts here, and a list it cannot sort stays in its order
                ' without any message. The library sorts its rows itself.
                Sort(dc, If(col.SortIndicator = SortIndicator.Ascending, System.ComponentModel.ListSortDirection.Ascending, System.ComponentModel.ListSortDirection.Descending))
            Catch ex As InvalidOperationException
            End Try
        End Sub

        ''' <summary>Applies a layout file: its override and layout settings, and its columns unless ignoreDataStructure.</summary>
        Public Sub ApplyPresetFromXml(ByVal filename As String, ByVal ignoreDataStructure As Boolean)
            _layout.Apply(XDocument.Load(filename), Not ignoreDataStructure)
        End Sub

        ''' <summary>The row at the top of the list shown, as the active row.</summary>
        Public Property ActiveRow As UltraGridRow
            Get
                If CurrentRow Is Nothing Then Return Nothing
                Return RowOf(CurrentRow)
            End Get
            Set(ByVal value As UltraGridRow)
                If value Is Nothing Then
                    CurrentCell = Nothing
                    Return
                End If
                Dim first = MyBase.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
                If first IsNot Nothing Then CurrentCell = value.DgvRow.Cells(first.Index)
            End Set
        End Property

        Friend Sub OnCellUpdated(ByVal cell As UltraGridCell)
            RaiseEvent AfterCellUpdate(Me, New CellEventArgs(cell))
        End Sub

        Private Function CellAt(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As UltraGridCell
            If rowIndex < 0 OrElse columnIndex < 0 Then Return Nothing
            Dim col = ModelColumn(MyBase.Columns(columnIndex))
            If col Is Nothing Then Return Nothing
            Return RowOf(MyBase.Rows(rowIndex)).Cells(col)
        End Function

        ''' <summary>The DataGridView makes its columns anew when the list is reset or the control gets its binding context; the layout is applied again.</summary>
        Protected Overrides Sub OnDataBindingComplete(ByVal e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            If _binding OrElse _syncing OrElse e.ListChangedType <> System.ComponentModel.ListChangedType.Reset Then Return
            SyncLayout()
            InitializeAllRows(True)
        End Sub

        Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
            MyBase.OnBindingContextChanged(e)
            If Not _binding Then SyncLayout()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            SyncLayout()
        End Sub

        Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            If _syncing OrElse _binding Then Return
            Dim c = CellAt(e.RowIndex, e.ColumnIndex)
            If c IsNot Nothing Then RaiseEvent AfterCellUpdate(Me, New CellEventArgs(c))
        End Sub

        Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            If Not IsCurrentCellDirty OrElse CurrentCell Is Nothing Then Return
            If TypeOf CurrentCell Is DataGridViewCheckBoxCell OrElse TypeOf CurrentCell Is DataGridViewComboBoxCell Then
                CommitChoice()
                Return
            End If
            Dim c = CellAt(CurrentCell.RowIndex, CurrentCell.ColumnIndex)
            If c IsNot Nothing Then RaiseEvent CellChange(Me, New CellEventArgs(c))
        End Sub

        ''' <summary>
        ''' A changed tick or combo choice of the current cell: CellChange while Value still holds the committed value and
        ''' Text the edited one, as in the grid stood in for; then the edit is committed. Mono's DataGridView reports no
        ''' dirty state, so the tick (content click, space) and the combo's selection call this too.
        ''' </summary>
        Private Sub CommitChoice()
            Dim cell = CurrentCell
            If cell Is Nothing OrElse Not IsCurrentCellInEditMode OrElse Not (TypeOf cell Is DataGridViewCheckBoxCell OrElse TypeOf cell Is DataGridViewComboBoxCell) Then Return
            Dim edited As Object
            Try
                edited = cell.ParseFormattedValue(cell.EditedFormattedValue, cell.InheritedStyle, Nothing, Nothing)
            Catch ex As Exception
                Return
            End Try
            If String.Equals(Convert.ToString(edited), Convert.ToString(cell.Value)) Then Return
            Dim c = CellAt(cell.RowIndex, cell.ColumnIndex)
            If c IsNot Nothing Then RaiseEvent CellChange(Me, New CellEventArgs(c))
            If CurrentCell Is cell AndAlso IsCurrentCellInEditMode Then CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If e.KeyCode = Keys.Space Then CommitChoice()
        End Sub

        Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            Dim combo = TryCast(e.Control, ComboBox)
            If combo Is Nothing Then Return
            RemoveHandler combo.SelectedIndexChanged, AddressOf EditingCombo_SelectedIndexChanged
            AddHandler combo.SelectedIndexChanged, AddressOf EditingCombo_SelectedIndexChanged
        End Sub

        Private Sub EditingCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If EditingControl Is sender Then CommitChoice()
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            FollowCurrentRow()
        End Sub

        ''' <summary>Raises AfterRowActivate when the current row changed, also for the row the binding makes current.</summary>
        Private Sub FollowCurrentRow()
            Dim idx = If(CurrentRow Is Nothing, -1, CurrentRow.Index)
            If _binding OrElse idx = _lastActive Then Return
            _lastActive = idx
            If idx >= 0 Then RaiseEvent AfterRowActivate(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnUserAddedRow(ByVal e As DataGridViewRowEventArgs)
            ' Mono moves onto the add-row when the bound list got an item from code (BindingSource.AddNew)
            ' before the grid made its row; that item is the new one, so no second item is added.
            Dim bound = TryCast(MyBase.DataSource, IList)
            If bound IsNot Nothing AndAlso bound.Count >= MyBase.Rows.Count Then Return
            ' Mono's own handling of a bound add-row fails (its row removal reads past the cells), so the
            ' item is added through the binding here.
            If bound IsNot Nothing Then
                CType(BindingContext(MyBase.DataSource, MyBase.DataMember), CurrencyManager).AddNew()
            Else
                MyBase.OnUserAddedRow(e)
            End If
            Dim idx = e.Row.Index - 1
            If idx >= 0 Then RaiseEvent AfterRowInsert(Me, New RowEventArgs(RowOf(MyBase.Rows(idx))))
        End Sub

        Protected Overrides Sub OnRowsAdded(ByVal e As DataGridViewRowsAddedEventArgs)
            MyBase.OnRowsAdded(e)
            If _binding OrElse _syncing Then Return
            For i = e.RowIndex To e.RowIndex + e.RowCount - 1
                If i >= 0 AndAlso i < MyBase.Rows.Count AndAlso Not MyBase.Rows(i).IsNewRow Then RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(RowOf(MyBase.Rows(i)), False))
            Next
        End Sub

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex < 0 Then Return
            Dim row = RowOf(MyBase.Rows(e.RowIndex))
            RaiseEvent DoubleClickRow(Me, New DoubleClickRowEventArgs(row))
            If _layout.Override.RowEditTemplateUIType = RowEditTemplateUIType.OnDoubleClickRow AndAlso row.IsDataRow Then row.ShowEditTemplate()
        End Sub

        Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            CommitChoice()
            Dim col = ModelColumn(MyBase.Columns(e.ColumnIndex))
            Dim editor = If(col Is Nothing, Nothing, TryCast(col.EditorComponent, UltraTextEditor))
            If editor IsNot Nothing Then editor.RaiseButtonClick(CellAt(e.RowIndex, e.ColumnIndex))
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If _syncing OrElse _binding Then Return
            Dim col = ModelColumn(e.Column)
            If col IsNot Nothing Then
                _syncing = True
                col.Width = e.Column.Width
                _syncing = False
            End If
            PlaceFilterBoxes()
        End Sub

        Protected Overrides Sub OnColumnDisplayIndexChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnDisplayIndexChanged(e)
            If _syncing OrElse _binding Then Return
            _syncing = True
            For Each dc As DataGridViewColumn In MyBase.Columns
                Dim col = ModelColumn(dc)
                If col IsNot Nothing Then col.Header.TakePosition(dc.DisplayIndex)
            Next
            _syncing = False
            PlaceFilterBoxes()
        End Sub

        Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.ColumnIndex < 0 Then Return
            Dim col = ModelColumn(MyBase.Columns(e.ColumnIndex))
            If col Is Nothing Then Return
            Dim combo = TryCast(col.EditorComponent, UltraComboEditor)
            If combo IsNot Nothing AndAlso combo.DataSource Is Nothing AndAlso e.Value IsNot Nothing Then
                Dim item = combo.Items.FirstOrDefault(Function(i) UltraComboEditor.SameValue(i.DataValue, e.Value))
                If item IsNot Nothing Then
                    e.Value = item.DisplayText
                    e.FormattingApplied = True
                End If
            End If
            Dim ap = col.CellAppearance
            e.CellStyle.Alignment = ap.ToContentAlignment(e.CellStyle.Alignment)
            If ap.ForeColor <> Color.Empty Then e.CellStyle.ForeColor = ap.ForeColor
            If ap.BackColor <> Color.Empty Then e.CellStyle.BackColor = ap.BackColor
            Dim active = _layout.Override.ActiveRowAppearance
            If CurrentRow IsNot Nothing AndAlso e.RowIndex = CurrentRow.Index AndAlso active.ForeColor <> Color.Empty Then
                e.CellStyle.ForeColor = active.ForeColor
                e.CellStyle.SelectionForeColor = active.ForeColor
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim header = _layout.Override.HeaderAppearance.ForeColor
            If header <> Color.Empty AndAlso ColumnHeadersDefaultCellStyle.ForeColor <> header Then
                EnableHeadersVisualStyles = False
                ColumnHeadersDefaultCellStyle.ForeColor = header
            End If
            Dim selected = _layout.Override.SelectedRowAppearance.ForeColor
            If selected <> Color.Empty AndAlso DefaultCellStyle.SelectionForeColor <> selected Then DefaultCellStyle.SelectionForeColor = selected
            If _initPending Then
                _initPending = False
                InitializeAllRows(False)
            End If
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Data errors are dropped without any message, whereas the library reports them through
        ''' its Error event and by default shows a message.
        ''' </summary>
        Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
            MyBase.OnDataError(False, e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            _dragStart = If(e.Button = MouseButtons.Left, e.Location, Point.Empty)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _dragStart.IsEmpty OrElse e.Button <> MouseButtons.Left Then Return
            Dim size = SystemInformation.DragSize
            If Math.Abs(e.X - _dragStart.X) > size.Width OrElse Math.Abs(e.Y - _dragStart.Y) > size.Height Then
                _dragStart = Point.Empty
                ' Cancel is never read after the event, so setting it changes nothing in this
                ' stub.
                If Selected.Rows.Count > 0 Then RaiseEvent SelectionDrag(Me, New CancelEventArgs())
            End If
        End Sub
    End Class

    ''' <summary>ComboBox with a grid layout (bands and columns), used like a one-band drop-down grid.</summary>
    Public Class UltraCombo
        Inherits ComboBox
        Implements ISupportInitialize
        ''' <summary>
        ''' The layout is attached to no grid, so bands and columns set on it change neither the
        ''' list nor the drop-down. The library shows them as a multi-column drop-down grid.
        ''' </summary>
        Private ReadOnly _layout As New UltraGridLayout(Nothing)
        Private _readOnly As Boolean
        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return _layout
            End Get
        End Property
        ''' <summary>
        ''' AllowNull, DisplayStyle, EditAreaDisplayStyle and LimitToList are only stored here; for
        ''' example, text outside the list is not refused when LimitToList is set, unlike the
        ''' library's combo.
        ''' </summary>
        Public Property AllowNull As DefaultableBoolean
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property EditAreaDisplayStyle As EditAreaDisplayStyle
        Public Property LimitToList As Boolean
        Private _autoComplete As AutoCompleteMode
        ''' <summary>
        ''' Shadows the ComboBox property and only stores the value, so the base ComboBox's
        ''' auto-completion stays as it was and nothing is auto-completed by this setting.
        ''' </summary>
        Public Shadows Property AutoCompleteMode As AutoCompleteMode
            Get
                Return _autoComplete
            End Get
            Set(ByVal value As AutoCompleteMode)
                _autoComplete = value
            End Set
        End Property
        Public Shadows Property DropDownStyle As UltraComboStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, UltraComboStyle.DropDownList, UltraComboStyle.DropDown)
            End Get
            Set(ByVal value As UltraComboStyle)
                MyBase.DropDownStyle = If(value = UltraComboStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
        ''' <summary>No change of the selection by the user while set.</summary>
        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
            End Set
        End Property
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Only typed characters and the drop-down are blocked. Arrow keys and the mouse wheel
            ' still change the selection, unlike the library's read-only combo.
            If _readOnly Then e.Handled = True : Return
            MyBase.OnKeyPress(e)
        End Sub
        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            MyBase.OnDropDown(e)
            If _readOnly Then BeginInvoke(New MethodInvoker(Sub() DroppedDown = False))
        End Sub
        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, whereas the library uses the pair to
        ''' defer its setup until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RowEditTemplateDialogSettings
        Public Property AcceptButton As IButtonControl
        Public Property CancelButton As IButtonControl
    End Class

    Public Class ColumnDescriptorDataCollection
        Inherits List(Of UltraGridRowEditTemplate.ColumnDescriptorData)
    End Class

    ''' <summary>A panel of editors for one row; ShowEditTemplate shows it in a modal dialog until Close.</summary>
    Public Class UltraGridRowEditTemplate
        Inherits Panel
        Implements ISupportInitialize
        Public Class ColumnDescriptorData
            Public Sub New(ByVal key As String, ByVal dataType As Type, ByVal bandKey As String, ByVal bandIndex As Integer)
                Me.Key = key
                Me.DataType = dataType
                Me.BandKey = bandKey
                Me.BandIndex = bandIndex
            End Sub
            Public ReadOnly Property Key As String
            Public ReadOnly Property DataType As Type
            Public ReadOnly Property BandKey As String
            Public ReadOnly Property BandIndex As Integer
        End Class
        Public ReadOnly Property ColumnData As New ColumnDescriptorDataCollection
        Public ReadOnly Property DialogSettings As New RowEditTemplateDialogSettings
        Private _dialog As Form
        ''' <summary>The row being edited while the dialog is open.</summary>
        Public ReadOnly Property Row As UltraGridRow
        Friend Sub ShowFor(ByVal row As UltraGridRow)
            If _dialog IsNot Nothing Then Return
            _Row = row
            Dim oldParent = Parent, oldDock = Dock, oldLocation = Location, oldVisible = Visible
            _dialog = New Form With {.FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                     .ClientSize = Size, .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False,
                                     .AcceptButton = DialogSettings.AcceptButton, .CancelButton = DialogSettings.CancelButton}
            Try
                _dialog.Controls.Add(Me)
                Dock = DockStyle.Fill
                Visible = True
                _dialog.ShowDialog(row.Grid.FindForm())
            Finally
                _dialog.Controls.Remove(Me)
                Dock = oldDock
                Location = oldLocation
                Visible = oldVisible
                If oldParent IsNot Nothing Then oldParent.Controls.Add(Me)
                _dialog.Dispose()
                _dialog = Nothing
                _Row = Nothing
            End Try
        End Sub
        Public Sub Close()
            If _dialog IsNot Nothing Then _dialog.Close()
        End Sub
        ''' <summary>
        ''' Empty here as well, so settings applied between BeginInit and EndInit take effect at
        ''' once instead of being deferred.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
