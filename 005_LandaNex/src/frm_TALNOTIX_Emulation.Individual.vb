' Handles the individual-assignment part of the emulation form. Choosing a type row in
' udg_individual_type rebinds and refills the assignment grid and its combos. A CSV import
' replaces the column list and clears the existing assignments for that type. A per-row Texteditor
' flag switches a row's Emulation value between direct grid editing and a separate rich text
' editor panel; the panel is filled from the active assign row, and only the apply button writes
' back to it. A test button calls a health API with the emulation's FTP credentials, and all
' handlers but the list view one show caught exceptions in a message box.
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports GallaFen
Imports GallaFen.GlobalFunctions
Imports GallaFen.IndividualAssignTotal

Partial Public Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only after the user confirms the overwrite and picks a file; cancelling either dialog
    ''' changes nothing. The column list is stored first, then the emulation combo is refilled and
    ''' the bindings are redone for the active type's number.
    ''' </summary>
    Private Sub ute_csv_import_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_csv_import.EditorButtonClick
        Try
            ' If ActiveRow is Nothing, this property access throws and the Catch shows the
            ' message.
            If udg_individual_type.ActiveRow.IsDataRow Then
                If MessageBox.Show("Achtung: Die Daten werden beim Import überschrieben." & vbCrLf & "Wollen Sie die Datei wirklich importieren?",
                                   "CSV-Datei importieren",
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim o As OpenFileDialog = New OpenFileDialog()
                    o.InitialDirectory = "c:\"
                    o.Filter = "CSV-Datei (*.CSV)|*.csv|All files (*.*)|*.*"
                    o.FilterIndex = 1
                    o.RestoreDirectory = True
                    If o.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        assignList.CSV_Column_List = pusf_fill_columnlist_from_csv(o.FileName)
                        prs_fill_uce_individual_emulation(udg_individual_type.ActiveRow.Cells("number").Value.ToString())
                        ' Existing assignments are replaced by an empty list only when there are
                        ' some; a Nothing list stays Nothing.
                        If Not assignList.IndividualAssignList Is Nothing AndAlso assignList.IndividualAssignList.Count > 0 Then assignList.IndividualAssignList = New List(Of IndividualAssignListType.IndividualAssign)
                        prs_change_emu_individual_bindings(udg_individual_type.ActiveRow.Cells("number").Value)
                        MessageBox.Show("Import abgeschlossen.", "CSV-Datei importieren", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Activating a type row rebinds and refills everything tied to that row's "number" cell.
    ''' </summary>
    Private Sub udg_individual_type_AfterRowActivate(sender As Object, e As EventArgs) Handles udg_individual_type.AfterRowActivate
        Try

            If udg_individual_type.ActiveRow.IsDataRow Then
                prs_change_emu_individual_bindings(udg_individual_type.ActiveRow.Cells("number").Value.ToString())
                prs_fill_uce_individual_emulation(udg_individual_type.ActiveRow.Cells("number").Value.ToString())
                ' True signals a metadata change, so bound controls re-read the list's shape as
                ' well as its items; grid options are applied after this so they act on the
                ' rebound grid.
                _bs_individual_assignlist.ResetBindings(True)

                prs_grid_options(udg_individual_assign)
                prs_fill_uce_individual_taltabex(udg_individual_type.ActiveRow.Cells("number").Value.ToString())
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Texteditor flag of the newly active assign row decides which editor owns its Emulation
    ''' value; the guard checks the type grid's active row.
    ''' </summary>
    Private Sub udg_individual_assign_AfterRowActivate(sender As Object, e As EventArgs) Handles udg_individual_assign.AfterRowActivate
        Try
            If udg_individual_type.ActiveRow.IsDataRow Then
                If Not CBool(udg_individual_assign.ActiveRow.Cells("Texteditor").Value) Then

                    ' Writing False back turns a Nothing flag, which CBool reads as False, into an
                    ' explicit False.
                    udg_individual_assign.ActiveRow.Cells("Texteditor").Value = False
                    upa_texteditor.Visible = False
                    upa_individual_texteditor.Visible = False
                    udg_individual_assign.ActiveRow.Cells("Emulation").Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

                ElseIf CBool(udg_individual_assign.ActiveRow.Cells("Texteditor").Value) Then

                    upa_texteditor.Visible = True
                    upa_individual_texteditor.Visible = True
                    rtb_individual_texteditor.Text = Convert.ToString(udg_individual_assign.ActiveRow.Cells("Emulation").Value)
                    ' Locked so the Emulation value changes only through the text editor and its
                    ' apply button.
                    udg_individual_assign.ActiveRow.Cells("Emulation").Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub udg_individual_assign_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles udg_individual_assign.CellChange
        Try
            If e.Cell.Column.Key = "Texteditor" Then
                ' During CellChange the cell's Value still holds the flag before the tick, so a
                ' False Value means the user has just ticked the text editor on.
                If e.Cell.Value Then
                    upa_texteditor.Visible = False
                    upa_individual_texteditor.Visible = False
                ElseIf Not CBool(e.Cell.Value) Then
                    upa_texteditor.Visible = True
                    upa_individual_texteditor.Visible = True
                End If
                e.Cell.Row.Cells("TaltaBex").Selected = True
                If Not CBool(e.Cell.Value) Then
                    ' A Nothing Emulation value gives an empty string here, so the editor does
                    ' not keep the previous row's text.
                    rtb_individual_texteditor.Text = Convert.ToString(e.Cell.Row.Cells("Emulation").Value)

                    ' NoEdit blocks user input only; the apply button still writes this cell from
                    ' code.
                    e.Cell.Row.Cells("Emulation").Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                ElseIf CBool(e.Cell.Value) Then
                    ' Unticking hands the value back to the grid and clears it, so text written
                    ' through the editor is dropped.
                    e.Cell.Row.Cells("Emulation").Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                    e.Cell.Row.Cells("Emulation").Value = Nothing
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_texteditor_apply_Click(sender As Object, e As EventArgs) Handles upb_texteditor_apply.Click
        Try
            ' Writes the editor text into whichever assign row is active when the button is
            ' clicked.
            udg_individual_assign.ActiveRow.Cells("Emulation").Value = rtb_individual_texteditor.Text
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub udg_individual_type_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles udg_individual_type.DoubleClickRow
        Try
            ' Only data rows switch to the assignment tab; double-clicks on other row types are
            ' ignored.
            If e.Row.IsDataRow Then utp_individual_assign.Tab.Selected = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ute_type_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles ute_type.EditorButtonClick
        Try
            If udg_individual_type.ActiveRow.IsDataRow Then utp_individual_assign.Tab.Selected = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub LstTour_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles LisSharedProperties.ItemSelectionChanged
        ' ItemSelectionChanged fires on deselecting as well as selecting, so each change copies
        ' the affected item's text; there is no Try here, so an exception would leave the handler.
        Clipboard.SetText(e.Item.Text)
    End Sub

    Private Sub BtnDAKOTest_Click(sender As Object, e As EventArgs) Handles BtnDAKOTest.Click
        Try
            ' These set the client's shared configuration, so they also reach any later API
            ' instance that reads it.
            IO.Swagger.Client.Configuration.Username = _emulation.cls_EMU.FTP_User
            IO.Swagger.Client.Configuration.Password = _emulation.cls_EMU.FTP_Password
            ' The FTP server setting serves as the API base path.
            Dim apiInstance As New IO.Swagger.Api.HealthApi(_emulation.cls_EMU.FTP_Server)
            Try
                apiInstance.Health()
                ' The text is fixed; success means only that Health returned without an exception.
                TxtResultMessage.Text = "200-OK"
            Catch apiex As IO.Swagger.Client.ApiException
                ' Only ApiException is reported in the text box; any other failure falls through
                ' to the outer message box.
                TxtResultMessage.Text = apiex.ErrorCode.ToString & "-" & apiex.Message
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


End Class
