''' <summary>gpf_UltraGrid_Format and the single-column jobs of cls_infragistics on a real grid.</summary>
Public Class FormatTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets a fresh form, grid data and database file.
    ''' </summary>
    Private ReadOnly u As New Umgebung

    Public Sub Dispose() Implements IDisposable.Dispose
        u.Dispose()
    End Sub

    <Fact>
    Public Sub Format_ReadOnlyGridSelectsRowsAndAlignsByType()
        Dim g = u.Grid()
        ' Default formatting makes the grid read-only with full-row selection. Strings are
        ' left-aligned and the decimal is right-aligned, and only the string column Ziel gets the
        ' Contains filter; the integer ID keeps Default.
        Dim r = cls_infragistics.gpf_UltraGrid_Format(g, _FilterOperator:=FilterOperatorDefaultValue.Contains)
        Assert.True(r.status)
        Assert.Equal(CellClickAction.RowSelect, g.DisplayLayout.Override.CellClickAction)
        Assert.True(CType(g, DataGridView).ReadOnly)
        Assert.False(CType(g, DataGridView).AllowUserToAddRows)
        Assert.Equal(DataGridViewSelectionMode.FullRowSelect, CType(g, DataGridView).SelectionMode)
        Assert.Equal(Infragistics.Win.HAlign.Left, g.DisplayLayout.Bands(0).Columns("Ziel").CellAppearance.TextHAlign)
        Assert.Equal(Infragistics.Win.HAlign.Right, g.DisplayLayout.Bands(0).Columns("Betrag").CellAppearance.TextHAlign)
        Assert.Equal(FilterOperatorDefaultValue.Contains, g.DisplayLayout.Bands(0).Columns("Ziel").FilterOperatorDefaultValue)
        Assert.Equal(FilterOperatorDefaultValue.Default, g.DisplayLayout.Bands(0).Columns("ID").FilterOperatorDefaultValue)
    End Sub

    <Fact>
    Public Sub Format_WritableGridAllowsAddingAndEditing()
        Dim g = u.Grid()
        ' With these positional arguments the grid is editable, allows several selected rows and
        ' lets the user add rows.
        Assert.True(cls_infragistics.gpf_UltraGrid_Format(g, True, False).status)
        Assert.False(CType(g, DataGridView).ReadOnly)
        Assert.True(CType(g, DataGridView).MultiSelect)
        Assert.Equal(AllowAddNew.Yes, g.DisplayLayout.Override.AllowAddNew)
    End Sub

    <Fact>
    Public Sub Format_PresetFileIsAppliedFirst_MissingFileIsReported()
        Dim vorlage = u.Grid("vorlage")
        vorlage.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
        vorlage.DisplayLayout.Override.HeaderAppearance.ForeColor = Color.Navy
        Dim datei = IO.Path.ChangeExtension(u.Datei, ".xml")
        vorlage.DisplayLayout.SaveAsXml(datei)
        Dim g = u.Grid()
        ' The template's fit style and header colour are taken over, and the formatting after it
        ' still sets row selection.
        Assert.True(cls_infragistics.gpf_UltraGrid_Format(g, _ApplyPresetFromXml:=True, _ApplyPath:=datei).status)
        IO.File.Delete(datei)
        Assert.Equal(AutoFitStyle.ExtendLastColumn, g.DisplayLayout.AutoFitStyle)
        ' The colours are compared as ARGB values, because Color equality also compares the
        ' named-colour state.
        Assert.Equal(Color.Navy.ToArgb(), g.DisplayLayout.Override.HeaderAppearance.ForeColor.ToArgb())
        Assert.Equal(CellClickAction.RowSelect, g.DisplayLayout.Override.CellClickAction)
        ' The template was deleted at 336, so this call reports failure: status False, fehler True
        ' and a non-null wert.
        Dim fehlt = cls_infragistics.gpf_UltraGrid_Format(u.Grid("g2"), _ApplyPresetFromXml:=True, _ApplyPath:=datei)
        Assert.False(fehlt.status)
        Assert.True(fehlt.fehler)
        Assert.NotNull(fehlt.wert)
    End Sub

    <Fact>
    Public Sub Colours_HeaderAndActiveRow()
        Dim g = u.Grid()
        Assert.True(cls_infragistics.gpf_UltraGrid_Colors(g, Color.Red).status)
        Assert.True(cls_infragistics.gsf_UltraGrid_ForeColor(g, Color.Blue).status)
        Assert.Equal(Color.Red, g.DisplayLayout.Override.HeaderAppearance.ForeColor)
        Assert.Equal(Color.Blue, g.DisplayLayout.Override.ActiveRowAppearance.ForeColor)
    End Sub

    <Fact>
    Public Sub Money_FormatsWithCurrencyOfCulture_UnknownColumnIsReported()
        ' The culture is set on the thread, so the grid text and the expected currency string are
        ' formatted the same way.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim g = u.Grid()
        Assert.True(cls_infragistics.gpf_UltraGrid_Money(g, "Betrag").status)
        Assert.Equal("C", g.DisplayLayout.Bands(0).Columns("Betrag").Format)
        Assert.Equal(1234.5D.ToString("C"), g.Rows(0).Cells("Betrag").Text)
        ' An unknown column returns status False, with the column name in the message.
        Dim r = cls_infragistics.gpf_UltraGrid_Money(g, "Preis")
        Assert.False(r.status)
        Assert.Contains("Preis", CStr(r.wert))
    End Sub

    <Fact>
    Public Sub Number_DecimalsAndThousands()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim g = u.Grid()
        ' Three decimals with thousands grouping turn 1234.5 into "1.234,500" under de-DE.
        cls_infragistics.gpf_UltraGrid_Zahl(g, "Betrag", 0, 3, True)
        Assert.Equal("1.234,500", g.Rows(0).Cells("Betrag").Text)
        cls_infragistics.gpf_UltraGrid_Zahl(g, "Betrag", 0, 0, False)
        Assert.Equal("#0", g.DisplayLayout.Bands(0).Columns("Betrag").Format)
        ' A request for 7 decimals without grouping gives the same format "#0" as 0 decimals.
        cls_infragistics.gpf_UltraGrid_Zahl(g, "Betrag", 0, 7, False)
        Assert.Equal("#0", g.DisplayLayout.Bands(0).Columns("Betrag").Format)
        Assert.Equal(Infragistics.Win.HAlign.Right, g.DisplayLayout.Bands(0).Columns("Betrag").CellAppearance.TextHAlign)
    End Sub

    <Fact>
    Public Sub Hidden_RenamedAndFilterContains()
        Dim g = u.Grid()
        ' After the call ID is not visible and keeps ExcludeFromColumnChooser Default.
        Assert.True(cls_infragistics.gpf_UltraGrid_Versteckt(g, _Versteckt:=False).status)
        Assert.False(Umgebung.Spalte(g, "ID").Visible)
        Assert.Equal(ExcludeFromColumnChooser.Default, g.DisplayLayout.Bands(0).Columns("ID").ExcludeFromColumnChooser)
        Assert.True(cls_infragistics.gpf_UltraGrid_Feld_umbenennen(g, "Ziel", "Zielort").status)
        Assert.Equal("Zielort", Umgebung.Spalte(g, "Ziel").HeaderText)
        cls_infragistics.GridFilterEnhaelt(g)
        Assert.Equal(FilterOperatorDefaultValue.Contains, g.DisplayLayout.Bands(0).Columns("Ziel").FilterOperatorDefaultValue)
        ' Passing 3 as the second argument returns status False.
        Assert.False(cls_infragistics.gpf_UltraGrid_Versteckt(g, 3).status)
    End Sub

    <Fact>
    Public Sub IdHiding_FieldHideAndIdAusblendenDifferOnPrefixes()
        Dim g = u.Grid()
        ' Only ID is hidden; Identnummer and X_Intern stay visible.
        cls_infragistics.puss_UltraGrid_ID_ausblenden(g)
        Assert.False(Umgebung.Spalte(g, "ID").Visible)
        Assert.True(Umgebung.Spalte(g, "Identnummer").Visible)
        Assert.True(Umgebung.Spalte(g, "X_Intern").Visible)
        ' This call hides Identnummer and X_Intern as well, gives Ziel the new caption and sets
        ' its ExcludeFromColumnChooser to False.
        cls_infragistics.puss_ultragrid_field_hide(g, _field:="Ziel", _field_caption:="Ziel der Fahrt", _field_exclude:=False)
        Assert.False(Umgebung.Spalte(g, "Identnummer").Visible)
        Assert.False(Umgebung.Spalte(g, "X_Intern").Visible)
        Assert.Equal("Ziel der Fahrt", Umgebung.Spalte(g, "Ziel").HeaderText)
        Assert.Equal(ExcludeFromColumnChooser.False, g.DisplayLayout.Bands(0).Columns("Ziel").ExcludeFromColumnChooser)
    End Sub
End Class
