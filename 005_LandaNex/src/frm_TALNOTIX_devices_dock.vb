' A narrow window docked to the screen edge lists appliances as cards in a grid. It accepts files
' dragged onto a card and copies each file of at most 153600 bytes into that appliance's OUT
' folder, first creating the folder layout it expects. The constructor stores the appliance array
' shown at load and the Start form, which is asked to close the dock. Double-clicking a card opens
' the appliance's folder in Explorer, and every handler shows exception messages instead of
' letting them propagate.
Imports System.IO
Imports GallaFen
Public Class frm_TALNOTIX_devices_dock

	Private lst_device() As Appliance
	Private frm_start As Start
	Public Sub New(devicelist() As Appliance, _frm_start As Start)

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
		lst_device = devicelist
		frm_start = _frm_start


	End Sub

	Private Sub udg_devices_DragDrop(sender As Object, e As DragEventArgs) Handles udg_devices.DragDrop
		Try
			' Converts the drop point from screen to grid client coordinates and hit-tests it;
			' GetContext with True also searches parent elements, so a drop anywhere inside a card
			' resolves to its row.
			Dim obj As Infragistics.Win.UIElement = udg_devices.DisplayLayout.UIElement.ElementFromPoint(udg_devices.PointToClient(New Point(e.X, e.Y)))
			Dim gridrow As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(obj.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow), True), Infragistics.Win.UltraWinGrid.UltraGridRow)
			If gridrow IsNot Nothing Then
				Dim fileNames As String() = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())

				For Each File As String In fileNames
					Dim droppedFile As New IO.FileInfo(File)
					' Larger files are warned about and skipped, while the remaining dropped files
					' are still processed.
					If droppedFile.Length <= 153600 Then
						' Matching is by id against the shared list on Start.cls_GPS rather than
						' the array the grid is bound to, so a grid device missing from that list
						' receives nothing, with no message.
						For i As Integer = 0 To Start.cls_GPS.ApplianceList.Count - 1
							If Start.cls_GPS.ApplianceList(i).id = gridrow.Cells("id").Value.ToString Then
								Dim cls_device As GallaFen.Appliance = Start.cls_GPS.ApplianceList(i)
								' Builds the device folder and its IN, OUT and IN\TEMPIN
								' subfolders on demand, so the copy below always has a target
								' folder.
								If Not Directory.Exists(cls_device.path) Then Directory.CreateDirectory(cls_device.path)
								If Not Directory.Exists(Path.Combine(cls_device.path, "IN")) Then Directory.CreateDirectory(Path.Combine(cls_device.path, "IN"))
								If Not Directory.Exists(Path.Combine(cls_device.path, "OUT")) Then Directory.CreateDirectory(Path.Combine(cls_device.path, "OUT"))
								If Not Directory.Exists(Path.Combine(cls_device.path, "IN", "TEMPIN")) Then Directory.CreateDirectory(Path.Combine(cls_device.path, "IN", "TEMPIN"))

								Dim targetfile As String = Path.Combine(cls_device.path, "OUT\" & droppedFile.Name)
								' The file keeps its name; an exception here ends the whole drop,
								' so files later in the list are not copied.
								FileCopy(File, Path.Combine(cls_device.path, "OUT\" & droppedFile.Name))
								cls_device = Nothing
							End If
						Next
					Else
						MessageBox.Show("Die Datei " & droppedFile.Name & " kann nicht übertragen werden, da sie zu groß ist.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					End If
				Next
			Else
				' A drop outside any row copies nothing.
				MessageBox.Show("Die Datei wurde nicht übertragen, da sie nicht auf ein Device gezogen wurde.", "TALNOTIX.Service.NET", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	Private Sub udg_devices_DragEnter(sender As Object, e As DragEventArgs) Handles udg_devices.DragEnter
		Try
			' Without the Copy effect the drop is refused, so only file drops reach DragDrop.
			If e.Data.GetDataPresent(DataFormats.FileDrop) Then
				e.Effect = DragDropEffects.Copy
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	Private Sub upb_close_Click(sender As Object, e As EventArgs) Handles upb_close.Click
		Try
			' Closing is handed to the Start form instead of closing this form directly.
			frm_start.pus_close_devicelist()
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try

	End Sub

	Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
		Try
			' Binds a list built from the array; the column keys used below must match properties
			' of Appliance.
			udg_devices.DataSource = lst_device.ToList

			udg_devices.DisplayLayout.Bands(0).Columns("id").Header.Caption = "Device"
			udg_devices.DisplayLayout.Bands(0).Columns("name").Header.Caption = "Name"


			' The path column stays hidden but is still read on double-click.
			udg_devices.DisplayLayout.Bands(0).Columns("path").Hidden = True
			udg_devices.DisplayLayout.Bands(0).Override.HeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
			udg_devices.DisplayLayout.Bands(0).Override.CardCaptionAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
			udg_devices.DisplayLayout.Bands(0).Override.CardCaptionAppearance.Image = My.Resources.Resources.device_dock

			Dim pmScreen As Rectangle = Screen.PrimaryScreen.WorkingArea
			' The dock is 220 wide and spans the primary working area's height; with a work area
			' 1920 wide starting at 0, its left edge lands at x=1700.
			Me.Size = New Size(220, pmScreen.Height)
			Me.Location = New Point(pmScreen.Right - 220, pmScreen.Top)
			' Setting the check state here raises CheckedChanged, which makes the dock topmost by
			' default.
			uch_vordergrund.CheckState = System.Windows.Forms.CheckState.Checked
			udg_devices.AllowDrop = True

			With udg_devices
				' If the preset file is missing, the exception skips the remaining styling,
				' including card view.
				.ApplyPresetFromXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ixledor Grid 2.xml"), True)
				.DisplayLayout.Override.SelectedRowAppearance.ForeColor = System.Drawing.Color.Black
				.DisplayLayout.Override.SelectedRowAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
				.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
				.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
				.DisplayLayout.Bands(0).CardView = True
			End With
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	Private Sub uch_vordergrund_CheckedChanged(sender As Object, e As EventArgs) Handles uch_vordergrund.CheckedChanged
		Try
			If uch_vordergrund.CheckState = System.Windows.Forms.CheckState.Checked Then
				Me.TopMost = True
			Else
				Me.TopMost = False
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	Private Sub upb_close_top_Click(sender As Object, e As EventArgs) Handles upb_close_top.Click
		Try
			frm_start.pus_close_devicelist()
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	Private Sub udg_devices_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles udg_devices.DoubleClickRow
		Try
			If udg_devices.ActiveRow IsNot Nothing AndAlso udg_devices.ActiveRow.IsDataRow Then
				Dim devicePath As String = udg_devices.ActiveRow.Cells("path").Value.ToString
				' Explorer is opened with the stored path as given, without checking that the
				' folder exists.
				Process.Start("explorer.exe", devicePath)
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

End Class
