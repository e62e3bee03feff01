' Stand-in for Infragistics.Win.UltraWinToolbars (ribbon of the toolbars manager): tools are registered in
' the manager by key, ribbon groups refer to them by key, and the ribbon is shown as a ToolStrip per tab
' group (large tools with the large image above the caption) when DockWithinContainer is set.
Namespace Infragistics.Win.UltraWinToolbars
    Public Enum RibbonToolSize
        [Default] = 0
        ImageOnly = 1
        Normal = 2
        Large = 3
    End Enum

    Public Class AppearancesHolder
        Public Property Appearance As New Appearance
    End Class

    Public Class SharedProps
        Public Property Caption As String
        Public ReadOnly Property AppearancesLarge As New AppearancesHolder
        Public ReadOnly Property AppearancesSmall As New AppearancesHolder
    End Class

    Public Class InstanceProps
        Public Property PreferredSizeOnRibbon As RibbonToolSize
    End Class

    Public MustInherit Class ToolBase
        Protected Sub New(ByVal key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As String
        Public ReadOnly Property SharedProps As New SharedProps
        Public ReadOnly Property InstanceProps As New InstanceProps
    End Class

    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub
    End Class

    ''' <summary>The tools of the manager, by unique key.</summary>
    Public Class RootToolsCollection
        Inherits List(Of ToolBase)
        Public Shadows Sub Add(ByVal tool As ToolBase)
            If Exists(tool.Key) Then Throw New ArgumentException("Key already exists: " & tool.Key, "tool")
            MyBase.Add(tool)
        End Sub
        Public Shadows Function Exists(ByVal key As String) As Boolean
            Return Me.Any(Function(t) t.Key = key)
        End Function
        Default Public Overloads ReadOnly Property Item(ByVal key As String) As ToolBase
            Get
                Dim t = Me.FirstOrDefault(Function(x) x.Key = key)
                If t Is Nothing Then Throw New ArgumentException("Key not found: " & key, "key")
                Return t
            End Get
        End Property
    End Class

    ''' <summary>The tools of a ribbon group; AddTool takes a tool of the manager by key.</summary>
    Public Class ToolsCollection
        Inherits List(Of ToolBase)
        Friend Group As RibbonGroup
        Public Function AddTool(ByVal key As String) As ToolBase
            Dim manager = Group?.Tab?.Manager
            If manager Is Nothing Then Throw New InvalidOperationException("The group belongs to no toolbars manager.")
            Dim t = manager.Tools(key)
            Add(t)
            manager.Changed()
            Return t
        End Function
    End Class

    Public Class RibbonGroup
        Public Sub New(ByVal key As String, ByVal caption As String)
            Me.Key = key
            Me.Caption = caption
            Tools = New ToolsCollection With {.Group = Me}
        End Sub
        Public ReadOnly Property Key As String
        Public Property Caption As String
        Public Property PreferredToolSize As RibbonToolSize
        Public ReadOnly Property Tools As ToolsCollection
        Friend Tab As RibbonTab
    End Class

    Public Class RibbonGroupCollection
        Inherits List(Of RibbonGroup)
        Friend Tab As RibbonTab
        Public Shadows Sub Add(ByVal group As RibbonGroup)
            group.Tab = Tab
            MyBase.Add(group)
            Tab.Manager?.Changed()
        End Sub
    End Class

    Public Class RibbonTab
        Public Sub New(ByVal key As String, ByVal caption As String)
            Me.Key = key
            Me.Caption = caption
            Groups = New RibbonGroupCollection With {.Tab = Me}
        End Sub
        Public ReadOnly Property Key As String
        Public Property Caption As String
        Public ReadOnly Property Groups As RibbonGroupCollection
        Friend Manager As UltraToolbarsManager
    End Class

    Public Class RibbonTabCollection
        Inherits List(Of RibbonTab)
        Friend Manager As UltraToolbarsManager
        Public Shadows Sub Add(ByVal tab As RibbonTab)
            If Me.Any(Function(t) t.Key = tab.Key) Then Throw New ArgumentException("Key already exists: " & tab.Key, "tab")
            tab.Manager = Manager
            MyBase.Add(tab)
            Manager.Changed()
        End Sub
    End Class

    Public Class Ribbon
        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Tabs = New RibbonTabCollection With {.Manager = manager}
        End Sub
        Public ReadOnly Property Tabs As RibbonTabCollection
        ''' <summary>
        ''' Only stored here. Changed never reads Visible, so the ribbon view is built whenever
        ''' DockWithinContainer is set, even while Visible is False. The library's ribbon is hidden
        ''' when Visible is False.
        ''' </summary>
        Public Property Visible As Boolean = True
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs
        Public Sub New(ByVal tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool As ToolBase
    End Class

    ''' <summary>Holds the tools and the ribbon; shows the ribbon's tabs as a TabControl of ToolStrips in DockWithinContainer.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Public Sub New()
            Ribbon = New Ribbon(Me)
        End Sub
        Public Sub New(ByVal container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public ReadOnly Property Ribbon As Ribbon
        Public ReadOnly Property Tools As New RootToolsCollection
        Public Event ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
        Private _container As Control
        Private _view As TabControl
        Public Property DockWithinContainer As Control
            Get
                Return _container
            End Get
            Set(ByVal value As Control)
                _container = value
                Changed()
            End Set
        End Property
        ''' <summary>
        ''' Each added tab, group or tool rebuilds every tab page. A caption or size changed later
        ''' stays unshown until the next rebuild. Group captions never appear, and groups are only
        ''' split by separators, unlike the library's ribbon.
        ''' </summary>
        Friend Sub Changed()
            If _container Is Nothing Then Return
            If _view Is Nothing Then
                _view = New TabControl With {.Dock = DockStyle.Top, .Height = 96}
                _container.Controls.Add(_view)
            End If
            _view.TabPages.Clear()
            For Each t In Ribbon.Tabs
                Dim page As New TabPage(t.Caption)
                Dim strip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden}
                For Each g In t.Groups
                    If strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator)
                    For Each tool In g.Tools
                        ' ImageOnly and Normal both give a small button that still shows its
                        ' caption, whereas the library's ribbon shows no caption for an ImageOnly
                        ' tool.
                        Dim large = If(tool.InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Default, g.PreferredToolSize, tool.InstanceProps.PreferredSizeOnRibbon) = RibbonToolSize.Large
                        Dim img = TryCast(If(large, tool.SharedProps.AppearancesLarge, tool.SharedProps.AppearancesSmall).Appearance.Image, Image)
                        Dim b As New ToolStripButton(tool.SharedProps.Caption, img) With {.TextImageRelation = If(large, TextImageRelation.ImageAboveText, TextImageRelation.ImageBeforeText), .Tag = tool}
                        Dim clicked = tool
                        AddHandler b.Click, Sub() RaiseEvent ToolClick(Me, New ToolClickEventArgs(clicked))
                        strip.Items.Add(b)
                    Next
                Next
                page.Controls.Add(strip)
                _view.TabPages.Add(page)
            Next
        End Sub
    End Class
End Namespace
