''' <summary>Jobs of cls_infragistics and toolbar on editors, combos and the toolbars manager.</summary>
Public Class SteuerelementTests
    ''' <summary>
    ''' A subclass of UltraTextEditor, so the tests can show that the helpers match a control's
    ''' exact type and leave derived editors alone.
    ''' </summary>
    Private Class EigenerTextEditor
        Inherits UltraTextEditor
    End Class

    <Fact>
    Public Sub ReadOnlyAndEnabled_WalkChildrenOnlyWhenAsked_ExactTypesOnly()
        ' Every control is placed on a real form, so the helpers can walk the control tree from
        ' it.
        Using f As New Form
            Dim panel As New Panel
            Dim ute As New UltraTextEditor, une As New UltraNumericEditor, eigen As New EigenerTextEditor
            Dim uce As New UltraComboEditor, ucb As New UltraCombo, udt As New UltraDateTimeEditor
            panel.Controls.AddRange({ute, une, eigen, uce})
            f.Controls.AddRange({panel, ucb, udt})
            ' Without the third argument, only the form's direct children change: ucb and udt. The
            ' editors inside the panel keep ReadOnly False.
            cls_infragistics.SetControlReadOnly(f, True)
            Assert.True(ucb.ReadOnly And udt.ReadOnly)
            Assert.False(ute.ReadOnly)
            ' With the third argument set, the helper also descends into the panel. eigen keeps
            ' ReadOnly False because its type is only derived from UltraTextEditor.
            cls_infragistics.SetControlReadOnly(f, True, True)
            Assert.True(ute.ReadOnly And une.ReadOnly And uce.ReadOnly)
            Assert.False(eigen.ReadOnly)
            ' The recursive Enabled pass switches off every listed Infragistics type. The panel, a
            ' plain WinForms control, stays enabled, and so does the derived editor.
            cls_infragistics.SetControlEnabled(f, False, True)
            Assert.False(ute.Enabled Or une.Enabled Or uce.Enabled Or ucb.Enabled Or udt.Enabled)
            Assert.True(eigen.Enabled And panel.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MonthCombo_GermanNamesAndSelection()
        Using f As New Form
            Dim a As New UltraComboEditor, b As New UltraComboEditor
            f.Controls.AddRange({a, b})
            ' The date overload fills twelve German month names and selects the date's month. For
            ' a date in May this gives Value 5 and Text "Mai".
            cls_infragistics.puss_uce_fill_month(a, #5/10/2024#)
            Assert.Equal(12, a.Items.Count)
            Assert.Equal(5, a.Value)
            Assert.Equal("Mai", a.Text)
            ' The list overload takes a month number instead of a date: 3 selects "März" in each
            ' combo of the list.
            cls_infragistics.puss_uce_fill_month(New List(Of UltraComboEditor) From {b}, 3)
            Assert.Equal("März", b.Text)
            ' A second fill without a selection adds twelve more items to the twelve already
            ' there, giving 24. The fill appends and does not clear.
            cls_infragistics.puss_uce_fill_month(b)
            Assert.Equal(24, b.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub YearCombo_RangeAroundThisYearAndSelection()
        Using f As New Form
            Dim a As New UltraComboEditor, b As New UltraComboEditor
            f.Controls.AddRange({a, b})
            Dim jahr = Now.Year
            ' The arguments are 1 year back, 2 years ahead and a year to select. That yields
            ' jahr-1, jahr, jahr+1, jahr+2: four items, starting at jahr-1, with jahr+2 selected.
            cls_infragistics.puss_uce_fill_year(New List(Of UltraComboEditor) From {a}, 1, 2, jahr + 2)
            Assert.Equal(4, a.Items.Count)
            Assert.Equal(jahr - 1, a.Items(0).DataValue)
            Assert.Equal(jahr + 2, a.Value)
            ' With 0 and 0 only the current year is listed. The date's year is not among the
            ' items, so nothing is selected and SelectedIndex stays -1.
            cls_infragistics.puss_uce_fill_year(b, #1/1/2000#, 0, 0)
            Assert.Equal(1, b.Items.Count)
            Assert.Equal(-1, b.SelectedIndex)
        End Using
    End Sub

    ''' <summary>
    ''' Builds one configuration row. The caption is always the key plus " Text", so the test can
    ''' tell which row a tool came from.
    ''' </summary>
    Private Shared Function Eintrag(ByVal typ As String, ByVal id As Integer, ByVal key As String, Optional ByVal tab As Integer = 0, Optional ByVal gruppe As Integer = 0, Optional ByVal sichtbar As Boolean = True, Optional ByVal groesse As Integer = 0) As system_config.cls_toolbarsmanager_configuration
        Return New system_config.cls_toolbarsmanager_configuration With {.Type = typ, .Id = id, .Key = key, .Caption = key & " Text", .Id_tab = tab, .Id_group = gruppe, .Visible = sichtbar, .Size = groesse}
    End Function

    <Fact>
    Public Sub Toolbar_TabsGroupsAndToolsNestedById_HiddenAndOrphansLeftOut()
        ' Real PNG bytes, so the large image of the tool can be decoded into an Image.
        Dim bild As New IO.MemoryStream
        Using bmp As New Bitmap(4, 4)
            bmp.Save(bild, Imaging.ImageFormat.Png)
        End Using
        Dim speichern = Eintrag("tool", 1, "speichern", gruppe:=10, groesse:=1)
        speichern.Image_large = bild.ToArray()
        ' The tool is listed before its group and tab, so the nesting must follow the Id_group and
        ' Id_tab links, not list order. Left out are: the hidden tab, the group whose tab 300 does
        ' not exist, the hidden tool, and the row whose type "Tool" differs from "tool" only in
        ' case.
        Dim lst As New List(Of system_config.cls_toolbarsmanager_configuration) From {
            speichern, Eintrag("group", 10, "datei", tab:=100), Eintrag("tab", 100, "start"),
            Eintrag("tab", 200, "versteckt", sichtbar:=False), Eintrag("group", 20, "verwaist", tab:=300),
            Eintrag("tool", 2, "drucken", gruppe:=10, sichtbar:=False), Eintrag("Tool", 3, "falscher_typ", gruppe:=10)}
        Dim utm As New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        ixledor.infragisticstools.toolbar.puss_create_ultratoolbars_manager(utm, lst)
        Assert.Equal({"start"}, utm.Ribbon.Tabs.Select(Function(t) t.Key))
        Dim gruppe = utm.Ribbon.Tabs(0).Groups.Single()
        Assert.Equal("datei", gruppe.Key)
        Assert.Equal(Infragistics.Win.UltraWinToolbars.RibbonToolSize.Large, gruppe.PreferredToolSize)
        Dim tool = gruppe.Tools.Single()
        Assert.Equal("speichern Text", tool.SharedProps.Caption)
        Assert.Equal(Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal, tool.InstanceProps.PreferredSizeOnRibbon)
        Assert.IsAssignableFrom(Of Image)(tool.SharedProps.AppearancesLarge.Appearance.Image)
        Assert.Null(tool.SharedProps.AppearancesSmall.Appearance.Image)
        ' Building a second time into the same manager throws, so each build needs a fresh
        ' UltraToolbarsManager.
        Assert.ThrowsAny(Of Exception)(Sub() ixledor.infragisticstools.toolbar.puss_create_ultratoolbars_manager(utm, lst))
    End Sub
End Class
