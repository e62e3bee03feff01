''' <summary>
''' Runs the application behind a tray icon. On load it reads the user's account, reads or creates
''' its XML settings files, and starts one background thread per configured emulation to watch that
''' emulation's error directory. The threads share the counter _error_dirs and the state psv_error,
''' and blink the tray icon while any watched directory holds files. Hovering over the icon shows
''' the balloon, and clicking the balloon opens the e-mail form for the error directory. The buttons
''' open the account, updater and device-list forms, start external programs, or end the
''' application.
''' </summary>
Public Class Start
    ''' <summary>
    ''' The save method below and the load in Start_Load both use this name, so both point at the
    ''' same file in the user's config directory.
    ''' </summary>
    Public Const emulationtype_filename As String = "TALNOTIX_Emulation_List.xml"
    ''' <summary>
    ''' Filled in Start_Load from the file named above; puss_save_emulationtypelist writes its
    ''' current contents back.
    ''' </summary>
    Public Shared EmulationTypeList As New List(Of GallaFen.Emulationtypelist.Emulationtype)
    ''' <summary>
    ''' The account loaded into this object in Start_Load supplies the config directory for every
    ''' settings file. Its lists feed the icon threads, the device list and the e-mail form.
    ''' </summary>
    Public Shared cls_GPS As New GallaFen.TaltaBex
    ''' <summary>
    ''' Error display state shared by all icon threads and the tray handlers. 0 means no watched
    ''' directory holds files, 1 means files were found but no hover has shown the balloon yet, and
    ''' 2 means a hover has shown it.
    ''' </summary>
    Public Shared psv_error As Integer = 0
    ''' <summary>
    ''' Records whether btn_devices last opened the device list, which decides whether its next
    ''' click opens or closes the list.
    ''' </summary>
    Private _devicelist_open As Boolean = False
    ' Number of watched error directories that currently hold files.
    Private _error_dirs As Integer = 0
    Private WithEvents cls_taltabex As New GallaFen.TaltaBex
    ''' <summary>
    ''' Serialises the shared list into the user's config directory under emulationtype_filename.
    ''' Any failure is rethrown to the caller rather than shown.
    ''' </summary>
    Public Shared Sub puss_save_emulationtypelist(ByVal user As GallaFen.Account)
        Try
            Dim path_file As String = IO.Path.Combine(user.dir_config, Start.emulationtype_filename)
            GallaFen.GlobalFunctions.pusf_default_Serialisieren(path_file, EmulationTypeList)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds the icon from the bitmap's icon handle and passes any failure on to the caller.
    ''' </summary>
    Private Function prf_Bitmap_To_Icon(ByVal _bitmap As Bitmap) As Icon
        Try

            Return Icon.FromHandle(_bitmap.GetHicon())

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Loops forever on its own thread. On Error Resume Next skips any failing line, so polling of
    ''' _path carries on after errors.
    ''' </summary>
    Private Sub prs_icon(ByVal _path As String)
        On Error Resume Next
        ' The two icons are made once per thread. The threads set the one tray icon in turn: under
        ' Mono two threads setting it at once free its bitmap twice.
        Dim ico_normal As Icon = prf_Bitmap_To_Icon(My.Resources.TALNOTIX1)
        Dim ico_flash As Icon = My.Resources.TALNOTIX2
        Dim has_files As Boolean = False
        While True
            ' Only files directly inside _path count. An empty directory is checked again after
            ' one second, and a directory with files blinks the icon once per second (500 ms
            ' normal, then 500 ms flash).
            If My.Computer.FileSystem.GetFiles(_path).Count = 0 Then
                ' has_files lets each thread change _error_dirs by at most one. Example with
                ' directories A and B: files in A raise the counter to 1, so B's thread, seeing an
                ' empty B, leaves psv_error and the icon alone. Once A empties, the counter drops
                ' to 0 and either thread's next empty pass resets psv_error and sets the normal
                ' icon.
                If has_files Then
                    has_files = False
                    System.Threading.Interlocked.Decrement(_error_dirs)
                End If
                ' The normal icon is set again on every empty pass, even when it is already shown.
                If _error_dirs = 0 Then
                    psv_error = 0
                    SyncLock nfi_TALNOTIX
                        nfi_TALNOTIX.Icon = ico_normal
                    End SyncLock
                End If
                System.Threading.Thread.Sleep(1000)
            Else
                If Not has_files Then
                    has_files = True
                    System.Threading.Interlocked.Increment(_error_dirs)
                End If
                ' This only moves 0 to 1, so while files remain a 2 stays a 2 and hovering does
                ' not repeat the balloon. Once every watched directory is empty, the state is reset
                ' to 0, so new files trigger the hover balloon again.
                If psv_error = 0 Then
                    psv_error = 1
                End If
                SyncLock nfi_TALNOTIX
                    nfi_TALNOTIX.Icon = ico_normal
                End SyncLock
                System.Threading.Thread.Sleep(500)
                SyncLock nfi_TALNOTIX
                    nfi_TALNOTIX.Icon = ico_flash
                End SyncLock
                System.Threading.Thread.Sleep(500)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Closes the device list by its form name, then resets the button text and _devicelist_open so
    ''' the next btn_devices click opens it again. If Close throws, the message is shown and the
    ''' text and flag stay as they were.
    ''' </summary>
    Public Sub pus_close_devicelist()
        Try
            MyForms.Close("frm_TALNOTIX_devices_dock")
            btn_devices.Text = "Geräteliste"
            _devicelist_open = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Public Delegate Sub del_icon()

    ''' <summary>
    ''' An exception anywhere in this method ends the load with a message and skips every later step,
    ''' including the icon threads.
    ''' </summary>
    Private Sub Start_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim err_exit = False
            nfi_TALNOTIX.Text = "TALNOTIX.Service.NET"
            nfi_TALNOTIX.BalloonTipTitle = "TALNOTIX.Service.NET"
            nfi_TALNOTIX.BalloonTipText = "Es befinden sich Log-Dateien im Error-Verzeichnis, die möglicherweise auf Fehler in der Kommunikation oder auf Unterbrechungen in der Kommunikationskette hinweisen können. Sollte Ihre Verbindung zum Internet oder dem angeschlossenen ERP-System unterbrochen gewesen sein, können Sie diese Dateien aus dem Error-Verzeichnis löschen, um die Signalisierung zu stoppen. Liegt keine bewusste Unterbrechung vor, empfiehlt es sich eine oder mehrere geloggte Dateien an den TaltaBex-Customer-Support zur Überprüfung zu übermitteln."
            Me.Hide()
            ' Must run first, because every settings path below is built from User.dir_config.
            cls_GPS.puf_load_account()

            ' When the exceptions file is missing, an empty list is written to it, so the next
            ' start reads that file instead of creating it again.
            If IO.File.Exists(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_file_exceptions.xml")) Then
                cls_GPS.FileExceptions = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.FileExceptionList)(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_file_exceptions.xml"), cls_GPS.FileExceptions)
            Else
                cls_GPS.FileExceptions = New GallaFen.FileExceptionList
                GallaFen.GlobalFunctions.pusf_default_Serialisieren(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_file_exceptions.xml"), cls_GPS.FileExceptions)
            End If

            ' A missing updater file is created with the running assembly's version, with activate
            ' and restart both set to "1", and saved.
            If IO.File.Exists(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_updater.xml")) Then
                cls_GPS.TALNOTIXUpdater = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Updater)(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_updater.xml"), cls_GPS.TALNOTIXUpdater)
            Else
                cls_GPS.TALNOTIXUpdater = New GallaFen.Updater
                With cls_GPS.TALNOTIXUpdater
                    .version = My.Application.Info.Version.ToString
                    .activate = "1"
                    .restart = "1"
                End With
                GallaFen.GlobalFunctions.pusf_default_Serialisieren(IO.Path.Combine(cls_GPS.User.dir_config, "TALNOTIX_updater.xml"), cls_GPS.TALNOTIXUpdater)
            End If
            ' Reads the same file that puss_save_emulationtypelist writes.
            Start.EmulationTypeList = GallaFen.GlobalFunctions.pusf_get_emulationtypelist(cls_GPS.User, Start.emulationtype_filename)
            ' For account "0000" the account form opens modally and the appliance list is not
            ' loaded here. Otherwise the appliance list is loaded for use by the emulations and
            ' the device list.
            If cls_GPS.User.account = "0000" Then
                Dim frm_Account As New frm_TALNOTIX_Account
                frm_Account.ShowDialog()
            Else
                cls_GPS.puf_load_appliancelist()
            End If
            ' With emulation "0" the emulation list is not filled and no icon thread starts, so
            ' the icon never blinks.
            If cls_GPS.User.emulation <> "0" Then
                ' The list must be filled before puf_load_emulation_list runs and before the loop
                ' reads each entry's error directory.
                GallaFen.GlobalFunctions.pusf_fill_emulationlist(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList, cls_GPS.EmulationList)
                cls_GPS.puf_load_emulation_list()

                For Each emulation As GallaFen.IEmulation In cls_GPS.EmulationList
                    ' Each thread watches the error directory of its own emulation. All threads
                    ' share psv_error and the icon, and psv_error goes back to 0 only when every
                    ' watched directory is empty.
                    Dim thread_icon As New System.Threading.Thread(Sub() prs_icon(emulation.cls_EMU.dir_archiv_error))
                    With thread_icon
                        ' Background threads do not keep the process alive, so Application.Exit
                        ' also ends the endless polling loops.
                        .IsBackground = True
                        .Name = "TALNOTIX.Service.NET - Icon"
                        .Start()
                    End With
                Next
            End If

        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btn_exit_Click(sender As Object, e As EventArgs) Handles btn_exit.Click
        Try
            ' No (Button2) is the default button, so pressing Enter does not quit.
            Dim result As DialogResult = MessageBox.Show("Möchten Sie das Programm wirklich beenden?",
                                     "TALNOTIX.Service.NET",
                                     MessageBoxButtons.YesNo,
                                     MessageBoxIcon.Question,
                                     MessageBoxDefaultButton.Button2)
            If (result = DialogResult.Yes) Then
                Application.Exit()
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    Private Sub btn_config_Click(sender As Object, e As EventArgs) Handles btn_config.Click
        Try
            ' Forms are found by their name string, so this string must match the form's name. At
            ' most one account form is opened from here.
            If Not MyForms.IsFormLoaded("frm_TALNOTIX_Account") Then
                Dim frm_Account As New frm_TALNOTIX_Account
                MyForms.Show(frm_Account)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btn_updater_config_Click(sender As Object, e As EventArgs) Handles btn_updater_config.Click
        Try
            ' Same name check as for the account form, so a second updater form is never opened
            ' from here.
            If Not MyForms.IsFormLoaded("frm_TALNOTIX_Updater") Then
                Dim frm_updater As New frm_TALNOTIX_Updater
                MyForms.Show(frm_updater)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btn_update_manuell_Click(sender As Object, e As EventArgs) Handles btn_update_manuell.Click
        Try
            ' If the stop program cannot be started, the exception skips Application.Exit and this
            ' program keeps running.
            Process.Start("TALNOTIX.ServiceStop.NET.exe")
            Application.Exit()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub nfi_TALNOTIX_MouseMove(sender As Object, e As MouseEventArgs) Handles nfi_TALNOTIX.MouseMove
        Try
            ' The balloon appears on hover only in state 1. After that, left clicks in
            ' nfi_TALNOTIX_MouseClick show it again.
            If psv_error = 1 Then
                psv_error = 2
                nfi_TALNOTIX.ShowBalloonTip(5000)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub nfi_TALNOTIX_MouseClick(sender As Object, e As MouseEventArgs) Handles nfi_TALNOTIX.MouseClick
        Try
            ' A click repeats the balloon only in state 2, after a hover has shown it once; in
            ' states 0 and 1 a click shows nothing.
            If psv_error = 2 And e.Button = MouseButtons.Left Then
                nfi_TALNOTIX.ShowBalloonTip(5000)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btn_devices_Click(sender As Object, e As EventArgs) Handles btn_devices.Click
        Try
            ' Opens or closes the list depending on the flag. When the flag and the form's loaded
            ' state disagree, the click does nothing.
            If Not _devicelist_open Then
                If Not MyForms.IsFormLoaded("frm_TALNOTIX_devices_dock") Then
                    ' The device form receives the appliance list as an array, together with this
                    ' form.
                    Dim frm_devices As New frm_TALNOTIX_devices_dock(cls_GPS.ApplianceList.ToArray, Me)
                    MyForms.Show(frm_devices)
                    btn_devices.Text = "Geräteliste schließen"
                    _devicelist_open = True
                End If

            Else
                If MyForms.IsFormLoaded("frm_TALNOTIX_devices_dock") Then
                    pus_close_devicelist()

                End If


            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub nfi_TALNOTIX_BalloonTipClicked(sender As Object, e As EventArgs) Handles nfi_TALNOTIX.BalloonTipClicked
        Try
            Dim frm_mail As frm_TALNOTIX_Email = Nothing
            Dim path_emulation As String = Nothing
            ' Only one e-mail form at a time; clicking the balloon while one is loaded does
            ' nothing.
            If Not MyForms.IsFormLoaded("frm_TALNOTIX_Email") Then
                ' Übergabeparameter für Emulation bestimmen
                Select Case CInt(cls_GPS.User.emulation)
                    ' Each case builds the emulation object for the user's emulation number and
                    ' reads its settings file from the config directory to learn its error
                    ' directory. It then creates the e-mail form for that directory and the
                    ' account. A non-numeric emulation value makes CInt throw, and the message is
                    ' shown.
                    Case 1
                        Dim cls_CLogistic = New GallaFen.CLogistic.cls_CLogistic(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_CLogistic.filename_emulation)
                        cls_CLogistic.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_CLogistic.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_CLogistic.cls_EMU.dir_archiv_error)
                    Case 3
                        Dim cls_SAP = New GallaFen.SAP.cls_SAP(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_SAP.filename_emulation)
                        cls_SAP.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_SAP.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_SAP.cls_EMU.dir_archiv_error)
                    Case 4
                        Dim cls_Transdata = New GallaFen.Transdata.cls_Transdata(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_Transdata.filename_emulation)
                        cls_Transdata.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_Transdata.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_Transdata.cls_EMU.dir_archiv_error)
                    Case 5
                        Dim cls_Winsped = New GallaFen.Winsped.cls_Winsped(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_Winsped.filename_emulation)
                        cls_Winsped.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_Winsped.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_Winsped.cls_EMU.dir_archiv_error)
                    Case 6
                        Dim cls_Transporeon = New GallaFen.Transporeon.cls_Transporeon(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_Transporeon.filename_emulation)
                        cls_Transporeon.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_Transporeon.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_Transporeon.cls_EMU.dir_archiv_error)
                    Case 7
                        Dim cls_PTV = New GallaFen.PTV.cls_PTV(cls_GPS.User, cls_GPS.FileExceptions, cls_GPS.ApplianceList)
                        path_emulation = IO.Path.Combine(cls_GPS.User.dir_config, cls_PTV.filename_emulation)
                        cls_PTV.cls_EMU = GallaFen.GlobalFunctions.pusf_default_Deserialisieren(Of GallaFen.Emulation)(path_emulation, cls_PTV.cls_EMU)
                        frm_mail = New frm_TALNOTIX_Email(cls_GPS.User.account, cls_PTV.cls_EMU.dir_archiv_error)

                End Select
                ' Emulation numbers without a case leave frm_mail as Nothing, so no form opens.
                If IsNothing(frm_mail) = False Then
                    MyForms.Show(frm_mail)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btn_support_Click(sender As Object, e As EventArgs) Handles btn_support.Click
        Try
            ' Starts the support program by file name; if it cannot start, only the error message
            ' is shown.
            Process.Start("fastclient.exe")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
