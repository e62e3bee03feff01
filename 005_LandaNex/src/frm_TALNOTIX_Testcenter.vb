' Test form that runs gateway calls one button at a time against a single shared account. The load
' button fills cls_account from the text fields and application settings, fetches the device list
' into arr_cls_devices and udg_device, and builds cls_talnotix from both. The file-list button
' fills udg_result, and the read, unread and download buttons then act on its active row, while
' the position button uses the active row of udg_device. The remaining buttons each build their
' own helper object from cls_account, and some of them fetch a fresh device list instead of using
' arr_cls_devices.
Imports Infragistics.Win.UltraWinGrid
Imports GallaFen
Imports GallaFen.GlobalFunctions

''' <summary>
''' Test window for the TALNOTIX gateway functions. Laden fills the account and device list, and most
''' buttons depend on that having succeeded first.
''' </summary>
Public Class frm_TALNOTIX_Testcenter


    ''' <summary>
    ''' Account shared by every handler; it starts as an empty instance unless the constructor
    ''' receives one, and upb_load_Click writes the login data into it.
    ''' </summary>
    Private cls_account As New Account
    Private cls_talnotix As TALNOTIX
    ''' <summary>
    ''' Only read in upb_load_Click, where False lets each load click copy the text fields and
    ''' settings into cls_account again.
    ''' </summary>
    Private AccountLoaded As Boolean = False
    ''' <summary>
    ''' Device list bound to udg_device, handed to TALNOTIX and the download call, and iterated by
    ''' UltraButton3; it is empty until a load succeeds, so UltraButton3 queries nothing before
    ''' that.
    ''' </summary>
    Private arr_cls_devices As New List(Of Appliance)

    ''' <summary>
    ''' Leaves cls_account as the empty default instance, so all login data comes from the load
    ''' button.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Der Konstruktor gibt die Möglichkeit einen eigenen Account zu übergeben.
    ''' </summary>
    ''' <param name="_account"></param>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal _account As Account = Nothing)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ' Übergabe des Accounts an eine Objektvariable
        If Not _account Is Nothing Then
            ' A Nothing argument keeps the default instance, so New(Nothing) behaves like the
            ' parameterless constructor; a passed account's name is later shown in ute_account by
            ' the Shown handler.
            Me.cls_account = _account
        End If


    End Sub


    Private Sub upb_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_close.Click
        Me.Close()
    End Sub

    Private Sub upb_load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_load.Click
        Try
            If Not AccountLoaded Then
                With cls_account
                    .account = ute_account.Text
                    ' Stores the MD5 hash of the typed password, not the text itself;
                    ' BtnJobGetstatus later sends this value as pwd.
                    .key = pusf_Md5(ute_password.Text)
                    ' Sent later as nozlib in the job list request.
                    .zip = "1"
                    ' Target URLs and the directory come from application settings, so pointing
                    ' the form elsewhere means changing those settings.
                    .url_live = My.Settings.TestcenterUrlLive
                    .url_www = My.Settings.TestcenterUrlWww
                    .dir_talnotix = My.Settings.TestcenterDirTalnotix
                End With
            End If
            ' The device list must be loaded before TALNOTIX is created, because TALNOTIX gets the same
            ' list. If loading fails, cls_talnotix stays Nothing and the download button ends in its
            ' error message.
            arr_cls_devices = pusf_get_ApplianceList(cls_account)
            ' The id column of this grid's active row is what UltraButton1 sends for the position
            ' request.
            udg_device.DataSource = arr_cls_devices
            ixledor.infragisticstools.cls_infragistics.gpf_UltraGrid_Format(udg_device, False, True, True, True, True, True, Activation.AllowEdit, FilterOperatorDefaultValue.Equals, False, Nothing)
            ' Receives the same account and list instance that the grid shows.
            cls_talnotix = New TALNOTIX(cls_account, Nothing, arr_cls_devices, False)
        Catch ex As Exception
            ' A failure at any step lands here; steps that ran before the failure keep their
            ' results, so the grid may show a new list while cls_talnotix still holds its previous
            ' value.
            MessageBox.Show("Es ist ein Fehler beim laden der Accountdaten aufgetreten." & vbNewLine & _
                            "Fehler: " & ex.Message, _
                            "Laden", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub upb_execute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_execute.Click
        Try
            Dim cls_MsgReceived As New TaltaBex_API.MessagesDataoverip.ReceivedMessages
            With cls_MsgReceived.cSend
                .from = Now
                .to = Now
                .limit = 1000
            End With
            ' The grid's id, deviceid and filename columns are what the read, unread and download
            ' buttons read from the active row.
            udg_result.DataSource = pusf_get_filelist(cls_account)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub frm_TALNOTIX_Testcenter_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' An empty account name gets placeholder values; otherwise only the account name is
            ' copied and the password box is left as it is.
            If cls_account.account = vbNullString Then
                ute_account.Text = "12345678"
                ute_password.Text = "YOUR_PASSWORD"
            Else
                ute_account.Text = cls_account.account
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_set_read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_set_read.Click
        Try
            ' When no row is active, ActiveRow is Nothing, the access throws and the catch block
            ' shows the exception text.
            If udg_result.ActiveRow.IsDataRow Then
                ' Sends the active row's id with the account and shows the returned value as text.
                MessageBox.Show(pusf_SetReadFileFromGateway(udg_result.ActiveRow.Cells("id").Value.ToString, cls_account).ToString)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_set_unread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_set_unread.Click
        Try
            If udg_result.ActiveRow.IsDataRow Then
                ' Same flow as upb_set_read_Click, with the unread call instead.
                MessageBox.Show(pusf_SetUnreadFileFromGateway(udg_result.ActiveRow.Cells("id").Value.ToString, cls_account).ToString)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub UltraButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraButton1.Click
        Try
            Dim ret_send As New Send
            ' Needs a loaded device list, because the id comes from the active row of udg_device.
            ret_send = pusf_get_position(udg_device.ActiveRow.Cells("id").Value.ToString, cls_account, False)
            MessageBox.Show(ret_send.lat & " - " & ret_send.lon)
            Dim ret_coordinates As New Send
            ' Converts the raw position with CoordinateFormat.Dezimalgrad and then back with the
            ' same format, showing each step so both conversions can be compared with the raw
            ' values.
            ret_coordinates = pusf_CoordinatesConverterFromGPSFormat(ret_send.lat, ret_send.lon, CoordinateFormat.Dezimalgrad, Nothing)
            MessageBox.Show(CoordinateFormat.Dezimalgrad & " : " & ret_coordinates.lat & " - " & ret_coordinates.lon)
            ret_coordinates = pusf_CoordinatesConverterToGPSFormat(ret_coordinates.lat, ret_coordinates.lon, CoordinateFormat.Dezimalgrad, Nothing)
            MessageBox.Show(CoordinateFormat.Dezimalgrad & " : " & ret_coordinates.lat & " - " & ret_coordinates.lon)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_TachoPlusExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_TachoPlusExecute.Click
        Try
            ' Fetches a fresh device list with cls_account instead of arr_cls_devices, then loads
            ' the emulation configuration before the gateway request.
            Dim cls_TachoPlus As New TachoPlus.cls_TachoPlus(cls_account, Nothing, pusf_get_ApplianceList(cls_account))
            cls_TachoPlus.puf_Load_EmulationConfig()
            cls_TachoPlus.prs_get_timedata_from_gateway()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_PTV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_PTV.Click
        ' Without a Try block, an exception here leaves the handler unhandled; the same temp file
        ' path is passed both as a string and as a FileInfo.
        Dim cls_PTV As New PTV.cls_PTV(cls_account, Nothing, Nothing)
        cls_PTV.prs_Tour_XML_Template_Create(IO.Path.Combine(My.Settings.TestcenterDirTemp, "test.bcr"), New IO.FileInfo(IO.Path.Combine(My.Settings.TestcenterDirTemp, "test.bcr")))
    End Sub

    Private Sub UltraButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraButton2.Click
        Dim cls_Individual As New Individual.cls_Individual(cls_account, Nothing, Nothing)
        Dim cls_IndivAssignTask As New IndividualAssignTotal
        ' Deserializes the task list XML from the user's config directory, with an empty instance
        ' passed as the type template.
        cls_IndivAssignTask = pusf_default_Deserialisieren(IO.Path.Combine(Start.cls_GPS.User.dir_config, "TALNOTIX_EMU_Individual_AssignList_Task.xml"), cls_IndivAssignTask)
        cls_Individual.cls_IndividualAssignTask = cls_IndivAssignTask
        ' Format and delimiter are set on the object before the CSV file is sent.
        cls_Individual.Coordinate_format = "1"
        cls_Individual.Coordinate_delimiter = vbNullString
        cls_Individual.puss_send_task(IO.Path.Combine(My.Settings.TestcenterDirTemp, "KDRTest2.csv"))
    End Sub

    Private Sub UltraButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraButton3.Click
        Try
            ' One timesheet request per loaded device; an exception for any device ends the loop
            ' and the devices after it are not queried.
            For Each cls_device As Appliance In arr_cls_devices
                Dim timesheet As New JsonGpsReturnClass.JSON_Return.Timesheet
                timesheet = pusf_get_timesheet(cls_account, Nothing, Nothing, cls_device.id, "gps")
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub BtnFahrerzeitkonto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFahrerzeitkonto.Click
        Try
            ' Same pattern as the TachoPlus button: a fresh device list, then the emulation
            ' configuration, then the status call.
            Dim cls_CLogistic As New CLogistic.cls_CLogistic(cls_account, Nothing, pusf_get_ApplianceList(cls_account))
            cls_CLogistic.puf_Load_EmulationConfig()
            cls_CLogistic.pus_status()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub upb_download_selected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upb_download_selected.Click
        Try
            ' Passes id, deviceid and filename from the active result row together with the device
            ' list loaded by upb_load_Click.
            cls_talnotix.prs_FileFromGateway(cls_account, udg_result.ActiveRow.Cells("id").Value.ToString, udg_result.ActiveRow.Cells("deviceid").Value.ToString, udg_result.ActiveRow.Cells("filename").Value.ToString, arr_cls_devices, False)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub UltraButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraButton4.Click
        Dim cls_Winsped As New GallaFen.Winsped.cls_Winsped(cls_account, Nothing, Nothing)
        With cls_Winsped.cls_EMU
            ' Both directories are set under the support directory only when dir_to_emu is empty;
            ' otherwise the existing dir_to_gps is used as it stands for the file path below.
            If .dir_to_emu = vbNullString Then
                .dir_to_emu = IO.Path.Combine(My.Settings.TestcenterDirSupport, "In")      'Verzeichnis, wohin die MGR-Datei geschrieben werden soll
                .dir_to_gps = IO.Path.Combine(My.Settings.TestcenterDirSupport, "Out")
            End If
        End With
        ' The same file path is used for the FileInfo here and for prs_read on the next line.
        Dim fi_winsepd As New IO.FileInfo(IO.Path.Combine(cls_Winsped.cls_EMU.dir_to_gps, "OUT_20220920114655.TXT"))
        cls_Winsped.prs_read(IO.Path.Combine(cls_Winsped.cls_EMU.dir_to_gps, "OUT_20220920114655.TXT"))

        ' Index 0 and the file read above are passed on to the device message.
        Dim result As Boolean = cls_Winsped.prf_message_to_device(0, fi_winsepd)
    End Sub

    Private Sub frm_TALNOTIX_Testcenter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub BtnJobGetstatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnJobGetstatus.Click
        Try
            'Hier wird die jobid aus dem Schnitstellensystem abgerufen/herausgesucht und als Objektvariable an die Klasse weitergegebn. 

            Dim cls_Send_Job_list As New Send
            Dim strResonse As String

            'Hier wird festgelegt, welche Liste abgefragt werden soll.
            With cls_Send_Job_list
                'Modul, Actionen und Werte werden festgelegt.
                .module = "job"
                .action = "list"

                'Hier werden noch die notwendigen Authentifizierungsdaten übergeben.
                .user = cls_account.account
                .pwd = cls_account.key
                .nozlib = cls_account.zip


                'Hier kann die Anzahl der Datensätze angegeben werden
                .count = "100"

                'Hier kann die ID des Fahrzeuges angegeben werden (optional)
                .deviceid = "102186"
            End With

            ' The response is plain text read as entries separated by ";", each of them
            ' "key:=value".
            strResonse = pusf_send(cls_account.url_www, cls_Send_Job_list)
            ' Example: "jobid:=4711;state:=1" gives two entries, and the first splits into "jobid"
            ' and "4711", so jobid becomes 4711.
            Dim str_array_barr_buf() As String = strResonse.Split(";")
            Dim str_barr_command() As String = Nothing

            Dim i As Integer

            'In der Schleife wird die Anzahl der Rückgabezeilen abgearbeitet.
            If Not str_array_barr_buf Is Nothing Then
                For i = 0 To str_array_barr_buf.Count - 1

                    str_barr_command = Split(str_array_barr_buf(i), ":=")

                    If Not str_barr_command Is Nothing Then

                        'Sollte das Ergebniss das Wort "jobid: enthalten, wird in der Spalte darunter die Auftragsnummer übergeben."
                        If str_barr_command(0).Contains("jobid") Then
                            cls_Send_Job_list.jobid = str_barr_command(1)


                            Dim cls_Emu As New Emulation
                            Dim cls_JSON_Return As New JsonGpsReturnClass.JSON_Return
                            ' Requests the order state "new" for this job id, with the account's
                            ' debug directory.
                            cls_JSON_Return = pusf_get_orderstate("new", cls_account, cls_Emu, cls_account.dir_debug, cls_Send_Job_list.jobid)
                            For Each cls_statuschanges As JsonGpsReturnClass.JSON_Return.cls_statuschanges In cls_JSON_Return.statuschanges
                                ' Status changes without attached data are skipped.
                                If cls_statuschanges.extensions.data = vbNullString Then Continue For
                                Dim data_buf As Byte()
                                ' Data that is not valid Base64 throws here, and the outer catch
                                ' ends all further processing.
                                data_buf = System.Convert.FromBase64String(cls_statuschanges.extensions.data)

                                Dim File_Name_Buf As String

                                ' Builds the name from the temp directory, "Anhang", a time
                                ' string, "_", the job id and ".jpg". If that file exists, it
                                ' waits one second and builds the name again, which only gives a
                                ' new name once the time part has changed; the loop ends at the
                                ' first free name.
                                Do
                                    File_Name_Buf = IO.Path.Combine(My.Settings.TestcenterDirTmp, "Anhang") & GetDateTimeLongAsStringWithoutCharacter(DateOrTime.OnlyTime) & "_" & cls_Send_Job_list.jobid & ".jpg"
                                    If System.IO.File.Exists(File_Name_Buf) Then
                                        System.Threading.Thread.Sleep(1000)
                                        Continue Do
                                    Else
                                        Exit Do
                                    End If
                                Loop
                                System.IO.File.WriteAllBytes(File_Name_Buf, data_buf)
                            Next
                        End If
                    End If
                Next
                ' jobid is still Nothing when no entry matched, and Nothing compares equal to
                ' vbNullString, so this exception is raised and its text is shown by the catch.
                If cls_Send_Job_list.jobid = vbNullString Then
                    Throw New Exception("Get_JobID - Die Tour-ID wurde nicht gefunden.")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
