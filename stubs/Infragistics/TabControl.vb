' Stand-in for Infragistics.Win.UltraWinTabControl: a tab strip (a WinForms TabControl used for its
' headers only) above the page controls; the page of the selected tab is shown, and the controls of the
' shared page are moved onto it on every tab change.
Namespace Infragistics.Win.UltraWinTabControl
    Public Enum UltraTabControlStyle
        [Default] = 0
        Flat = 1
        Excel = 2
        StateButtons = 3
        VisualStudio2003 = 4
        Wizard = 5
        Office2010KeyTips = 6
    End Enum
    Public Enum ViewStyle
        [Default] = 0
        Standard = 1
        VisualStudio = 2
        VisualStudio2005 = 3
        Office2007 = 4
    End Enum

    Public Class SelectedTabChangingEventArgs
        Inherits CancelEventArgs
        Public Sub New(ByVal tab As UltraTab)
            Me.Tab = tab
        End Sub
        Public ReadOnly Property Tab As UltraTab
    End Class

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal previousSelectedTab As UltraTab, ByVal tab As UltraTab)
            Me.PreviousSelectedTab = previousSelectedTab
            Me.Tab = tab
        End Sub
        Public ReadOnly Property PreviousSelectedTab As UltraTab
        Public ReadOnly Property Tab As UltraTab
    End Class

    Public Class UltraTabPageControl
        Inherits Panel
        Public Property Tab As UltraTab
    End Class

    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend Owner As UltraTabControl
        Friend ReadOnly Header As New TabPage
        Public Sub New()
        End Sub
        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Private _page As UltraTabPageControl
        Public Property TabPage As UltraTabPageControl
            Get
                Return _page
            End Get
            Set(ByVal value As UltraTabPageControl)
                _page = value
                If value IsNot Nothing Then value.Tab = Me
            End Set
        End Property
        Public Property Text As String
            Get
                Return Header.Text
            End Get
            Set(ByVal value As String)
                Header.Text = value
            End Set
        End Property
        Private _visible As Boolean = True
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If Owner IsNot Nothing Then Owner.RefreshHeaders()
            End Set
        End Property
        Public Property Enabled As Boolean = True
        Public Property Selected As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.SelectedTab Is Me
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Owner IsNot Nothing Then Owner.SelectedTab = Me
            End Set
        End Property
        ''' <summary>Position among the visible tabs; -1 when hidden.</summary>
        Public Property VisibleIndex As Integer
            Get
                If Owner Is Nothing Then Return -1
                Return Owner.Strip.TabPages.IndexOf(Header)
            End Get
            Set(ByVal value As Integer)
                If Owner Is Nothing Then Return
                Owner.Tabs.Remove(Me)
                Dim visibleBefore = 0, pos = 0
                While pos < Owner.Tabs.Count AndAlso visibleBefore < value
                    If Owner.Tabs(pos).Visible Then visibleBefore += 1
                    pos += 1
                End While
                Owner.Tabs.Insert(pos, Me)
                Owner.RefreshHeaders()
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Inherits List(Of UltraTab)
        Private ReadOnly _owner As UltraTabControl
        Friend Sub New(ByVal owner As UltraTabControl)
            _owner = owner
        End Sub
        Public Shadows Sub AddRange(ByVal tabs As UltraTab())
            For Each t In tabs
                t.Owner = _owner
            Next
            MyBase.AddRange(tabs)
            _owner.RefreshHeaders()
        End Sub
        Public Shadows Function Add(ByVal key As String, ByVal text As String) As UltraTab
            Dim t As New UltraTab(key) With {.Text = text, .Owner = _owner}
            MyBase.Add(t)
            _owner.RefreshHeaders()
            Return t
        End Function
        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraTab
            Get
                Return Me.FirstOrDefault(Function(t) t.Key = key)
            End Get
        End Property
    End Class

    Public Class UltraTabControl
        Inherits Panel
        Implements ISupportInitialize
        Friend ReadOnly Strip As New TabControl With {.Dock = DockStyle.Top, .Height = 24}
        Private _selected As UltraTab
        Private _refreshing As Boolean
        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            Controls.Add(Strip)
            AddHandler Strip.Selecting, AddressOf Strip_Selecting
            AddHandler Strip.SelectedIndexChanged, Sub() If Not _refreshing Then ShowTab(TabOf(Strip.SelectedTab))
        End Sub
        Public ReadOnly Property Tabs As UltraTabsCollection
        Private _sharedPage As UltraTabSharedControlsPage
        ''' <summary>Controls added to SharedControls before the page is set (Account.Designer.vb:1698)
        ''' move over to it.</summary>
        Public Property SharedControlsPage As UltraTabSharedControlsPage
            Get
                Return _sharedPage
            End Get
            Set(ByVal value As UltraTabSharedControlsPage)
                If _sharedPage IsNot Nothing AndAlso value IsNot Nothing AndAlso value IsNot _sharedPage Then
                    value.Controls.AddRange(_sharedPage.Controls.Cast(Of Control).ToArray())
                End If
                _sharedPage = value
            End Set
        End Property
        Public ReadOnly Property SharedControls As ControlCollection
            Get
                If _sharedPage Is Nothing Then _sharedPage = New UltraTabSharedControlsPage
                Return _sharedPage.Controls
            End Get
        End Property
        ''' <summary>
        ''' These appearances and the Style and ViewStyle below are only stored; the headers stay
        ''' plain WinForms tabs whatever they hold, unlike Infragistics, where they set how the tabs
        ''' are drawn.
        ''' </summary>
        Public Property ActiveTabAppearance As New Appearance
        Public Property Appearance As New Appearance
        Public Property SelectedTabAppearance As New Appearance
        Public Property TabHeaderAreaAppearance As New Appearance
        Public Property Style As UltraTabControlStyle
        Public Property ViewStyle As ViewStyle
        Public Event SelectedTabChanging(ByVal sender As Object, ByVal e As SelectedTabChangingEventArgs)
        Public Event SelectedTabChanged(ByVal sender As Object, ByVal e As SelectedTabChangedEventArgs)

        Public Property SelectedTab As UltraTab
            Get
                Return _selected
            End Get
            Set(ByVal value As UltraTab)
                If value Is Nothing OrElse value Is _selected Then Return
                Dim e As New SelectedTabChangingEventArgs(value)
                RaiseEvent SelectedTabChanging(Me, e)
                If e.Cancel OrElse Not value.Enabled Then Return
                ShowTab(value)
            End Set
        End Property

        Private Function TabOf(ByVal header As TabPage) As UltraTab
            Return Tabs.FirstOrDefault(Function(t) t.Header Is header)
        End Function

        Private Sub Strip_Selecting(ByVal sender As Object, ByVal e As TabControlCancelEventArgs)
            If _refreshing Then Return
            Dim t = TabOf(e.TabPage)
            If t Is Nothing OrElse t Is _selected Then Return
            Dim args As New SelectedTabChangingEventArgs(t)
            RaiseEvent SelectedTabChanging(Me, args)
            e.Cancel = args.Cancel OrElse Not t.Enabled
        End Sub

        ''' <summary>Shows the page of the tab, moves the shared controls onto it and raises SelectedTabChanged.</summary>
        Private Sub ShowTab(ByVal tab As UltraTab)
            If tab Is Nothing OrElse tab Is _selected Then Return
            Dim previous = _selected
            _selected = tab
            For Each t In Tabs
                If t.TabPage IsNot Nothing Then
                    If t.TabPage.Parent Is Nothing Then Controls.Add(t.TabPage)
                    t.TabPage.Dock = DockStyle.Fill
                    t.TabPage.Visible = (t Is tab)
                End If
            Next
            MoveShared(tab)
            If tab.TabPage IsNot Nothing Then tab.TabPage.BringToFront()
            _refreshing = True
            If Strip.TabPages.Contains(tab.Header) Then Strip.SelectedTab = tab.Header
            _refreshing = False
            RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(previous, tab))
        End Sub

        Private ReadOnly _shared As New List(Of Control)
        ''' <summary>Moves the controls of the shared page (and those moved before) onto the page of the tab.</summary>
        Private Sub MoveShared(ByVal tab As UltraTab)
            If SharedControlsPage Is Nothing OrElse tab Is Nothing OrElse tab.TabPage Is Nothing Then Return
            SharedControlsPage.Visible = False
            For Each c As Control In SharedControlsPage.Controls.Cast(Of Control).ToList()
                If Not _shared.Contains(c) Then _shared.Add(c)
            Next
            For Each c In _shared
                If c.Parent IsNot tab.TabPage Then tab.TabPage.Controls.Add(c)
            Next
        End Sub

        ''' <summary>Puts the headers of the visible tabs into the strip, in the order of Tabs.</summary>
        Friend Sub RefreshHeaders()
            _refreshing = True
            Strip.TabPages.Clear()
            For Each t In Tabs
                If t.Visible Then Strip.TabPages.Add(t.Header)
            Next
            Strip.SendToBack()
            If _selected IsNot Nothing AndAlso Strip.TabPages.Contains(_selected.Header) Then Strip.SelectedTab = _selected.Header
            _refreshing = False
            If _selected Is Nothing OrElse Not _selected.Visible Then
                Dim first = Tabs.FirstOrDefault(Function(t) t.Visible)
                If first IsNot Nothing Then ShowTab(first)
            End If
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is UltraTabPageControl OrElse TypeOf e.Control Is UltraTabSharedControlsPage Then
                e.Control.Dock = DockStyle.Fill
                e.Control.Visible = (_selected IsNot Nothing AndAlso _selected.TabPage Is e.Control)
                Strip.SendToBack()
            End If
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            RefreshHeaders()
            MoveShared(_selected)
        End Sub
    End Class
End Namespace
