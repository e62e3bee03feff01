' Event handlers and helpers for a WinForms settings form that configures an emulation's
' directories, its type list and a per-type assignment between TaltaBex field names and emulation
' CSV columns. Six directory editors share one folder dialog, fbd_Verzeichnis, and each handler
' reconfigures it before showing it. The type codes "0", "1" and "2" select the Station, Tour or
' Task assign class in prs_fill_uce_individual_emulation and prs_change_emu_individual_bindings.
' The second of these sets the form-level assignList, which AfterRowInsert and AfterCellUpdate
' read, so it has to run before rows are added or edited. Rows dragged from the column grid into
' the rich text box become "{value}" placeholders.
Imports GallaFen
Imports GallaFen.IndividualAssignTotal
Imports Infragistics.Win.UltraWinGrid
Imports ixledor.infragisticstools

Partial Public Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

#Region "Steuerelemente"
    Private Sub ueb_te_gps_ItemClick(sender As Object, e As Infragistics.Win.UltraWinExplorerBar.ItemEventArgs) Handles ueb_te_gps.ItemClick
        Try


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' fbd_Verzeichnis is one shared dialog, so every directory handler rewrites its Description
    ''' and SelectedPath before showing it. Otherwise the previous handler's settings would still be
    ''' in place.
    ''' </summary>
    Private Sub ute_DB_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_db.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "TaltaBex to Emulation DB Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                ' Seeding SelectedPath from the editor text has its own Try, so a text the dialog
                ' rejects falls back to an empty path instead of aborting the whole handler.
                Try
                    .SelectedPath = ute_db.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try
            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            ' Only OK writes the chosen folder back. Cancel leaves the editor text as it was.
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_db.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            ' Any other failure, including one from showing the dialog, is reported in a message
            ' box and the editor stays unchanged.
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ute_db, for the log directory in ute_Log.
    ''' </summary>
    Private Sub ute_Log_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_Log.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "Emulation Log Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                Try
                    .SelectedPath = ute_Log.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try
            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_Log.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, for the directory held in ute_in.
    ''' </summary>
    Private Sub ute_in_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_in.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "Emulation to TaltaBex Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                Try
                    .SelectedPath = ute_in.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try
            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_in.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same pattern, for the directory held in ute_out.
    ''' </summary>
    Private Sub ute_out_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_out.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "TaltaBex to Emulation Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                Try
                    .SelectedPath = ute_out.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try

            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_out.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, for the archive directory used for successful runs.
    ''' </summary>
    Private Sub ute_Archiv_Erfolg_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_Archiv_Erfolg.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "Emulation Archiv 'Erfolg' Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                Try
                    .SelectedPath = ute_Archiv_Erfolg.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try
            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_Archiv_Erfolg.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, for the archive directory used for failed runs.
    ''' </summary>
    Private Sub ute_Archiv_Fehler_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_Archiv_Fehler.EditorButtonClick
        Try
            With fbd_Verzeichnis
                .Description = "Emulation Archiv 'Fehler' Verzeichnis:"
                .RootFolder = Environment.SpecialFolder.MyComputer

                Try
                    .SelectedPath = ute_Archiv_Fehler.Text
                Catch ex As Exception
                    .SelectedPath = ""
                End Try

            End With
            Dim dg_res As Windows.Forms.DialogResult = fbd_Verzeichnis.ShowDialog
            If dg_res = Windows.Forms.DialogResult.OK Then
                ute_Archiv_Fehler.Text = fbd_Verzeichnis.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the TaltaBex combo with pairs of key and German display text for the given type code.
    ''' Codes "0" and "1" share one list, while "2" gets its own list with different, lower-case
    ''' keys such as "deviceid" instead of "DeviceID". Any other code skips Clear and leaves the
    ''' previous items in place. Errors are rethrown to the caller.
    ''' </summary>
    Private Sub prs_fill_uce_individual_taltabex(_type As String)
        Try
            If _type = "0" Or _type = "1" Then
                With uce_individual_taltabex.Items
                    .Clear()
                    .Add("TourID", "Auftrags ID")
                    .Add("StationID", "Stations ID")
                    .Add("DeviceID", "Fahrzeug ID")
                    .Add("name", "Name")
                    .Add("description", "Beschreibung")
                    .Add("number", "Nummer")
                    .Add("street", "Strasse")
                    .Add("houseNumber", "Hausnummer")
                    .Add("code", "PLZ")
                    .Add("city", "Ort")
                    .Add("country", "Länderkennzeichen")
                    .Add("lat", "Latitude")
                    .Add("lon", "Longitude")
                    .Add("unitType", "Einheit")
                    .Add("amount", "Menge")
                    .Add("due", "Lieferdatum")
                End With
            ElseIf _type = "2" Then
                With uce_individual_taltabex.Items
                    .Clear()
                    .Add("taskid", "Objekt ID")
                    .Add("deviceid", "Fahrzeug ID")
                    .Add("name", "Name")
                    .Add("lat", "Latitude")
                    .Add("lon", "Longitude")
                    .Add("points", "Geokoordinaten")
                    .Add("uniqueid", "Eindeutige Kennung")
                    .Add("address1", "Adresszeile1")
                    .Add("address2", "Adresszeile2")
                    .Add("street", "Straße")
                    .Add("housenumber", "Hausnummer")
                    .Add("code", "PLZ")
                    .Add("city", "Ort")
                    .Add("country", "Land")
                    .Add("category", "Kategorie")
                    .Add("phone", "Telefon")
                    .Add("mobile", "Mobil")
                    .Add("email", "E-Mail")
                    .Add("description", "Beschreibung")
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Binds the type grid to _emulation.lst_emulation_type. A Nothing list returns before any
    ''' binding happens.
    ''' </summary>
    Private Sub prs_fill_uce_individual_type()
        Try
            If _emulation.lst_emulation_type Is Nothing Then
                Exit Sub
            End If

            ' An empty list is seeded with three unselected entries in the order 1, 2, 0, so the
            ' grid shows Tour, Aufgabe, Auftrag. These codes are the ones the type switches in the
            ' other methods test.
            If _emulation.lst_emulation_type.Count = 0 Then
                With _emulation.lst_emulation_type
                    .Add(New emulation_type With {.number = "1", .name = "Tour", .selected = False})
                    .Add(New emulation_type With {.number = "2", .name = "Aufgabe", .selected = False})
                    .Add(New emulation_type With {.number = "0", .name = "Auftrag", .selected = False})
                End With
            End If

            ' The grid is bound through _bs_individual_type rather than directly to the list, so
            ' the binding source mediates changes between the grid and the list.
            _bs_individual_type.DataSource = _emulation.lst_emulation_type

            udg_individual_type.DataSource = _bs_individual_type

            ' "button" is an unbound column added to the band. It gets its text per row in
            ' udg_individual_type_InitializeRow and uses ute_csv_import as its editor.
            udg_individual_type.DisplayLayout.Bands(0).Columns.Add("button")
            udg_individual_type.DisplayLayout.Bands(0).Columns("button").Header.VisiblePosition = 3
            udg_individual_type.DisplayLayout.Bands(0).Columns("button").EditorComponent = ute_csv_import

            ' The per-column settings below come after the shared format call, so they are applied
            ' on top of whatever that call sets.
            cls_infragistics.gpf_UltraGrid_Format(udg_individual_type, True, True, False, False, True, True, Activation.AllowEdit, FilterOperatorDefaultValue.Contains, True, IO.Path.Combine(Application.StartupPath, "ixledor GridStandard.xml"))
            With udg_individual_type.DisplayLayout.Bands(0)
                ' "number" holds the type code. It is hidden, not editable, left out of the column
                ' chooser and has no sort indicator, so users see only name, selection and the
                ' template button.
                .Columns("number").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                .Columns("number").Hidden = True
                .Columns("number").ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                .Columns("number").SortIndicator = SortIndicator.None

                .Columns("name").EditorComponent = ute_type
                .Columns("name").Width = 400
                .Columns("name").Header.Caption = "Name"

                .Columns("selected").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                .Columns("selected").Header.Caption = "Auswahl"

                .Columns("button").Header.Caption = "Vorlage"
            End With
            udg_individual_type.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads the CSV column list for a type code from the matching assign class and binds it to
    ''' both the emulation combo and the column grid used for drag and drop.
    ''' </summary>
    Private Sub prs_fill_uce_individual_emulation(type As String)
        Try
            'Emulation
            Dim list As IndividualAssignListType = Nothing
            If type = "0" Then 'Auftrag
                list = _emulation.cls_IndividualAssignStation.puf_get_IndividualAssignList(type)
            ElseIf type = "1" Then 'Tour
                list = _emulation.cls_IndividualAssignTour.puf_get_IndividualAssignList(type)
            ElseIf type = "2" Then 'Aufgabe
                list = _emulation.cls_IndividualAssignTask.puf_get_IndividualAssignList(type)
            End If

            ' Clearing the combo and setting DataSource to Nothing first makes the new assignment
            ' a real change even when the same list object is bound again.
            uce_individual_emulation.Clear()
            uce_individual_emulation.DataSource = Nothing
            uce_individual_emulation.DataSource = list.CSV_Column_List

            'Übersetzung
            udg_individual_texteditor.DataSource = list.CSV_Column_List
            ' prs_grid_options picks its settings by comparing the grid reference, so the grid has
            ' to be bound before this call or its branch does nothing.
            prs_grid_options(udg_individual_texteditor)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies layout settings according to which of the form's grids is passed in, compared by
    ''' reference. Any other grid gets no changes.
    ''' </summary>
    Private Sub prs_grid_options(grid As Infragistics.Win.UltraWinGrid.UltraGrid)
        Try
            If grid Is udg_translation Then
                'Optionen vorhanden für Emulation = 5
                If Start.cls_GPS.User.emulation = "5" Then
                    If udg_translation.DisplayLayout.Bands(0).Columns.Contains("Typ") Then
                        udg_translation.DisplayLayout.Bands(0).Columns("Typ").Hidden = False
                    End If
                Else
                    ' In every other case each column is set to 200 wide. Any column captioned
                    ' "Typ" hides the column keyed "Typ", so caption and key are assumed to match.
                    For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                        If col.Header.Caption = "Typ" Then
                            udg_translation.DisplayLayout.Bands(0).Columns("Typ").Hidden = True
                        End If
                        col.Width = 200
                    Next
                End If

            ElseIf grid Is udg_individual_assign Then
                ' Skipped while unbound. Otherwise the bound list must provide the keys TaltaBex,
                ' Emulation, Texteditor and sequence, or the lookups throw and the error is
                ' rethrown.
                If Not udg_individual_assign.DataSource Is Nothing Then
                    'CSV-Spalten
                    udg_individual_assign.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_individual_taltabex
                    udg_individual_assign.DisplayLayout.Bands(0).Columns("Emulation").EditorComponent = uce_individual_emulation
                    cls_infragistics.gpf_UltraGrid_Format(grid, True, True, False, True, True, True, Activation.AllowEdit, FilterOperatorDefaultValue.Contains, True, IO.Path.Combine(Application.StartupPath, "ixledor GridStandard.xml"))
                    With udg_individual_assign.DisplayLayout.Bands(0)
                        .Columns("Texteditor").Style = ColumnStyle.CheckBox
                    End With
                    ' New rows are entered in a fixed add-row at the top. Each insert fires
                    ' udg_individual_assign_AfterRowInsert, which fills in the hidden sequence.
                    udg_individual_assign.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                    udg_individual_assign.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    udg_individual_assign.DisplayLayout.Bands(0).Columns("sequence").Hidden = True

                    udg_individual_assign.DisplayLayout.Bands(0).Columns("TaltaBex").Header.VisiblePosition = 0
                    udg_individual_assign.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                End If



            ElseIf grid Is udg_individual_texteditor Then
                If Not udg_individual_texteditor.DataSource Is Nothing Then
                    ' The "value" column is what rtb_individual_texteditor_DragDrop reads from
                    ' dragged rows, so its key must stay "value" even though only the caption is
                    ' renamed.
                    cls_infragistics.gpf_UltraGrid_Format(grid, False, True, False, True, True, True, Activation.AllowEdit, FilterOperatorDefaultValue.Contains, True, IO.Path.Combine(Application.StartupPath, "ixledor GridStandard.xml"))
                    udg_individual_texteditor.DisplayLayout.Bands(0).Columns("value").Header.Caption = "Feldnamen"
                    udg_individual_texteditor.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                End If


            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub prs_bind_individual_emu()
        Try

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the form-level assignList for a type code. An unknown code leaves assignList as it was,
    ''' so the rebinding below reuses the previous list.
    ''' </summary>
    Private Sub prs_change_emu_individual_bindings(type As String)
        Try
            If type = "0" Then 'Auftrag
                assignList = _emulation.cls_IndividualAssignStation.puf_get_IndividualAssignList(type)
            ElseIf type = "1" Then 'Tour
                assignList = _emulation.cls_IndividualAssignTour.puf_get_IndividualAssignList(type)
            ElseIf type = "2" Then 'Aufgabe
                assignList = _emulation.cls_IndividualAssignTask.puf_get_IndividualAssignList(type)
            End If

            ' _bs_individual exposes the whole list object, while _bs_individual_assignlist
            ' exposes its inner IndividualAssignList, which is what the assignment grid shows.
            ' ResetBindings(True) makes bound controls re-read the schema as well as the values.
            _bs_individual.DataSource = assignList
            _bs_individual.ResetBindings(True)


            _bs_individual_assignlist.DataSource = assignList.IndividualAssignList
            udg_individual_assign.DataSource = _bs_individual_assignlist
            _bs_individual_assignlist.ResetBindings(True)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs after each row insert. It clears the Texteditor flag and gives the row a sequence one
    ''' higher than the largest in assignList.
    ''' </summary>
    Private Sub udg_individual_assign_AfterRowInsert(sender As Object, e As RowEventArgs) Handles udg_individual_assign.AfterRowInsert
        Try
            'Text Editor deaktivieren
            e.Row.Cells("Texteditor").Value = False

            'Sequenz ermitteln.
            Dim sequence = "0"
            ' Val compares the sequences as numbers. For "3", "10" and "7" the maximum is "10" (a
            ' string comparison would give "7"), so the new row gets "11". An empty list gives
            ' "1". Empty or non-numeric sequences count as 0.
            For Each obj As IndividualAssignListType.IndividualAssign In assignList.IndividualAssignList
                If Val(sequence) < Val(obj.Sequence) Then
                    sequence = obj.Sequence
                End If
            Next


            ' The number is written to the grid's active row, and only when that row is a data
            ' row. With no active row, no sequence is written.
            If Not udg_individual_assign.ActiveRow Is Nothing AndAlso udg_individual_assign.ActiveRow.IsDataRow Then
                udg_individual_assign.ActiveRow.Cells("sequence").Value = (CInt(sequence) + 1).ToString
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Expects the SelectedRowsCollection that udg_individual_texteditor_SelectionDrag puts into
    ''' the drag. Each row appends "{value} " at the end of the text, not at the drop point. For
    ''' example, rows "city" and "code" append "{city} {code} ". A drag carrying other data yields
    ''' Nothing and ends in the message box.
    ''' </summary>
    Private Sub rtb_individual_texteditor_DragDrop(sender As Object, e As Windows.Forms.DragEventArgs) Handles rtb_individual_texteditor.DragDrop
        Try
            Dim coll As SelectedRowsCollection = CType(e.Data.GetData(GetType(SelectedRowsCollection)), SelectedRowsCollection)

            For Each row As UltraGridRow In coll
                rtb_individual_texteditor.Text += "{" & row.Cells("value").Value.ToString & "} "
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub udg_individual_texteditor_SelectionDrag(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles udg_individual_texteditor.SelectionDrag
        Try
            ' Starts the drag with the grid's selected rows as the data and Move as the only
            ' allowed effect. The drop target must therefore accept Move.
            udg_individual_texteditor.DoDragDrop(udg_individual_texteditor.Selected.Rows, DragDropEffects.Move)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub rtb_individual_texteditor_DragOver(sender As Object, e As Windows.Forms.DragEventArgs) Handles rtb_individual_texteditor.DragOver
        Try
            ' Setting Effect to Move is what lets the rich text box accept the drop, since it
            ' matches the effect allowed in SelectionDrag.
            e.Effect = DragDropEffects.Move
            Dim rtb As Windows.Forms.RichTextBox = TryCast(sender, Windows.Forms.RichTextBox)
            Dim ptAppoint As Point = rtb.PointToClient(New Point(e.X, e.Y))


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ute_individual_emulationpicture_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_individual_emulationpicture.EditorButtonClick
        Try
            ' The chosen file name is stored in the editor even if the file later turns out to be
            ' missing. The logo changes only when the file exists.
            Dim p As New OpenFileDialog
            p.Filter = "All files (*.*)|*.*"
            p.RestoreDirectory = True
            Dim res As DialogResult = p.ShowDialog()
            If res = DialogResult.OK Then
                ute_individual_emulationpicture.Value = p.FileName
                If IO.File.Exists(p.FileName) Then
                    Dim img As New Bitmap(p.FileName)
                    ' The logo shown on opening is the emulation list's own picture, which other
                    ' forms show too; only a picture picked here is disposed when replaced.
                    Dim oldImg As Image = TryCast(upb_Logo.Image, Image)
                    upb_Logo.Image = img
                    If Not oldImg Is Nothing AndAlso Not Start.EmulationTypeList.Any(Function(t) t.picture Is oldImg) Then oldImg.Dispose()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message prefixed with the current short time and " Uhr: ". Refresh repaints the
    ''' label at once, so the text is visible even while the UI thread is still busy.
    ''' </summary>
    Private Sub prs_ul_state_message(message As String, Optional fail As Boolean = False)
        Try
            ul_state.Text = "" & DateTime.Now.ToShortTimeString & " Uhr: " & message
            ul_state.Refresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub udg_individual_assign_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles udg_individual_assign.AfterCellUpdate
        Try
            Dim rowCount As Integer = 0
            ' The check reruns after any cell update in the row, not only TaltaBex edits. Each
            ' entry's TaltaBex is compared with the edited row's TaltaBex text.
            If Not e.Cell.Row.Cells("TaltaBex").Value Is Nothing AndAlso Not assignList Is Nothing AndAlso Not assignList.IndividualAssignList Is Nothing Then
                'Es dürfen keine zwei Einträge in der Zuordnungsliste "TaltaBex" des gleichen Wertes vorliegen
                '   Die Prüfung erfolgt über eine Zählung
                For Each obj As IndividualAssignListType.IndividualAssign In assignList.IndividualAssignList
                    If obj.TaltaBex = e.Cell.Row.Cells("TaltaBex").Value.ToString Then
                        rowCount += 1
                    End If
                Next
            End If

            ' The edited row's own entry is counted too, so only a count above 1 means a second
            ' row holds the same TaltaBex value. This only warns and does not undo the edit. An
            ' empty TaltaBex cell or no loaded list leaves the count at 0.
            If rowCount > 1 Then
                MessageBox.Show("Fehler: Es darf kein Wert der Emulation, doppelt zu einem GPS-Wert zugeordnet werden.", "Zuweisungsliste", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fires for each row the type grid initialises, so every row's unbound "button" cell shows the
    ''' template caption before the user sees it.
    ''' </summary>
    Private Sub udg_individual_type_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles udg_individual_type.InitializeRow
        Try
            e.Row.Cells("button").Value = "CSV-Vorlage laden bzw. aktualisieren"
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region


End Class
