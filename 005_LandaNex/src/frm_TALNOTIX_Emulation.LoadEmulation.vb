' Loads the current user's emulation settings and ties them to the form's editors through data
' binding. prs_load_emulation runs the steps in order: it fills the GPS lists, sets the logo,
' loads the emulation with GlobalFunctions.pusf_load_emulation, calls FTPDecrypt and then binds
' with prs_bind_emulation. If loading returns Nothing, saving and the data tabs are disabled and a
' message is shown instead. The form design and the translation grid formatting run in both cases.
' The binding source _bs holds the loaded object, and each binding writes edits straight back to
' it.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports ixledor.infragisticstools.cls_infragistics
Imports GallaFen

Partial Public Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Emulation

#End Region


#Region "Procedures"


    ''' <summary>
    ''' Each call adds new Binding objects. WinForms rejects a second binding to the same control
    ''' property, so this may run only once per form instance. ByRef has no effect, because the
    ''' parameter is never reassigned.
    ''' </summary>
    Private Sub prs_bind_emulation(ByRef emulation As GallaFen.Emulation)
        Try
            With _bs
                ' The data source is set before the bindings are added, so every property name
                ' below resolves against the Emulation object.
                .DataSource = emulation

                ' Formatting is enabled, and OnPropertyChanged pushes each change of the control
                ' value into the object at once, not only on validation.
                ute_in.DataBindings.Add(New Binding("Value", _bs, "dir_to_gps", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_out.DataBindings.Add(New Binding("Value", _bs, "dir_to_emu", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_db.DataBindings.Add(New Binding("Value", _bs, "dir_db", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_Log.DataBindings.Add(New Binding("Value", _bs, "dir_log", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_Archiv_Erfolg.DataBindings.Add(New Binding("Value", _bs, "dir_archiv_success", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_Archiv_Fehler.DataBindings.Add(New Binding("Value", _bs, "dir_archiv_error", True, DataSourceUpdateMode.OnPropertyChanged))
                ' The check editors bind to the *_bool properties of the object.
                uce_Archiv_bei_Erfolg.DataBindings.Add(New Binding("Checked", _bs, "active_archiv_success_bool", True, DataSourceUpdateMode.OnPropertyChanged))
                uce_Archiv_bei_Fehler.DataBindings.Add(New Binding("Checked", _bs, "active_archiv_error_bool", True, DataSourceUpdateMode.OnPropertyChanged))
                uce_Protokoll_schreiben.DataBindings.Add(New Binding("Checked", _bs, "active_log_bool", True, DataSourceUpdateMode.OnPropertyChanged))

                ute_FTP_Server.DataBindings.Add(New Binding("Value", _bs, "FTP_Server", True, DataSourceUpdateMode.OnPropertyChanged))
                une_ftp_port.DataBindings.Add(New Binding("Value", _bs, "FTP_Port", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_ftp_user.DataBindings.Add(New Binding("Value", _bs, "FTP_User", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_ftp_password.DataBindings.Add(New Binding("Value", _bs, "FTP_Password", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_ftp_Version.DataBindings.Add(New Binding("Value", _bs, "FTP_Version", True, DataSourceUpdateMode.OnPropertyChanged))
                une_filewatcher.DataBindings.Add(New Binding("Value", _bs, "filewatcher_interval", True, DataSourceUpdateMode.OnPropertyChanged))
                une_positionwatcher.DataBindings.Add(New Binding("Value", _bs, "positionwatcher_interval", True, DataSourceUpdateMode.OnPropertyChanged))
                une_statewatcher.DataBindings.Add(New Binding("Value", _bs, "statewatcher_interval", True, DataSourceUpdateMode.OnPropertyChanged))
                une_devicewatcher.DataBindings.Add(New Binding("Value", _bs, "devicewatcher_interval", True, DataSourceUpdateMode.OnPropertyChanged))
                une_fmswatcher.DataBindings.Add(New Binding("Value", _bs, "fmswatcher_interval", True, DataSourceUpdateMode.OnPropertyChanged))
                une_statuswatcher.DataBindings.Add(New Binding("Value", _bs, "Status_interval", True, DataSourceUpdateMode.OnPropertyChanged))

                ' Two sets of editors exist for Coordinate_format and Coordinate_delimiter, and
                ' only one set is bound. With emulation "99" the uce_Koordinatenformat pair gets
                ' the bindings. With any other number, for example "5", the uce_Emu_ pair gets
                ' them and the other pair stays unbound. A value that isn't numeric makes CInt
                ' throw.
                If CInt(cls_GPS.User.emulation) = 99 Then
                    uce_Koordinatenformat.DataBindings.Add(New Binding("Value", _bs, "Coordinate_format", True, DataSourceUpdateMode.OnPropertyChanged))
                    ute_Coordinate_Delimiter.DataBindings.Add(New Binding("Value", _bs, "Coordinate_delimiter", True, DataSourceUpdateMode.OnPropertyChanged))
                Else
                    uce_Emu_Koordinatenformat.DataBindings.Add(New Binding("Value", _bs, "Coordinate_format", True, DataSourceUpdateMode.OnPropertyChanged))
                    ute_Emu_Koordinatenformat_Trennzeichen.DataBindings.Add(New Binding("Value", _bs, "Coordinate_delimiter", True, DataSourceUpdateMode.OnPropertyChanged))
                End If

                ' The three device text fields are bound only for emulation 5. Under every other
                ' emulation they keep no binding.
                If CInt(cls_GPS.User.emulation) = 5 Then
                    TxeTour.DataBindings.Add(New Binding("Value", _bs, "Device_text_tour", True, DataSourceUpdateMode.OnPropertyChanged))
                    TxeTourPosition.DataBindings.Add(New Binding("Value", _bs, "Device_text_tour_station", True, DataSourceUpdateMode.OnPropertyChanged))
                    TxePositionen.DataBindings.Add(New Binding("Value", _bs, "Device_text_station_pickup", True, DataSourceUpdateMode.OnPropertyChanged))
                End If

                uch_delete_jobs.DataBindings.Add(New Binding("Checked", _bs, "AutomaticJobDelete", True, DataSourceUpdateMode.OnPropertyChanged))
                AutomaticJobDeleteTime.DataBindings.Add(New Binding("Value", _bs, "AutomaticJobDeleteTime", True, DataSourceUpdateMode.OnPropertyChanged))

                ute_individual_emulationname.DataBindings.Add(New Binding("Value", _bs, "EmulationName", True, DataSourceUpdateMode.OnPropertyChanged))
                ute_individual_emulationpicture.DataBindings.Add(New Binding("Value", _bs, "EmulationPicturePath", True, DataSourceUpdateMode.OnPropertyChanged))

            End With


            'Emulation GPS/Emulation
            With _bs_lists

                ' A new Stations object is assigned so that TaltaBex and Emulation resolve while
                ' these two bindings are created. After that the source is cleared again, and the
                ' bindings stay registered on _bs_lists.
                _bs_lists.DataSource = New Stations
                uce_gps.DataBindings.Add(New Binding("Value", _bs_lists, "TaltaBex", True, DataSourceUpdateMode.OnPropertyChanged))

                ute_emu.DataBindings.Add(New Binding("Value", _bs_lists, "Emulation", True, DataSourceUpdateMode.OnPropertyChanged))
                _bs_lists.DataSource = Nothing
            End With

        Catch ex As Exception
            ' Errors go up to the caller. From prs_load_emulation they reach its catch block and
            ' appear as a message box.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' This is the public entry point. The picture and the lists are set up before the emulation is
    ''' loaded, and binding happens only after decryption.
    ''' </summary>
    Public Sub prs_load_emulation()
        Try
            'Bilder
            prs_fill_uce_gps()
            prs_fill_uce_gps_unit()
            prs_get_picture_from_emulation(cls_GPS.User.emulation)

            ' The user's emulation number is converted to Integer for loading. The picture lookup
            ' above uses the raw value instead.
            _emulation = GlobalFunctions.pusf_load_emulation(CInt(cls_GPS.User.emulation), cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)


            If Not _emulation Is Nothing Then
                ' FTPDecrypt runs before binding, so the FTP editors receive the values as they
                ' stand after this call.
                _emulation.cls_EMU.FTPDecrypt()
                prs_bind_emulation(_emulation.cls_EMU)
            Else
                ' Without an emulation, saving and the data tab control are blocked and focus
                ' moves to cancel. The message says that only the TaltaBex admin can set up the
                ' emulation.
                upb_save.Enabled = False
                utc_Daten.Enabled = False
                upb_cancel.Focus()
                MessageBox.Show("Die Emulation kann nur über den TaltaBex Admin eingerichtet werden." & vbNewLine & "Bitte wenden Sie sich hierzu an den TaltaBex Support.", "Emulation", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
            ' This runs whether or not an emulation was loaded.
            prs_form_design()

            gpf_UltraGrid_Format(udg_translation, False, True, False, False, False, False, Activation.ActivateOnly, FilterOperatorDefaultValue.Equals, False, Nothing)
            prs_grid_options(udg_translation)
        Catch ex As Exception
            ' Any exception stops the remaining steps. For example, a failure in prs_fill_uce_gps
            ' skips loading, binding and grid formatting, and only its message is shown.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The loop compares each entry's number with the given value using "=". The first match sets
    ''' the logo and ends the loop. If nothing matches, the logo stays as it was.
    ''' </summary>
    Private Sub prs_get_picture_from_emulation(ByVal emulation_number As String)
        Try
            For Each tempEMU As Emulationtypelist.Emulationtype In Start.EmulationTypeList
                If tempEMU.number = emulation_number Then
                    upb_Logo.Appearance.Image = tempEMU.picture
                    ' White pixels of the picture are drawn as transparent.
                    upb_Logo.ImageTransparentColor = Color.White
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw ex

        End Try
    End Sub
#End Region
End Class
