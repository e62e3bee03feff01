' Event handlers and save logic for the emulation settings form. Loading first calls
' prs_load_emulation and then binds the appliance list. The save button serializes the emulation
' settings and calls prs_save, which writes each list that has a file name into the user's config
' folder. The translation grid shows whichever list uce_Table selects, through the shared
' BindingSource _bs_lists, and edits it in the ugret_Device template. New, abort and save work
' together through _lpv_new and the _cls_Temp snapshot. The FTP test checks the entered server and
' login without saving them.
Imports System
Imports System.IO
Imports GallaFen
Imports GallaFen.Individual
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Threading
Imports GallaFen.Emulationtypelist
Imports Infragistics.Win.UltraWinEditors
Imports System.Net
Imports ixledor.infragisticstools.cls_infragistics


Partial Public Class frm_TALNOTIX_Emulation
    Inherits Form

#Region "Properties"

#Region "Public"
#End Region

#Region "Private"
#End Region

#End Region

#Region "Procedures"

#Region "Public"
#End Region

#Region "Private"

    ''' <summary>
    ''' Writes each emulation list to its own file under the user's config folder, skipping any list
    ''' whose file name is Nothing. Each write runs in turn, so if one write throws, the files
    ''' already written stay written. The error is then shown and the status text is cleared. Every
    ''' grid action in this form calls it, so edits reach disk at once.
    ''' </summary>
    Private Sub prs_save(Optional _wait As Boolean = False)
        Try
            prs_ul_state_message("Bitte warten ...", False)
            ' Each list is paired with its own file-name property. A new list needs both a new
            ' line here and a file name set on _emulation, or it is never saved.
            If _emulation.filename_vehicle IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_vehicle), _emulation.cls_Vehiclelist)
            If _emulation.filename_tourstate IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_tourstate), _emulation.cls_Tourlist)
            If _emulation.filename_stationstate IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_stationstate), _emulation.cls_Stationlist)
            If _emulation.filename_orderstate IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_orderstate), _emulation.cls_Orderlist)
            If _emulation.filename_individualAssignListStation IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_individualAssignListStation), _emulation.cls_IndividualAssignStation)
            If _emulation.filename_individualAssignListTour IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_individualAssignListTour), _emulation.cls_IndividualAssignTour)
            If _emulation.filename_individualAssignListTask IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_individualAssignListTask), _emulation.cls_IndividualAssignTask)
            If _emulation.filename_unitTranslation IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_unitTranslation), _emulation.cls_UnitTranslationList)
            If _emulation.filename_fmsstatus IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_fmsstatus), _emulation.cls_FMSStatuslist)
            If _emulation.filename_status IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_status), _emulation.cls_Status)
            ' The type list entry is updated only for individual emulations. The entry is looked
            ' up by the number string "99" and takes its name and picture path from cls_EMU.
            If TypeOf (_emulation) Is cls_Individual Then
                For Each _emu As Emulationtype In Start.EmulationTypeList
                    If _emu.number = "99" Then
                        _emu.name = _emulation.cls_EMU.EmulationName
                        _emu.picture_path = _emulation.cls_EMU.EmulationPicturePath
                        ' The loop stops at the first match. If no entry has number "99", nothing
                        ' is renamed, but the list is still saved below.
                        Exit For
                    End If
                Next
                Start.puss_save_emulationtypelist(_emulation.user)
                ' Selecting the individual config tab moves the user there after every save of an
                ' individual emulation, including saves from the translation grid.
                utp_individual_config.Tab.Selected = True
            End If
            ' With _wait set, the "Bitte warten" text stays on screen for two seconds before the
            ' success message replaces it. This also blocks the UI thread for that time.
            If _wait Then
                Thread.Sleep(2000)
            End If
            prs_ul_state_message("Die Emulationsdaten wurden gespeichert.", False)
        Catch ex As Exception
            prs_ul_state_message("", False)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' Sets the form's starting tab and control state, loads the emulation and binds the device
    ''' combo. Any exception is shown in a message box, so the form still opens.
    ''' </summary>
    Private Sub frm_TALNOTIX_Emulation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Order and tour data tabs are hidden, while the datafields, protocol and file list
            ' tabs stay visible but disabled. Only the FTP tab is enabled here, though its panel
            ' is disabled below.
            utp_data_order.Tab.Visible = False
            utp_data_tour.Tab.Visible = False
            utp_data_datafields.Tab.Enabled = False
            utp_data_protocol.Tab.Enabled = False
            utp_data_ftp.Tab.Enabled = True
            utp_data_filelist.Tab.Enabled = False

            upa_ftp.Enabled = False

            ul_typ.Enabled = False
            ute_typ.Enabled = False

            ' This must run before the next line, because uce_Devices reads its data from
            ' _emulation.Appliancelist.
            prs_load_emulation()
            uce_Devices.DataSource = _emulation.Appliancelist
            ' The id is both stored and shown, so the TaltaBex cell holds exactly the id the user
            ' picked.
            uce_Devices.ValueMember = "id"
            uce_Devices.DisplayMember = "id"
            uce_Devices.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
            ' The individual type combo is filled before prs_bind_individual_emu, so the binding
            ' has values to show.
            prs_fill_uce_individual_type()
            prs_bind_individual_emu()
            rtb_individual_texteditor.AllowDrop = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' FTPEncrypt runs on cls_EMU before it is serialized, so the file receives the object in
    ''' whatever state that call leaves it. The lists are written afterwards by prs_save.
    ''' </summary>
    Private Sub upb_save_Click(sender As Object, e As EventArgs) Handles upb_save.Click
        Try
            _emulation.cls_EMU.FTPEncrypt()
            GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_emulation), _emulation.cls_EMU)
            ' If writing the emulation file throws, the handler jumps to the catch, and prs_save
            ' and the list files are skipped.
            If _emulation.lst_emulation_type IsNot Nothing Then GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Start.cls_GPS.User.dir_config, _emulation.filename_emulation_type), _emulation.lst_emulation_type)

            prs_save()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#Region "Translation list"
    Private Sub upb_cancel_Click(sender As Object, e As EventArgs) Handles upb_cancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Focuses the GPS text box every time the edit template paints, so focus goes back to ute_gps
    ''' on each repaint.
    ''' </summary>
    Private Sub ugret_Device_Paint(sender As Object, e As PaintEventArgs) Handles ugret_Device.Paint
        ute_gps.Focus()
    End Sub

    ''' <summary>
    ''' Keeps a deep clone of the row the user is about to edit. Abort puts this clone back for
    ''' existing rows, so the snapshot must be taken before the template opens. A clone is needed
    ''' because the bound object is edited in place.
    ''' </summary>
    Private Sub udg_translation_DoubleClickRow(sender As Object, e As DoubleClickRowEventArgs) Handles udg_translation.DoubleClickRow
        Try
            ' A group-by or other non-data row has no list item, so no snapshot is taken for it.
            If udg_translation.ActiveRow.IsDataRow Then
                _cls_Temp = GlobalFunctions.pusf_DeepClone(_bs_lists.Current)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a row to the list shown in the grid and opens the edit template on it.
    ''' </summary>
    Private Sub upb_translator_new_Click(sender As Object, e As EventArgs) Handles upb_translator_new.Click
        Try
            ' Table values up to 10 can add rows, and anything above shows the "not activated"
            ' notice. For example, 4 adds a unit row, while 11 shows the message.
            If Not CInt(uce_Table.Value) > 10 Then
                _lpv_new = True
                ' The new row is saved at once and flagged in _lpv_new, so abort knows to remove
                ' it again instead of restoring a snapshot.
                ' Position is set to the new item (Mono's BindingSource.AddNew leaves it where it
                ' was), so the template and abort work on that item.
                _bs_lists.Position = _bs_lists.IndexOf(_bs_lists.AddNew())
                ' The empty new row is written to disk before the user fills it in, which is why
                ' abort has to remove it and save again.
                prs_save()
                ' Relies on grid row order matching the list order.
                udg_translation.ActiveRow = udg_translation.Rows(_bs_lists.Position)
                udg_translation.ActiveRow.ShowEditTemplate()
                ' ResetBindings(False) refreshes the bound controls with the values of the new
                ' row, without a schema change.
                _bs_lists.ResetBindings(False)
            Else
                MessageBox.Show("Diese Auswahl ist noch nicht aktiviert.", uce_Table.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current row after a Yes answer and saves at once, so the file no longer holds
    ''' the row.
    ''' </summary>
    Private Sub upb_translator_delete_Click(sender As Object, e As EventArgs) Handles upb_translator_delete.Click

        Try
            If MessageBox.Show("Wollen Sie den Datensatz wirklich löschen?", "Löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' RemoveCurrent throws when the BindingSource has no current item, for example on
                ' an empty list. The catch below then shows the error and nothing is saved.
                _bs_lists.RemoveCurrent()
                prs_save()
            End If
        Catch ex As Exception
            MessageBox.Show("Es ist ein Fehler aufgetreten. Fehler: " & ex.Message, "Fehler beim löschen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Commits the template edits by saving. It clears _lpv_new so a later abort no longer treats
    ''' this row as new, then closes the template.
    ''' </summary>
    Private Sub upb_translation_save_Click(sender As Object, e As EventArgs) Handles upb_translation_save.Click
        Try
            prs_save()
            _lpv_new = False
            ugret_Device.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Undoes the template edit. A row added by the new button is removed. An existing row is
    ''' replaced by the _cls_Temp clone taken on double-click. The list is then saved again so the
    ''' file matches.
    ''' </summary>
    Private Sub upb_translation_abort_Click(sender As Object, e As EventArgs) Handles upb_translation_abort.Click
        Try
            If _lpv_new Then
                _bs_lists.RemoveCurrent()
            Else
                ' The snapshot replaces the whole object at the current position, not single
                ' properties, so the row returns exactly to its state at double-click time.
                _bs_lists(_bs_lists.Position) = _cls_Temp
            End If
            prs_save()
            _lpv_new = False
            ugret_Device.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Switches the grid and the template editors to the list chosen in uce_Table. Each branch sets
    ''' the data source, adds the template bindings, refreshes them and picks the editor for the
    ''' TaltaBex column. The shared grid setup at the end then runs for every choice.
    ''' </summary>
    Private Sub uce_Table_ValueChanged(sender As Object, e As EventArgs) Handles uce_Table.ValueChanged
        Try

            ' A control cannot hold two bindings for the same property. The old "Value" bindings
            ' are therefore removed from every editor before a branch adds its own.
            If ute_typ.DataBindings.Count > 0 Then ute_typ.DataBindings.Remove(ute_typ.DataBindings.Item("Value"))
            If ute_gps.DataBindings.Count > 0 Then ute_gps.DataBindings.Remove(ute_gps.DataBindings.Item("Value"))
            If uce_Devices.DataBindings.Count > 0 Then uce_Devices.DataBindings.Remove(uce_Devices.DataBindings.Item("Value"))
            If uce_gps.DataBindings.Count > 0 Then uce_gps.DataBindings.Remove(uce_gps.DataBindings.Item("Value"))
            If uce_gps_unit.DataBindings.Count > 0 Then uce_gps_unit.DataBindings.Remove(uce_gps_unit.DataBindings.Item("Value"))
            If uce_gps_fms.DataBindings.Count > 0 Then uce_gps_fms.DataBindings.Remove(uce_gps_fms.DataBindings.Item("Value"))
            If ute_emu.DataBindings.Count > 0 Then ute_emu.DataBindings.Remove(ute_emu.DataBindings.Item("Value"))
            If uce_emulation.DataBindings.Count > 0 Then uce_emulation.DataBindings.Remove(uce_emulation.DataBindings.Item("Value"))

            ' All optional editors are reset to hidden first, and each branch then shows only the
            ' ones its list needs.
            ute_typ.Value = Nothing
            ute_gps.Visible = False
            uce_gps_unit.Visible = False
            uce_gps_fms.Visible = False
            uce_emulation.Visible = False
            ute_emu.Visible = True
            uce_Devices.Visible = False
            uce_gps.Visible = False

            ' CInt of an empty selection gives 0, so no selection is treated like the devices
            ' table.
            If CInt(uce_Table.Value) = 0 Then 'Devices

                _bs_lists.DataSource = _emulation.cls_Vehiclelist.List
                udg_translation.DataSource = _bs_lists

                ' Devices use the appliance combo as the TaltaBex editor, so only known appliance
                ' ids can be picked.
                uce_Devices.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                ' ResetBindings(True) signals a schema change, because the new data source holds a
                ' different item type. Bound controls and the grid then read the properties again.
                _bs_lists.ResetBindings(True)

                ' The editor is set after the grid is bound to the device list, so the TaltaBex
                ' column belongs to the new band.
                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_Devices

                ute_gps.Visible = False
                uce_gps.Visible = False
                ute_typ.Visible = False
                ul_typ.Visible = False
                uce_Devices.Visible = True

            ElseIf CInt(uce_Table.Value) = 1 Then 'Tour

                ' Clears the editor left on the TaltaBex column by the previous table. The
                ' caption check means it is only cleared when such a column exists in the current
                ' band.
                For Each col As UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                    If col.Header.Caption = "TaltaBex" Then udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = Nothing

                Next


                _bs_lists.DataSource = _emulation.cls_Tourlist.List
                udg_translation.DataSource = _bs_lists


                uce_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)

                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_gps

                ute_gps.Visible = False
                uce_gps.Visible = True
                ute_typ.Visible = False
                ul_typ.Visible = False

            ElseIf CInt(uce_Table.Value) = 2 Then 'station

                For Each col As UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                    If col.Header.Caption = "TaltaBex" Then udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = Nothing

                Next

                _bs_lists.DataSource = _emulation.cls_Stationlist.List
                udg_translation.DataSource = _bs_lists

                uce_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))
                ' Like TaltaBex and Emulation, Typ is written back on each property change, so the
                ' station row changes while the user types.
                ute_typ.DataBindings.Add(New Binding("Value", _bs_lists, "Typ", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)

                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_gps

                ute_gps.Visible = False
                uce_gps.Visible = True
                ute_typ.Visible = True
                ul_typ.Visible = True

            ElseIf CInt(uce_Table.Value) = 3 Then 'Order

                For Each col As UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                    If col.Header.Caption = "TaltaBex" Then udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = Nothing

                Next

                _bs_lists.DataSource = _emulation.cls_Orderlist.List
                udg_translation.DataSource = _bs_lists

                uce_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)
                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_gps

                ute_gps.Visible = False
                uce_gps.Visible = True
                ute_typ.Visible = False
                ul_typ.Visible = False

            ElseIf CInt(uce_Table.Value) = 4 Then 'Unittranslation

                For Each col As UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                    If col.Header.Caption = "TaltaBex" Then udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = Nothing

                Next

                _bs_lists.DataSource = _emulation.cls_UnitTranslationList.List
                udg_translation.DataSource = _bs_lists

                uce_gps_unit.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)

                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_gps_unit

                ute_gps.Visible = False
                uce_gps_unit.Visible = True
                ute_typ.Visible = False
                ul_typ.Visible = False

            ElseIf CInt(uce_Table.Value) = 10 Then 'FMSStatus

                For Each col As UltraGridColumn In udg_translation.DisplayLayout.Bands(0).Columns
                    If col.Header.Caption = "TaltaBex" Then udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = Nothing

                Next

                ' Only FMS status rows edit Emulation with the uce_emulation combo, filled from
                ' prs_fill_uce_emulation with "FMSStatus". ute_emu is hidden for this list.
                uce_gps_fms.Visible = False
                uce_gps_unit.Visible = False
                uce_gps.Visible = True
                ute_gps.Visible = False
                uce_emulation.Visible = True
                ute_emu.Visible = False
                prs_fill_uce_emulation("FMSStatus")

                ' Here the column editors are assigned before the data source changes, unlike in
                ' the other branches, and they refer to the band that was loaded before.
                udg_translation.DisplayLayout.Bands(0).Columns("Emulation").EditorComponent = uce_emulation
                udg_translation.DisplayLayout.Bands(0).Columns("TaltaBex").EditorComponent = uce_gps

                _bs_lists.DataSource = _emulation.cls_FMSStatuslist.List
                udg_translation.DataSource = _bs_lists

                uce_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                uce_emulation.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)

                ute_typ.Visible = False
                ul_typ.Visible = False
            Else

                ute_gps.Visible = True
                ute_emu.Visible = True
                Dim _dic As New Dictionary(Of String, String)

                _bs_lists.DataSource = _dic.ToList
                udg_translation.DataSource = _bs_lists

                ute_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))

                _bs_lists.ResetBindings(True)

            End If

            ' Everything after the branches applies to every table, so the row template and grid
            ' format stay the same whichever list is shown.
            prs_grid_options(udg_translation)

            ' With RowEditTemplateUIType.OnEnterEditMode, entering edit mode on a row opens
            ' ugret_Device instead of editing the cells in place.
            udg_translation.DisplayLayout.Bands(0).RowEditTemplate = ugret_Device
            udg_translation.DisplayLayout.Override.RowEditTemplateUIType = RowEditTemplateUIType.OnEnterEditMode
            udg_translation.DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
            udg_translation.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True

            gpf_UltraGrid_Format(udg_translation, False, True, False, False, False, False, Activation.ActivateOnly, FilterOperatorDefaultValue.Equals, False, Nothing)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Tests the server and login typed into the FTP fields, not the saved ones, by requesting a
    ''' directory name listing (NLST). A response from GetResponse means the connection, login and
    ''' listing all worked.
    ''' </summary>
    Private Sub upb_ftp_test_Click(sender As Object, e As EventArgs) Handles upb_ftp_test.Click

        Try
            ' The cast throws when the text is not an ftp address. The general catch below then
            ' shows that exception's message rather than the connection warning.
            Dim request As FtpWebRequest = CType(WebRequest.Create(ute_FTP_Server.Text), FtpWebRequest)

            request.Credentials = New NetworkCredential(ute_ftp_user.Text, ute_ftp_password.Text)
            request.Method = "NLST"

            Dim response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
            ' The response is closed at once, since only its arrival matters and closing it frees
            ' the connection.
            response.Close()
            MessageBox.Show("Der Test war erfolgreich.", "FTP Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Net.WebException
            ' ex.Response is Nothing when no FTP reply arrived, for example when the server cannot
            ' be reached, so it is closed only when present.
            Dim ftpResponse As FtpWebResponse = CType(ex.Response, FtpWebResponse)
            ' Any failure, with or without an FTP status code, shows the warning.
            MessageBox.Show("Es konnte keine Verbindung hergestellt werden.", "FTP Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If ftpResponse IsNot Nothing Then ftpResponse.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region

End Class
