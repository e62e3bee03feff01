' Stand-in for Infragistics.Win.Misc (UltraButton, UltraLabel, UltraPanel, UltraGroupBox, UltraSplitter),
' Infragistics.Win.FormattedLinkLabel, Infragistics.Win.UltraMessageBox, Infragistics.Win.UltraWinToolTip,
' Infragistics.Win.UltraWinProgressBar, Infragistics.Win.UltraWinListView and Infragistics.Win.UltraWinExplorerBar,
' each built on its Windows Forms counterpart.
Namespace Infragistics.Win.Misc
    Public Enum CollapseUIType
        [Default] = 0
        None = 1
        ArrowButton = 2
    End Enum

    ''' <summary>Button; the Appearance image (or ImageList entry) is shown on it.</summary>
    Public Class UltraButton
        Inherits Button
        Implements ISupportInitialize
        Public Property Appearance As New Appearance
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property ImageSize As Size = New Size(16, 16)
        Public Property UseOsThemes As DefaultableBoolean
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' The Appearance image is copied onto the button only at a paint where Image is still
            ' empty, so after it has been set once, later changes to Appearance, ImageList or
            ' ImageSize no longer show in this stub, whereas an Infragistics button redraws when
            ' its appearance changes.
            If MyBase.Image Is Nothing Then
                Dim img = Appearance.ResolveImage(ImageList)
                If img IsNot Nothing Then
                    MyBase.Image = New Bitmap(img, ImageSize)
                    MyBase.ImageAlign = ContentAlignment.MiddleLeft
                    MyBase.TextImageRelation = TextImageRelation.ImageBeforeText
                End If
            End If
            MyBase.OnPaint(e)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraLabel
        Inherits Label
        Implements ISupportInitialize
        Public Property Appearance As New Appearance
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' Appearance.ForeColor is applied once, at EndInit, so a change made after
            ' initialization is not shown in this stub, unlike Infragistics, where appearance
            ' changes take effect at any time.
            If Appearance.ForeColor <> Color.Empty Then ForeColor = Appearance.ForeColor
        End Sub
    End Class

    ''' <summary>Panel whose children go into ClientArea, a panel that fills it.</summary>
    Public Class UltraPanel
        Inherits Panel
        Implements ISupportInitialize
        Public Property Appearance As New Appearance
        Public ReadOnly Property ClientArea As New Panel With {.Dock = DockStyle.Fill}
        Public Sub New()
            Controls.Add(ClientArea)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' As with the label, Appearance.BackColor is applied once, at EndInit, and only to
            ' ClientArea; later appearance changes are not shown in this stub, unlike
            ' Infragistics.
            If Appearance.BackColor <> Color.Empty Then ClientArea.BackColor = Appearance.BackColor
        End Sub
    End Class

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraSplitter
        Inherits Splitter
        ''' <summary>
        ''' CollapseUIType and RestoreExtent are only stored here; this splitter shows no collapse
        ''' button, unlike the Infragistics splitter, which shows one for ArrowButton.
        ''' </summary>
        Public Property CollapseUIType As CollapseUIType
        Public Property RestoreExtent As Integer
    End Class
End Namespace

Namespace Infragistics.Win.FormattedLinkLabel
    ''' <summary>Link label that shows its formatted Value as plain text.</summary>
    Public Class UltraFormattedLinkLabel
        Inherits LinkLabel
        Private _value As String
        Public Property Value As String
            Get
                Return _value
            End Get
            Set(ByVal v As String)
                _value = v
                Text = FormattedText.ToPlain(v)
            End Set
        End Property
    End Class
End Namespace

Namespace Infragistics.Win.UltraMessageBox
    Public Enum DialogStartPosition
        [Default] = 0
        CenterScreen = 1
        CenterOwner = 2
    End Enum
    Public Enum MessageBoxStyle
        [Default] = 0
        Standard = 1
        Vista = 2
    End Enum

    Public Class UltraMessageBoxInfo
        Implements IDisposable
        Public Property Caption As String
        Public Property Icon As MessageBoxIcon = MessageBoxIcon.None
        Public Property Style As MessageBoxStyle
        Public Property Text As String
        Public Property TextFormatted As String
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Shows message boxes through System.Windows.Forms.MessageBox, formatted text as plain text.</summary>
    Public Class UltraMessageBoxManager
        Inherits Component
        Public Sub New()
        End Sub
        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property ContainingControl As ContainerControl
        Public Property StartPosition As DialogStartPosition
        ''' <summary>Shared, as the Updater form calls it on the type (Updater.vb:58).</summary>
        Public Shared Function Show(ByVal info As UltraMessageBoxInfo) As DialogResult
            Dim text = If(info.TextFormatted IsNot Nothing, FormattedText.ToPlain(info.TextFormatted), info.Text)
            ' Every box gets only an OK button and the standard Windows look, and Style is
            ' ignored, unlike Infragistics, which draws its own dialog in the chosen style.
            Return MessageBox.Show(text, info.Caption, MessageBoxButtons.OK, info.Icon)
        End Function
        Public Function Show(ByVal text As String, ByVal caption As String) As DialogResult
            ' StartPosition is ignored in this stub; placement is left to MessageBox.
            Return MessageBox.Show(ContainingControl, text, caption)
        End Function
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolTip
    Public Class UltraToolTipInfo
        Public Sub New()
        End Sub
        Public Sub New(ByVal toolTipText As String, ByVal toolTipImage As ToolTipImage, ByVal toolTipTitle As String, ByVal enabled As DefaultableBoolean)
            Me.ToolTipText = toolTipText
            Me.ToolTipImage = toolTipImage
            Me.ToolTipTitle = toolTipTitle
            Me.Enabled = enabled
        End Sub
        Public Property Enabled As DefaultableBoolean
        Public Property ToolTipImage As ToolTipImage
        Public Property ToolTipText As String
        Public Property ToolTipTextFormatted As String
        Public Property ToolTipTextStyle As ToolTipTextStyle
        Public Property ToolTipTitle As String
        Friend ReadOnly Property PlainText As String
            Get
                If ToolTipTextStyle = ToolTipTextStyle.Formatted OrElse String.IsNullOrEmpty(ToolTipText) Then
                    If Not String.IsNullOrEmpty(ToolTipTextFormatted) Then Return FormattedText.ToPlain(ToolTipTextFormatted)
                End If
                Return If(ToolTipText, "")
            End Get
        End Property
    End Class

    ''' <summary>Tool tips through System.Windows.Forms.ToolTip: text, title and an info/error/warning icon.</summary>
    Public Class UltraToolTipManager
        Inherits Component
        Private ReadOnly _tip As New ToolTip
        Private ReadOnly _infos As New Dictionary(Of Control, UltraToolTipInfo)
        Public Sub New()
            AddHandler _tip.Popup, AddressOf OnPopup
        End Sub
        Public Sub New(ByVal container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Property ContainingControl As ContainerControl
        ''' <summary>
        ''' DisplayStyle is only stored here and does not change how the tip is drawn.
        ''' </summary>
        Public Property DisplayStyle As ToolTipDisplayStyle
        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(ByVal value As Integer)
                _tip.AutoPopDelay = value
            End Set
        End Property
        Public Sub SetUltraToolTip(ByVal control As Control, ByVal info As UltraToolTipInfo)
            _infos(control) = info
            If info Is Nothing OrElse info.Enabled = DefaultableBoolean.False Then
                _tip.SetToolTip(control, Nothing)
            Else
                _tip.SetToolTip(control, info.PlainText)
            End If
        End Sub
        Friend Function GetUltraToolTip(ByVal control As Control) As UltraToolTipInfo
            Dim info As UltraToolTipInfo = Nothing
            _infos.TryGetValue(control, info)
            Return info
        End Function
        Private Sub OnPopup(ByVal sender As Object, ByVal e As PopupEventArgs)
            Dim info = GetUltraToolTip(e.AssociatedControl)
            If info Is Nothing Then Return
            _tip.ToolTipTitle = If(info.ToolTipTitle, "")
            Select Case info.ToolTipImage
                Case ToolTipImage.Info : _tip.ToolTipIcon = ToolTipIcon.Info
                Case ToolTipImage.Error : _tip.ToolTipIcon = ToolTipIcon.Error
                Case ToolTipImage.Warning : _tip.ToolTipIcon = ToolTipIcon.Warning
                Case Else : _tip.ToolTipIcon = ToolTipIcon.None
            End Select
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinProgressBar
    Public Enum ProgressBarStyle
        [Default] = 0
        Continuous = 1
        Segmented = 2
    End Enum

    Public Class UltraProgressBar
        Inherits ProgressBar
        Public Shadows Property Style As ProgressBarStyle
            Get
                ' Setting Default stores Continuous, and both Blocks and Marquee read back as
                ' Segmented, so a Default set here reads back as Continuous, unlike Infragistics,
                ' where the property returns the value that was set.
                Return If(MyBase.Style = System.Windows.Forms.ProgressBarStyle.Continuous, ProgressBarStyle.Continuous, ProgressBarStyle.Segmented)
            End Get
            Set(ByVal value As ProgressBarStyle)
                MyBase.Style = If(value = ProgressBarStyle.Segmented, System.Windows.Forms.ProgressBarStyle.Blocks, System.Windows.Forms.ProgressBarStyle.Continuous)
            End Set
        End Property
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinListView
    Public Enum UltraListViewStyle
        List = 0
        Details = 1
        Icons = 2
        Tiles = 3
        Thumbnails = 4
    End Enum

    Public Class ItemSettings
        Private ReadOnly _owner As UltraListView
        Friend Sub New(ByVal owner As UltraListView)
            _owner = owner
        End Sub
        Public Property AllowEdit As DefaultableBoolean
            Get
                Return If(_owner.LabelEdit, DefaultableBoolean.True, DefaultableBoolean.False)
            End Get
            Set(ByVal value As DefaultableBoolean)
                _owner.LabelEdit = (value = DefaultableBoolean.True)
            End Set
        End Property
    End Class

    Public Class ViewSettings
        Private ReadOnly _owner As UltraListView
        Private ReadOnly _large As Boolean
        Friend Sub New(ByVal owner As UltraListView, ByVal large As Boolean)
            _owner = owner
            _large = large
        End Sub
        Public Property ImageList As ImageList
            Get
                Return If(_large, _owner.LargeImageList, _owner.SmallImageList)
            End Get
            Set(ByVal value As ImageList)
                If _large Then _owner.LargeImageList = value Else _owner.SmallImageList = value
            End Set
        End Property
    End Class

    Public Class UltraListViewItem
        Friend ReadOnly Item As ListViewItem
        Friend Sub New(ByVal key As String, ByVal value As Object)
            Item = New ListViewItem(If(value, "").ToString()) With {.Name = key, .Tag = Me}
            _value = value
        End Sub
        Private _value As Object
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(ByVal v As Object)
                _value = v
                Item.Text = If(v, "").ToString()
            End Set
        End Property
        Public ReadOnly Property Key As String
            Get
                Return Item.Name
            End Get
        End Property
    End Class

    Public Class UltraListViewItemsCollection
        Implements IEnumerable(Of UltraListViewItem)
        Private ReadOnly _owner As UltraListView
        Friend Sub New(ByVal owner As UltraListView)
            _owner = owner
        End Sub
        Public Function Add(ByVal key As String, ByVal value As Object) As UltraListViewItem
            Dim i As New UltraListViewItem(key, value)
            _owner.BaseItems.Add(i.Item)
            Return i
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return _owner.BaseItems.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraListViewItem
            Get
                Return CType(_owner.BaseItems(index).Tag, UltraListViewItem)
            End Get
        End Property
        Public Sub Clear()
            _owner.BaseItems.Clear()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of UltraListViewItem) Implements IEnumerable(Of UltraListViewItem).GetEnumerator
            Return _owner.BaseItems.Cast(Of ListViewItem).Select(Function(x) CType(x.Tag, UltraListViewItem)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>ListView whose items carry a Value.</summary>
    Public Class UltraListView
        Inherits ListView
        Implements ISupportInitialize
        Public Sub New()
            _items = New UltraListViewItemsCollection(Me)
            _itemSettings = New ItemSettings(Me)
            _details = New ViewSettings(Me, False)
            ' Both view settings read and write SmallImageList, so an ImageList set through either
            ' one replaces the other's in this stub, whereas Infragistics keeps a separate setting
            ' for each view.
            _list = New ViewSettings(Me, False)
        End Sub
        Private ReadOnly _items As UltraListViewItemsCollection
        Private ReadOnly _itemSettings As ItemSettings
        Private ReadOnly _details, _list As ViewSettings
        Friend ReadOnly Property BaseItems As ListView.ListViewItemCollection
            Get
                Return MyBase.Items
            End Get
        End Property
        Public Shadows ReadOnly Property Items As UltraListViewItemsCollection
            Get
                Return _items
            End Get
        End Property
        Public ReadOnly Property ItemSettings As ItemSettings
            Get
                Return _itemSettings
            End Get
        End Property
        Public ReadOnly Property ViewSettingsDetails As ViewSettings
            Get
                Return _details
            End Get
        End Property
        Public ReadOnly Property ViewSettingsList As ViewSettings
            Get
                Return _list
            End Get
        End Property
        Public Shadows Property View As UltraListViewStyle
            Get
                Select Case MyBase.View
                    Case System.Windows.Forms.View.Details : Return UltraListViewStyle.Details
                    Case System.Windows.Forms.View.LargeIcon : Return UltraListViewStyle.Icons
                    Case System.Windows.Forms.View.Tile : Return UltraListViewStyle.Tiles
                End Select
                Return UltraListViewStyle.List
            End Get
            Set(ByVal value As UltraListViewStyle)
                Select Case value
                    Case UltraListViewStyle.Details
                        MyBase.View = System.Windows.Forms.View.Details
                        ' A WinForms ListView shows no items in Details view without a column, so
                        ' one untitled column is added; width -2 sizes it to fit its header, and
                        ' as the last column it fills the remaining width.
                        If Columns.Count = 0 Then Columns.Add("", -2)
                    ' Thumbnails is shown as large icons and then reads back as Icons, unlike
                    ' Infragistics, which has a separate thumbnail view.
                    Case UltraListViewStyle.Icons, UltraListViewStyle.Thumbnails : MyBase.View = System.Windows.Forms.View.LargeIcon
                    Case UltraListViewStyle.Tiles : MyBase.View = System.Windows.Forms.View.Tile
                    Case Else : MyBase.View = System.Windows.Forms.View.List
                End Select
            End Set
        End Property
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinExplorerBar
    Public Enum UltraExplorerBarStyle
        [Default] = 0
        ExplorerBar = 1
        Listbar = 2
        OutlookNavigationPane = 3
        VisualStudio2005Toolbox = 4
    End Enum
    Public Enum UltraExplorerBarViewStyle
        [Default] = 0
        Standard = 1
        XP = 2
        Office2003 = 3
        Office2007 = 4
    End Enum

    Public Class UltraExplorerBarItem
        Public Property Key As String
        Public Property Text As String
        Public Property Tag As Object
        Friend Group As UltraExplorerBarGroup
    End Class

    Public Class ItemsCollection
        Inherits List(Of UltraExplorerBarItem)
        Private ReadOnly _group As UltraExplorerBarGroup
        Friend Sub New(ByVal group As UltraExplorerBarGroup)
            _group = group
        End Sub
        Public Shadows Sub AddRange(ByVal items As UltraExplorerBarItem())
            For Each i In items
                i.Group = _group
            Next
            MyBase.AddRange(items)
            _group.Changed()
        End Sub
    End Class

    Public Class UltraExplorerBarGroup
        Public Sub New()
            Items = New ItemsCollection(Me)
        End Sub
        Public ReadOnly Property Items As ItemsCollection
        Public Property Key As String
        Private _text As String
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
                Changed()
            End Set
        End Property
        Friend Bar As UltraExplorerBar
        Friend Sub Changed()
            If Bar IsNot Nothing Then Bar.Rebuild()
        End Sub
    End Class

    Public Class GroupsCollection
        Inherits List(Of UltraExplorerBarGroup)
        Private ReadOnly _bar As UltraExplorerBar
        Friend Sub New(ByVal bar As UltraExplorerBar)
            _bar = bar
        End Sub
        Public Shadows Sub AddRange(ByVal groups As UltraExplorerBarGroup())
            For Each g In groups
                g.Bar = _bar
            Next
            MyBase.AddRange(groups)
            _bar.Rebuild()
        End Sub
    End Class

    Public Class ItemEventArgs
        Inherits EventArgs
        Public Sub New(ByVal item As UltraExplorerBarItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As UltraExplorerBarItem
    End Class

    ''' <summary>Groups and their items shown as a tree; a click on an item raises ItemClick.</summary>
    Public Class UltraExplorerBar
        Inherits UserControl
        Implements ISupportInitialize
        Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False, .FullRowSelect = True, .ShowLines = False}
        Public Sub New()
            Groups = New GroupsCollection(Me)
            Controls.Add(_tree)
            AddHandler _tree.NodeMouseClick, Sub(s, e)
                                                 Dim item = TryCast(e.Node.Tag, UltraExplorerBarItem)
                                                 If item IsNot Nothing Then RaiseEvent ItemClick(Me, New ItemEventArgs(item))
                                             End Sub
        End Sub
        Public ReadOnly Property Groups As GroupsCollection
        ''' <summary>
        ''' Style and ViewStyle are only stored; the bar is always drawn as a plain tree, unlike
        ''' Infragistics, where they change how groups and items are drawn.
        ''' </summary>
        Public Property Style As UltraExplorerBarStyle
        Public Property ViewStyle As UltraExplorerBarViewStyle
        Public Event ItemClick(ByVal sender As Object, ByVal e As ItemEventArgs)
        ''' <summary>
        ''' The tree is rebuilt only by the AddRange of either collection and by a change to a
        ''' group's Text; items or groups added with the inherited Add, removals, and changes to an
        ''' item's Text stay unseen until one of those runs, unlike Infragistics, whose collections
        ''' update the bar at once.
        ''' </summary>
        Friend Sub Rebuild()
            _tree.BeginUpdate()
            _tree.Nodes.Clear()
            For Each g In Groups
                Dim n = _tree.Nodes.Add(If(g.Text, ""))
                n.Tag = g
                For Each i In g.Items
                    n.Nodes.Add(New TreeNode(If(i.Text, "")) With {.Tag = i})
                Next
                n.Expand()
            Next
            _tree.EndUpdate()
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
