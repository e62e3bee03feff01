''' <summary>Layouts, positions and captions stored in the database (SQL Server stand-in over SQLite).</summary>
Public Class DatenbankTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own database file and form.
    ''' </summary>
    Private ReadOnly u As New Umgebung
    Private ReadOnly user As Guid = Guid.NewGuid
    Private ReadOnly client As Guid = Guid.NewGuid

    ''' <summary>
    ''' Points the global database and credentials at this test's environment. The client is cleared
    ''' so that only the test at 280 has a style template.
    ''' </summary>
    Public Sub New()
        variables.cls_database_global = u.Db
        system_config.pcls_credentials = New system_config.cls_credentials With {.id_user = user, .id_client = client, .language = "Englisch"}
        system_config.pcls_client = Nothing
    End Sub

    ''' <summary>
    ''' Removes the form and the temporary database file after each test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        u.Dispose()
    End Sub

    <Fact>
    Public Sub GridLayout_SavedAndLoadedPerUser_FiltersBackToContains()
        Dim g = u.Grid()
        g.DisplayLayout.Bands(0).Columns("Ziel").Width = 211
        g.DisplayLayout.Bands(0).Columns("Betrag").Hidden = True
        g.DisplayLayout.Bands(0).Columns("Ziel").FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals
        ' Saving twice with the same keys must still leave one layout that loads cleanly.
        Assert.True(cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 1, True, True, user, client).status)
        Assert.True(cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 1, True, True, user, client).status)
        Dim neu = u.Grid()
        Assert.True(cls_infragistics.gpf_UltraGrid_Laden(u.Verbindung(), "frm_test", neu, 1, user, client).status)
        Assert.Equal(211, neu.DisplayLayout.Bands(0).Columns("Ziel").Width)
        ' Hidden columns show up as invisible in the DataGridView view of the grid that Spalte
        ' returns.
        Assert.False(Umgebung.Spalte(neu, "Betrag").Visible)
        ' The filter operator was saved as Equals but comes back as Contains.
        Assert.Equal(FilterOperatorDefaultValue.Contains, neu.DisplayLayout.Bands(0).Columns("Ziel").FilterOperatorDefaultValue)
    End Sub

    <Fact>
    Public Sub GridLayout_SavedWithoutFilter_ClearsTheFiltersOfTheGridToo()
        Dim g = u.Grid()
        ' The XML filter Ziel = "Ham" leaves one visible row (Hamburg) out of three.
        g.DisplayLayout.LoadFromXml(New IO.MemoryStream(Text.Encoding.UTF8.GetBytes("<Layout><Band Index=""0""><Filter Key=""Ziel"" Value=""Ham"" /></Band></Layout>")), PropertyCategories.All)
        Assert.Equal(1, CType(g, DataGridView).Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Visible))
        ' Saving with the fifth argument False brings all three rows back, so that call also
        ' clears the filters of the live grid.
        cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 1, False, True, user, client)
        Assert.Equal(3, CType(g, DataGridView).Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Visible))
    End Sub

    <Fact>
    Public Sub GridLayout_WithoutUserRowTakesDefaultRow_SaveGridFalseOnlyDeletes()
        Dim g = u.Grid()
        g.DisplayLayout.Bands(0).Columns("Ziel").Header.Caption = "Standard"
        cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 2, True, True, Guid.Empty, client)
        cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 2, True, False, user, client)
        Dim neu = u.Grid()
        ' No row for the user exists, so the load picks up the default caption "Standard".
        Assert.True(cls_infragistics.gpf_UltraGrid_Laden(u.Verbindung(), "frm_test", neu, 2, user, client).status)
        Assert.Equal("Standard", Umgebung.Spalte(neu, "Ziel").HeaderText)
        Dim leer = u.Grid()
        ' Nothing was saved under id 3; the load still reports success and the grid keeps its own
        ' caption.
        Assert.True(cls_infragistics.gpf_UltraGrid_Laden(u.Verbindung(), "frm_test", leer, 3, user, client).status)
        Assert.Equal("Ziel", Umgebung.Spalte(leer, "Ziel").HeaderText)
    End Sub

    <Fact>
    Public Sub GridLayout_IntegerIdsFallBackToRowWithoutUser()
        Dim g = u.Grid()
        g.DisplayLayout.Bands(0).Columns("Ziel").Hidden = True
        ' Integer ids work where Guids are expected.
        cls_infragistics.gpf_UltraGrid_Speichern(u.Verbindung(), "frm_test", g, 1, True, True, 7, 9)
        ' Clearing IDUser leaves only a user-less row for client 9, so the load at 176 for user 8
        ' falls back to it.
        u.Ausfuehren("UPDATE tbl_sys_user_settings_masks SET IDUser = NULL WHERE IDMandant = @p0", 9)
        Dim neu = u.Grid()
        Assert.True(cls_infragistics.gpf_UltraGrid_Laden(u.Verbindung(), "frm_test", neu, 1, 8, 9).status)
        Assert.False(Umgebung.Spalte(neu, "Ziel").Visible)
    End Sub

    <Fact>
    Public Sub GridLayout_ConnectionStringVariants_AlternateName_ErrorsAreThrown()
        Dim g = u.Grid()
        g.DisplayLayout.Bands(0).Columns("Ziel").Header.VisiblePosition = 0
        g.DisplayLayout.Bands(0).Columns("ID").Header.VisiblePosition = 4
        ' The layout is stored under "gemeinsam" rather than the control name. That lets the grid
        ' named "anderer_name" load it at 187.
        cls_infragistics.puss_ultragrid_save("Data Source=" & u.Datei, "frm_test", g, 1, False, True, user, client, "gemeinsam")
        Dim neu = u.Grid("anderer_name")
        cls_infragistics.puss_ultragrid_load("Data Source=" & u.Datei, "frm_test", neu, 1, user, client, "gemeinsam")
        Assert.Equal(0, Umgebung.Spalte(neu, "Ziel").DisplayIndex)
        Assert.Equal(4, Umgebung.Spalte(neu, "ID").DisplayIndex)
        ' A database path that does not exist makes the load throw instead of returning a status.
        Assert.ThrowsAny(Of Exception)(Sub() cls_infragistics.puss_ultragrid_load("Data Source=/nicht/da/x.db", "frm_test", neu, 1, user, client))
    End Sub

    <Fact>
    Public Sub ComboLayout_SavedAndLoaded_IdColumnsHidden()
        Dim c = NeueCombo()
        c.DisplayLayout.Bands(0).Columns("Name").Width = 150
        ' Of the two id-like columns, "ID_Typ" is hidden and "id_klein" stays visible.
        cls_infragistics.gpf_UltraCombo_ID_ausblenden(c)
        Assert.True(c.DisplayLayout.Bands(0).Columns("ID_Typ").Hidden)
        Assert.False(c.DisplayLayout.Bands(0).Columns("id_klein").Hidden)
        Assert.True(cls_infragistics.gpf_UltraCombo_Speichern(u.Verbindung(), "frm_test", c, 1, True, True, user, client).status)
        Dim neu = NeueCombo()
        Assert.True(cls_infragistics.gpf_UltraCombo_Laden(u.Verbindung(), "frm_test", neu, 1, user, client).status)
        Assert.Equal(150, neu.DisplayLayout.Bands(0).Columns("Name").Width)
        ' The hidden flag set before the save comes back with the loaded layout.
        Assert.True(neu.DisplayLayout.Bands(0).Columns("ID_Typ").Hidden)
    End Sub

    ''' <summary>
    ''' Builds a combo with one hand-made band of three columns, so no data source is needed.
    ''' </summary>
    Private Function NeueCombo() As UltraCombo
        Dim band As New UltraGridBand("", -1)
        band.Columns.AddRange(New Object() {New UltraGridColumn("ID_Typ", 0), New UltraGridColumn("Name", 1), New UltraGridColumn("id_klein", 2)})
        Dim c As New UltraCombo With {.Name = "ucb_typ"}
        c.DisplayLayout.BandsSerializer.Add(band)
        Return c
    End Function

    <Fact>
    Public Sub Messages_AndControlLanguage_GoIntoTheGridCustomizer()
        u.Ausfuehren("INSERT INTO tbl_sys_user_settings_language (Language, Field, Description) VALUES (@p0, @p1, @p2)", "Deutsch", "RowFilterDropDownAllItem", "(Alle)")
        u.Ausfuehren("INSERT INTO tbl_sys_controls_language (control, field, description, language) VALUES (@p0, @p1, @p2, @p3)", "ultrawingrid", "GroupByBoxDefaultPrompt", "Spalte hierher ziehen", "Deutsch")
        u.Ausfuehren("INSERT INTO tbl_sys_controls_language (control, field, description, language) VALUES (@p0, @p1, @p2, @p3)", "UltraWinTree", "Tree_Expand", "Aufklappen", "Deutsch")
        Assert.True(cls_infragistics.gpf_UltraGrid_Meldungen(u.Verbindung()).status)
        cls_infragistics.puss_controls_language("Data Source=" & u.Datei, "ultrawingrid", "Deutsch")
        Dim rc = Infragistics.Win.UltraWinGrid.Resources.Customizer
        Assert.Equal("(Alle)", rc.GetCustomizedString("RowFilterDropDownAllItem"))
        Assert.Equal("Spalte hierher ziehen", rc.GetCustomizedString("GroupByBoxDefaultPrompt"))
        Dim baum As New Infragistics.Shared.ResourceCustomizer
        ' This call fills the customizer it is given from the row with control UltraWinTree.
        cls_infragistics.puss_ultraganttview_language(baum)
        Assert.Equal("Aufklappen", baum.GetCustomizedString("Tree_Expand"))
    End Sub

    <Fact>
    Public Sub GridCaptions_ByLanguage_LaterSortingWins_SearchGridHidesFirst()
        ' A default caption (sorting 1), a caption for this form and grid (sorting 2), and a
        ' caption for a column the grid does not have. The higher sorting wins ("Target"), and the
        ' third row causes no error.
        For Each row In {New Object() {"ultrawingrid", "default", 0, "Ziel", "Destination", "Englisch", "default", 1},
                         New Object() {"ultrawingrid", "udg_fahrten", 0, "Ziel", "Target", "Englisch", "frm_test", 2},
                         New Object() {"ultrawingrid", "default", 0, "Fehlt", "Missing", "Englisch", "default", 3}}
            u.Ausfuehren("INSERT INTO tbl_sys_inscriptions (control, name, band2, name2, text2, language, form, sorting) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", row)
        Next
        Dim g = u.Grid()
        cls_infragistics.puss_ultragrid_label_language("Data Source=" & u.Datei, g, "Englisch", "frm_test", "udg_fahrten")
        Assert.Equal("Target", Umgebung.Spalte(g, "Ziel").HeaderText)
        Dim suche = u.Grid()
        ' SearchGrid uses the default caption "Destination", hides ID and selects whole rows on
        ' click.
        cls_infragistics.SearchGrid(suche)
        Assert.Equal("Destination", Umgebung.Spalte(suche, "Ziel").HeaderText)
        Assert.False(Umgebung.Spalte(suche, "ID").Visible)
        Assert.Equal(CellClickAction.RowSelect, suche.DisplayLayout.Override.CellClickAction)
    End Sub

    <Fact>
    Public Sub ControlCaptions_FindTheGridByNameOnTheOpenForm()
        u.Ausfuehren("INSERT INTO tbl_sys_inscriptions (control, name, band2, name2, text2, language, form, sorting) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", "ultrawingrid", "udg_fahrten", 0, "Betrag", "Amount", "Englisch", "frm_test", 1)
        ' A label row whose control is not on the form must not stop the grid caption from being
        ' set.
        u.Ausfuehren("INSERT INTO tbl_sys_inscriptions (control, name, band2, name2, text2, language, form, sorting) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", "ultralabel", "ul_x", 0, "", "", "Englisch", "frm_test", 2)
        Dim g = u.Grid()
        u.Form.Name = "frm_test"
        ' The form is shown before the call, which looks for the grid by name on the open form.
        u.Form.Show()
        cls_infragistics.puss_control_label_language("Data Source=" & u.Datei, "frm_test", "Englisch")
        Assert.Equal("Amount", Umgebung.Spalte(g, "Betrag").HeaderText)
        u.Form.Hide()
    End Sub

    <Fact>
    Public Sub ObjectPosition_SavedLoaded_DefaultsWhenMissing()
        ' The second save with new values replaces the first, so the load returns 41,61.
        Dim r = cls_infragistics.gpf_Object_Position_Size_Save(u.Verbindung(), "frm_test", "udg_fahrten", "Position", 40, 60, user, client)
        Assert.True(r.status)
        cls_infragistics.gpf_Object_Position_Size_Save(u.Verbindung(), "frm_test", "udg_fahrten", "Position", 41, 61, user, client)
        Dim p = cls_infragistics.gpf_Object_Position_Size_Load(u.Verbindung(), "frm_test", "udg_fahrten", "Position", user, client)
        Assert.Equal({41, 61}, {p.x, p.y})
        ' No size was saved for these ids, so the defaults 300 by 150 come back.
        Dim s = cls_infragistics.gpf_Object_Position_Size_Load(u.Verbindung(), "frm_test", "udg_fahrten", "Size", 1, 2)
        Assert.Equal({300, 150}, {s.x, s.y})
        ' No position exists for empty ids, so -1,-1 comes back.
        Dim f = cls_infragistics.gpf_Object_Position_Size_Load(u.Verbindung(), "frm_test", "udg_fahrten", "Position", Guid.Empty, Guid.Empty)
        Assert.Equal({-1, -1}, {f.x, f.y})
        ' ObjectPosition takes the user and client from the global credentials set in the
        ' constructor, so it finds the saved 41,61.
        Dim op = cls_infragistics.ObjectPosition(New system_config.cls_forms With {.formname = "frm_test"}, u.Grid())
        Assert.Equal({41, 61}, {op.X, op.Y})
        ' With no global database, ObjectPosition returns Nothing.
        variables.cls_database_global = Nothing
        Assert.Null(cls_infragistics.ObjectPosition(New system_config.cls_forms With {.formname = "frm_test"}, u.Grid()))
    End Sub

    <Fact>
    Public Sub UltraWinGrid_PusFormat_PresetOptionsHidingAndMessages()
        ' The template is the layout of a plain grid, saved next to the database file. The client
        ' points to it through style_path and style_name.
        Dim vorlage = IO.Path.ChangeExtension(u.Datei, ".xml")
        u.Grid("v").DisplayLayout.SaveAsXml(vorlage)
        system_config.pcls_client = New system_config.cls_client With {.style_path = IO.Path.GetDirectoryName(vorlage), .style_name = IO.Path.GetFileName(vorlage), .language = "Englisch"}
        u.Ausfuehren("INSERT INTO tbl_sys_user_settings_language (Language, Field, Description) VALUES (@p0, @p1, @p2)", "Englisch", "SummaryFooterCaption", "Totals")
        Dim w As New cls_infragistics.cls_ultrawingrid With {.grid = u.Grid()}
        ' With edit True and group False the cell click becomes EditAndSelectText, the view is
        ' horizontal and X_Intern is hidden.
        w.pus_format(New Dictionary(Of String, Object) From {{"edit", True}, {"group", False}})
        IO.File.Delete(vorlage)
        Assert.Equal(CellClickAction.EditAndSelectText, w.grid.DisplayLayout.Override.CellClickAction)
        Assert.Equal(ViewStyleBand.Horizontal, w.grid.DisplayLayout.ViewStyleBand)
        Assert.False(Umgebung.Spalte(w.grid, "X_Intern").Visible)
        Assert.Equal("Totals", Infragistics.Win.UltraWinGrid.Resources.Customizer.GetCustomizedString("SummaryFooterCaption"))
        system_config.pcls_client = Nothing
        ' Without a client, pus_format throws. The template file is already gone at this point
        ' too.
        Assert.ThrowsAny(Of Exception)(Sub() w.pus_format())
    End Sub
End Class
