' Sets up the udg_Data grid when it is passed in. It gives the root band's columns German captions
' and widths, and attaches the form's checkbox, text and combo controls as cell editors. It marks
' the order column as sorted ascending, then hands the grid to the shared gpf_UltraGrid_Format
' helper. Any other grid is left unchanged.
Imports ixledor.infragisticstools.cls_infragistics
Imports Infragistics.Win.UltraWinGrid
Partial Public Class frm_TALNOTIX_Account
    Inherits System.Windows.Forms.Form


#Region "Private Sub prs_grid_options(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid)"
    Private Sub prs_grid_options(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid)
        Try
            ' Only udg_Data is configured; any other grid passes through with no changes.
            If grid Is udg_Data Then
                Dim band As UltraGridBand

                ' Columns are looked up by key in band 0, so a renamed or missing key throws, and
                ' the Catch passes that exception on to the caller.
                band = grid.DisplayLayout.Bands(0)
                band.Columns("order").Header.Caption = "Reihenfolge"
                band.Columns("order").Width = 50
                band.Columns("extension").Header.Caption = "Dateityp"
                band.Columns("extension").Width = 75
                band.Columns("filename").Header.Caption = "Dateiname"
                band.Columns("filename").Width = 100
                band.Columns("destinationpath").Header.Caption = "Zielpfad/-typ"
                band.Columns("movecopy").Header.Caption = "Art"
                band.Columns("devicename").Header.Caption = "Name mit Device"
                band.Columns("devicename").Width = 75

                ' These editor components take the place of the default cell editors, so edits in
                ' these three columns go through the form's own controls.
                band.Columns("devicename").EditorComponent = uch_devicename     ' Checkbox
                band.Columns("destinationpath").EditorComponent = ute_path      ' Textbox
                band.Columns("movecopy").EditorComponent = uce_file_copy_move   ' Combobox

                band.Columns("order").SortIndicator = SortIndicator.Ascending

                ' The shared formatter runs after the per-column setup and is passed
                ' Activation.AllowEdit and an Equals default filter operator.
                gpf_UltraGrid_Format(udg_Data, True, True, False, False, False, True,
                                     Activation.AllowEdit,
                                     FilterOperatorDefaultValue.Equals,
                                     False, Nothing)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

End Class
