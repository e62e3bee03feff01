' Stand-in for Infragistics.Win.UltraWinEditors: text, combo, check, numeric, date, track-bar and picture
' editors built on TextBox, ComboBox, CheckBox, NumericUpDown, DateTimePicker, TrackBar and PictureBox.
' Value/Checked are bindable by name: they raise ValueChanged/CheckedChanged.
Namespace Infragistics.Win.UltraWinEditors
    Public Class EditorButton
        Public Sub New()
        End Sub
        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public Property Appearance As New Appearance
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property Text As String
    End Class

    Public Class EditorButtonEventArgs
        Inherits EventArgs
        Public Sub New(ByVal button As EditorButton, ByVal context As Object)
            Me.Button = button
            Me.Context = context
        End Sub
        Public ReadOnly Property Button As EditorButton
        Public ReadOnly Property Context As Object
    End Class

    Public Delegate Sub EditorButtonEventHandler(ByVal sender As Object, ByVal e As EditorButtonEventArgs)

    ''' <summary>Buttons at the right edge of a text editor; each shows as a small button inside it.</summary>
    Public Class EditorButtonsCollection
        Inherits List(Of EditorButton)
        Private ReadOnly _owner As UltraTextEditor
        Friend Sub New(ByVal owner As UltraTextEditor)
            _owner = owner
        End Sub
        Public Shadows Function Add(ByVal button As EditorButton) As Integer
            MyBase.Add(button)
            _owner.AddButton(button)
            Return Count - 1
        End Function
    End Class

    ''' <summary>TextBox with a bindable Value and optional editor buttons (EditorButtonClick).</summary>
    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize
        Public Sub New()
            ButtonsRight = New EditorButtonsCollection(Me)
        End Sub
        Public ReadOnly Property ButtonsRight As EditorButtonsCollection
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property ImageList As ImageList
        Public Event ValueChanged As EventHandler
        Public Event EditorButtonClick As EditorButtonEventHandler
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(ByVal v As Object)
                Text = If(v Is Nothing OrElse TypeOf v Is DBNull, "", v.ToString())
            End Set
        End Property
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        Friend Sub AddButton(ByVal eb As EditorButton)
            Dim b As New Button With {.Text = If(String.IsNullOrEmpty(eb.Text), "...", eb.Text), .Dock = DockStyle.Right, .Width = 24, .Cursor = Cursors.Default, .TabStop = False}
            Dim img = eb.Appearance.ResolveImage(ImageList)
            If img IsNot Nothing Then
                b.Image = img
                b.Text = ""
            End If
            AddHandler b.Click, Sub() OnEditorButtonClick(New EditorButtonEventArgs(eb, Nothing))
            Controls.Add(b)
        End Sub
        Protected Overridable Sub OnEditorButtonClick(ByVal e As EditorButtonEventArgs)
            RaiseEvent EditorButtonClick(Me, e)
        End Sub
        ''' <summary>Used by the grid when this editor serves a column: a click on the cell button.</summary>
        Friend Sub RaiseButtonClick(ByVal context As Object)
            If ButtonsRight.Count > 0 Then OnEditorButtonClick(New EditorButtonEventArgs(ButtonsRight(0), context))
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>ComboBox of ValueListItems (or of a DataSource) with a bindable Value.</summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize
        Public Sub New()
            _items = New ValueListItemsCollection(Me)
            MyBase.DropDownStyle = ComboBoxStyle.DropDown
        End Sub
        Private ReadOnly _items As ValueListItemsCollection
        Private _readOnly As Boolean
        Public Shadows ReadOnly Property Items As ValueListItemsCollection
            Get
                Return _items
            End Get
        End Property
        Public Property Appearance As New Appearance
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property DropDownResizeHandleStyle As DropDownResizeHandleStyle
        Public Property LimitToList As Boolean
        Public Property Nullable As Boolean = True
        Public Event ValueChanged As EventHandler
        Public Shadows Property AutoCompleteMode As AutoCompleteMode
            Get
                Return _autoComplete
            End Get
            Set(ByVal value As AutoCompleteMode)
                _autoComplete = value
                Select Case value
                    Case AutoCompleteMode.Append : MyBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
                    Case AutoCompleteMode.Suggest : MyBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
                    Case AutoCompleteMode.SuggestAppend : MyBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
                    Case Else : MyBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.None
                End Select
                If MyBase.AutoCompleteMode <> System.Windows.Forms.AutoCompleteMode.None Then MyBase.AutoCompleteSource = AutoCompleteSource.ListItems
            End Set
        End Property
        Private _autoComplete As AutoCompleteMode
        Public Shadows Property DropDownStyle As DropDownStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, DropDownStyle.DropDownList, DropDownStyle.DropDown)
            End Get
            Set(ByVal value As DropDownStyle)
                MyBase.DropDownStyle = If(value = DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
        Public Property SortStyle As ValueListSortStyle
            Get
                Return If(Sorted, ValueListSortStyle.Ascending, ValueListSortStyle.None)
            End Get
            Set(ByVal value As ValueListSortStyle)
                Sorted = (value <> ValueListSortStyle.None)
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
        ''' <summary>The DataValue of the selected item (SelectedValue with a DataSource); the text when nothing is selected and free text is allowed.</summary>
        Public Property Value As Object
            Get
                If DataSource IsNot Nothing Then
                    If SelectedIndex < 0 Then Return Nothing
                    Return If(String.IsNullOrEmpty(ValueMember), SelectedItem, SelectedValue)
                End If
                Dim item = TryCast(SelectedItem, ValueListItem)
                If item IsNot Nothing Then Return item.DataValue
                If MyBase.DropDownStyle = ComboBoxStyle.DropDown AndAlso Not LimitToList AndAlso Text <> "" Then Return Text
                Return Nothing
            End Get
            Set(ByVal v As Object)
                If v Is Nothing OrElse TypeOf v Is DBNull Then
                    SelectedIndex = -1
                    If MyBase.DropDownStyle = ComboBoxStyle.DropDown Then Text = ""
                    Return
                End If
                If DataSource IsNot Nothing Then
                    If String.IsNullOrEmpty(ValueMember) Then SelectedItem = v Else SelectedValue = v
                    Return
                End If
                For i = 0 To MyBase.Items.Count - 1
                    Dim item = TryCast(MyBase.Items(i), ValueListItem)
                    If item IsNot Nothing AndAlso SameValue(item.DataValue, v) Then
                        SelectedIndex = i
                        Return
                    End If
                Next
                SelectedIndex = -1
                If MyBase.DropDownStyle = ComboBoxStyle.DropDown AndAlso Not LimitToList Then Text = v.ToString()
            End Set
        End Property
        ''' <summary>Removes all items and the text.</summary>
        Public Sub Clear()
            If DataSource Is Nothing Then _items.Clear()
            SelectedIndex = -1
            Text = ""
        End Sub
        Friend Shared Function SameValue(ByVal a As Object, ByVal b As Object) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            If a.Equals(b) Then Return True
            Return String.Equals(a.ToString(), b.ToString())
        End Function
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If SelectedIndex < 0 AndAlso MyBase.DropDownStyle = ComboBoxStyle.DropDown Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            MyBase.OnDropDown(e)
            If _readOnly Then BeginInvoke(New MethodInvoker(Sub() DroppedDown = False))
        End Sub
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If _readOnly AndAlso e.KeyCode <> Keys.Tab Then e.SuppressKeyPress = True : e.Handled = True : Return
            MyBase.OnKeyDown(e)
        End Sub
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If _readOnly Then e.Handled = True : Return
            MyBase.OnKeyPress(e)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>CheckBox; Checked/CheckedChanged and CheckState/CheckStateChanged come from it.</summary>
    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize
        Public Property BackColorInternal As Color = Color.Empty
        Public Property ButtonStyle As UIElementButtonStyle
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If BackColorInternal <> Color.Empty Then BackColor = BackColorInternal
        End Sub
    End Class

    ''' <summary>NumericUpDown whose range and decimals follow MaskInput (e.g. "nnnn" or "nnn.nn").</summary>
    Public Class UltraNumericEditor
        Inherits NumericUpDown
        Public Sub New()
            Minimum = Integer.MinValue
            Maximum = Integer.MaxValue
        End Sub
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property PromptChar As Char = "_"c
        Private _mask As String
        Public Property MaskInput As String
            Get
                Return _mask
            End Get
            Set(ByVal value As String)
                _mask = value
                If String.IsNullOrEmpty(value) Then Return
                Dim parts = value.Replace("-", "").Split("."c)
                Dim digits = parts(0).Count(Function(c) c = "n"c OrElse c = "#"c)
                DecimalPlaces = If(parts.Length > 1, parts(1).Count(Function(c) c = "n"c OrElse c = "#"c), 0)
                If digits > 0 AndAlso digits < 28 Then
                    ' Only the integer part of the mask sets the range here: "nnn.nn" gives 2
                    ' decimal places but a Maximum of 999, so 999.99 cannot be entered, whereas
                    ' Infragistics allows up to 999.99 for that mask. "-nnnn" gives a range of
                    ' -9999 to 9999.
                    Maximum = CDec(Math.Pow(10, digits)) - 1
                    Minimum = If(value.StartsWith("-"), -Maximum, 0D)
                End If
            End Set
        End Property
        ''' <summary>No change by typing or by the arrows while set.</summary>
        Public Shadows Property [ReadOnly] As Boolean
            Get
                Return MyBase.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                MyBase.ReadOnly = value
            End Set
        End Property
        Public Overrides Sub UpButton()
            If Not MyBase.ReadOnly Then MyBase.UpButton()
        End Sub
        Public Overrides Sub DownButton()
            If Not MyBase.ReadOnly Then MyBase.DownButton()
        End Sub
    End Class

    ''' <summary>DateTimePicker that keeps its value while ReadOnly.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Private _readOnly As Boolean
        Private _kept As Date
        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
                _kept = Me.Value
            End Set
        End Property
        ''' <summary>
        ''' ReadOnly here snaps any change back to the value kept when ReadOnly was set, including a
        ''' change made by code. In Infragistics, ReadOnly only stops the user, and code can still
        ''' set Value.
        ''' </summary>
        Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
            If _readOnly AndAlso Value <> _kept Then
                Value = _kept
                Return
            End If
            MyBase.OnValueChanged(e)
        End Sub
    End Class

    ''' <summary>TrackBar with MinValue/MaxValue and ValueObject.</summary>
    Public Class UltraTrackBar
        Inherits TrackBar
        Public Property MinValue As Integer
            Get
                Return Minimum
            End Get
            Set(ByVal value As Integer)
                Minimum = value
            End Set
        End Property
        Public Property MaxValue As Integer
            Get
                Return Maximum
            End Get
            Set(ByVal value As Integer)
                Maximum = value
            End Set
        End Property
        Public Property ValueObject As Object
            Get
                Return Value
            End Get
            Set(ByVal v As Object)
                Value = CInt(v)
            End Set
        End Property
    End Class

    ''' <summary>PictureBox whose Image is an Object; ImageTransparentColor is made transparent.</summary>
    Public Class UltraPictureBox
        Inherits PictureBox
        Public Property Appearance As New Appearance
        Public Property BackColorInternal As Color = Color.Empty
        Public Property BorderShadowColor As Color = Color.Empty
        Private _image As Object
        Private _transparent As Color = Color.Empty
        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
        End Sub
        Public Shadows Property Image As Object
            Get
                Return _image
            End Get
            Set(ByVal value As Object)
                _image = value
                ShowImage()
            End Set
        End Property
        Public Property ImageTransparentColor As Color
            Get
                Return _transparent
            End Get
            Set(ByVal value As Color)
                _transparent = value
                ShowImage()
            End Set
        End Property
        Private Sub ShowImage()
            Dim img = TryCast(_image, Image)
            If img IsNot Nothing AndAlso _transparent <> Color.Empty AndAlso _transparent <> Color.Transparent Then
                Dim bmp As New Bitmap(img)
                bmp.MakeTransparent(_transparent)
                img = bmp
            End If
            MyBase.Image = img
        End Sub
    End Class
End Namespace
