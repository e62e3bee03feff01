<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TALNOTIX_Testcenter
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.udg_result = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.BtnJobGetstatus = New Infragistics.Win.Misc.UltraButton()
        Me.ul_get_filelist = New Infragistics.Win.Misc.UltraLabel()
        Me.Winsped = New Infragistics.Win.Misc.UltraLabel()
        Me.upb_execute = New Infragistics.Win.Misc.UltraButton()
        Me.UltraButton4 = New Infragistics.Win.Misc.UltraButton()
        Me.upb_set_read = New Infragistics.Win.Misc.UltraButton()
        Me.upb_download_selected = New Infragistics.Win.Misc.UltraButton()
        Me.upb_set_unread = New Infragistics.Win.Misc.UltraButton()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraButton1 = New Infragistics.Win.Misc.UltraButton()
        Me.BtnFahrerzeitkonto = New Infragistics.Win.Misc.UltraButton()
        Me.ul_Koordianten = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_timesheet = New Infragistics.Win.Misc.UltraLabel()
        Me.upb_TachoPlusExecute = New Infragistics.Win.Misc.UltraButton()
        Me.UltraButton3 = New Infragistics.Win.Misc.UltraButton()
        Me.ul_TachoPlus = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_indi = New Infragistics.Win.Misc.UltraLabel()
        Me.upb_PTV = New Infragistics.Win.Misc.UltraButton()
        Me.UltraButton2 = New Infragistics.Win.Misc.UltraButton()
        Me.ul_PTV = New Infragistics.Win.Misc.UltraLabel()
        Me.usp_result = New Infragistics.Win.Misc.UltraSplitter()
        Me.UltraSplitter1 = New Infragistics.Win.Misc.UltraSplitter()
        Me.udg_device = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.upa_account = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_load = New Infragistics.Win.Misc.UltraButton()
        Me.ute_password = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ul_password = New Infragistics.Win.Misc.UltraLabel()
        Me.ul_account = New Infragistics.Win.Misc.UltraLabel()
        Me.ute_account = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.upa_bottom = New Infragistics.Win.Misc.UltraPanel()
        Me.upb_close = New Infragistics.Win.Misc.UltraButton()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.utc_form = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.udg_result, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        CType(Me.udg_device, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_account.ClientArea.SuspendLayout()
        Me.upa_account.SuspendLayout()
        CType(Me.ute_password, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ute_account, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upa_bottom.ClientArea.SuspendLayout()
        Me.upa_bottom.SuspendLayout()
        CType(Me.utc_form, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.utc_form.SuspendLayout()
        Me.UltraTabSharedControlsPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.udg_result)
        Me.UltraTabPageControl1.Controls.Add(Me.UltraPanel1)
        Me.UltraTabPageControl1.Controls.Add(Me.usp_result)
        Me.UltraTabPageControl1.Controls.Add(Me.UltraSplitter1)
        Me.UltraTabPageControl1.Controls.Add(Me.udg_device)
        Me.UltraTabPageControl1.Controls.Add(Me.upa_account)
        Me.UltraTabPageControl1.Controls.Add(Me.upa_bottom)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(1064, 604)
        '
        'udg_result
        '
        Me.udg_result.DisplayLayout.Override.WrapHeaderText = Infragistics.Win.DefaultableBoolean.[False]
        Me.udg_result.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_result.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udg_result.Location = New System.Drawing.Point(327, 33)
        Me.udg_result.Name = "udg_result"
        Me.udg_result.Size = New System.Drawing.Size(387, 538)
        Me.udg_result.TabIndex = 6
        Me.udg_result.Text = "Result"
        '
        'UltraPanel1
        '
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraLabel2)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.BtnJobGetstatus)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_get_filelist)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.Winsped)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_execute)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraButton4)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_set_read)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_download_selected)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_set_unread)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraButton1)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.BtnFahrerzeitkonto)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_Koordianten)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_timesheet)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_TachoPlusExecute)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraButton3)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_TachoPlus)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_indi)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.upb_PTV)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraButton2)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.ul_PTV)
        Me.UltraPanel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.UltraPanel1.Location = New System.Drawing.Point(0, 33)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(327, 538)
        Me.UltraPanel1.TabIndex = 27
        '
        'UltraLabel2
        '
        Appearance14.TextHAlignAsString = "Right"
        Appearance14.TextVAlignAsString = "Middle"
        Me.UltraLabel2.Appearance = Appearance14
        Me.UltraLabel2.Location = New System.Drawing.Point(18, 409)
        Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(100, 21)
        Me.UltraLabel2.TabIndex = 28
        Me.UltraLabel2.Text = "Winsped:"
        '
        'BtnJobGetstatus
        '
        Me.BtnJobGetstatus.Location = New System.Drawing.Point(122, 407)
        Me.BtnJobGetstatus.Name = "BtnJobGetstatus"
        Me.BtnJobGetstatus.Size = New System.Drawing.Size(111, 23)
        Me.BtnJobGetstatus.TabIndex = 27
        Me.BtnJobGetstatus.Text = "Job Getstatus"
        '
        'ul_get_filelist
        '
        Appearance22.TextHAlignAsString = "Right"
        Appearance22.TextVAlignAsString = "Middle"
        Me.ul_get_filelist.Appearance = Appearance22
        Me.ul_get_filelist.Location = New System.Drawing.Point(18, 19)
        Me.ul_get_filelist.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_get_filelist.Name = "ul_get_filelist"
        Me.ul_get_filelist.Size = New System.Drawing.Size(100, 21)
        Me.ul_get_filelist.TabIndex = 9
        Me.ul_get_filelist.Text = "Dateiliste abrufen:"
        '
        'Winsped
        '
        Appearance21.TextHAlignAsString = "Right"
        Appearance21.TextVAlignAsString = "Middle"
        Me.Winsped.Appearance = Appearance21
        Me.Winsped.Location = New System.Drawing.Point(18, 329)
        Me.Winsped.Margin = New System.Windows.Forms.Padding(1)
        Me.Winsped.Name = "Winsped"
        Me.Winsped.Size = New System.Drawing.Size(100, 21)
        Me.Winsped.TabIndex = 26
        Me.Winsped.Text = "Winsped:"
        '
        'upb_execute
        '
        Me.upb_execute.Location = New System.Drawing.Point(122, 17)
        Me.upb_execute.Name = "upb_execute"
        Me.upb_execute.Size = New System.Drawing.Size(75, 23)
        Me.upb_execute.TabIndex = 7
        Me.upb_execute.Text = "Ausführen"
        '
        'UltraButton4
        '
        Me.UltraButton4.Location = New System.Drawing.Point(122, 327)
        Me.UltraButton4.Name = "UltraButton4"
        Me.UltraButton4.Size = New System.Drawing.Size(75, 23)
        Me.UltraButton4.TabIndex = 25
        Me.UltraButton4.Text = "Ausführen"
        '
        'upb_set_read
        '
        Me.upb_set_read.Location = New System.Drawing.Point(122, 64)
        Me.upb_set_read.Name = "upb_set_read"
        Me.upb_set_read.Size = New System.Drawing.Size(159, 23)
        Me.upb_set_read.TabIndex = 10
        Me.upb_set_read.Text = "DS als gelesen markieren"
        '
        'upb_download_selected
        '
        Me.upb_download_selected.Location = New System.Drawing.Point(122, 122)
        Me.upb_download_selected.Name = "upb_download_selected"
        Me.upb_download_selected.Size = New System.Drawing.Size(159, 23)
        Me.upb_download_selected.TabIndex = 24
        Me.upb_download_selected.Text = "Sel. Datei laden"
        '
        'upb_set_unread
        '
        Me.upb_set_unread.Location = New System.Drawing.Point(122, 93)
        Me.upb_set_unread.Name = "upb_set_unread"
        Me.upb_set_unread.Size = New System.Drawing.Size(159, 23)
        Me.upb_set_unread.TabIndex = 11
        Me.upb_set_unread.Text = "DS als ungelesen markieren"
        '
        'UltraLabel1
        '
        Appearance20.TextHAlignAsString = "Right"
        Appearance20.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance20
        Me.UltraLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.UltraLabel1.Location = New System.Drawing.Point(18, 184)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(100, 21)
        Me.UltraLabel1.TabIndex = 23
        Me.UltraLabel1.Text = "C_log. Fahrerzeitkonto"
        '
        'UltraButton1
        '
        Me.UltraButton1.Location = New System.Drawing.Point(122, 153)
        Me.UltraButton1.Name = "UltraButton1"
        Me.UltraButton1.Size = New System.Drawing.Size(75, 23)
        Me.UltraButton1.TabIndex = 12
        Me.UltraButton1.Text = "Ausführen"
        '
        'BtnFahrerzeitkonto
        '
        Me.BtnFahrerzeitkonto.Location = New System.Drawing.Point(122, 182)
        Me.BtnFahrerzeitkonto.Name = "BtnFahrerzeitkonto"
        Me.BtnFahrerzeitkonto.Size = New System.Drawing.Size(75, 23)
        Me.BtnFahrerzeitkonto.TabIndex = 22
        Me.BtnFahrerzeitkonto.Text = "Ausführen"
        '
        'ul_Koordianten
        '
        Appearance19.TextHAlignAsString = "Right"
        Appearance19.TextVAlignAsString = "Middle"
        Me.ul_Koordianten.Appearance = Appearance19
        Me.ul_Koordianten.Location = New System.Drawing.Point(18, 155)
        Me.ul_Koordianten.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_Koordianten.Name = "ul_Koordianten"
        Me.ul_Koordianten.Size = New System.Drawing.Size(100, 21)
        Me.ul_Koordianten.TabIndex = 13
        Me.ul_Koordianten.Text = "Koordinaten abrufen:"
        '
        'ul_timesheet
        '
        Appearance18.TextHAlignAsString = "Right"
        Appearance18.TextVAlignAsString = "Middle"
        Me.ul_timesheet.Appearance = Appearance18
        Me.ul_timesheet.Location = New System.Drawing.Point(18, 300)
        Me.ul_timesheet.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_timesheet.Name = "ul_timesheet"
        Me.ul_timesheet.Size = New System.Drawing.Size(100, 21)
        Me.ul_timesheet.TabIndex = 21
        Me.ul_timesheet.Text = "Zeiten:"
        '
        'upb_TachoPlusExecute
        '
        Me.upb_TachoPlusExecute.Location = New System.Drawing.Point(122, 211)
        Me.upb_TachoPlusExecute.Name = "upb_TachoPlusExecute"
        Me.upb_TachoPlusExecute.Size = New System.Drawing.Size(75, 23)
        Me.upb_TachoPlusExecute.TabIndex = 14
        Me.upb_TachoPlusExecute.Text = "Ausführen"
        '
        'UltraButton3
        '
        Me.UltraButton3.Location = New System.Drawing.Point(122, 298)
        Me.UltraButton3.Name = "UltraButton3"
        Me.UltraButton3.Size = New System.Drawing.Size(75, 23)
        Me.UltraButton3.TabIndex = 20
        Me.UltraButton3.Text = "Ausführen"
        '
        'ul_TachoPlus
        '
        Appearance16.TextHAlignAsString = "Right"
        Appearance16.TextVAlignAsString = "Middle"
        Me.ul_TachoPlus.Appearance = Appearance16
        Me.ul_TachoPlus.Location = New System.Drawing.Point(18, 213)
        Me.ul_TachoPlus.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_TachoPlus.Name = "ul_TachoPlus"
        Me.ul_TachoPlus.Size = New System.Drawing.Size(100, 21)
        Me.ul_TachoPlus.TabIndex = 15
        Me.ul_TachoPlus.Text = "TachoPlus:"
        '
        'ul_indi
        '
        Appearance13.TextHAlignAsString = "Right"
        Appearance13.TextVAlignAsString = "Middle"
        Me.ul_indi.Appearance = Appearance13
        Me.ul_indi.Location = New System.Drawing.Point(18, 271)
        Me.ul_indi.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_indi.Name = "ul_indi"
        Me.ul_indi.Size = New System.Drawing.Size(100, 21)
        Me.ul_indi.TabIndex = 19
        Me.ul_indi.Text = "Geo Koord.:"
        '
        'upb_PTV
        '
        Me.upb_PTV.Location = New System.Drawing.Point(122, 240)
        Me.upb_PTV.Name = "upb_PTV"
        Me.upb_PTV.Size = New System.Drawing.Size(75, 23)
        Me.upb_PTV.TabIndex = 16
        Me.upb_PTV.Text = "Ausführen"
        '
        'UltraButton2
        '
        Me.UltraButton2.Location = New System.Drawing.Point(122, 269)
        Me.UltraButton2.Name = "UltraButton2"
        Me.UltraButton2.Size = New System.Drawing.Size(75, 23)
        Me.UltraButton2.TabIndex = 18
        Me.UltraButton2.Text = "Ausführen"
        '
        'ul_PTV
        '
        Appearance12.TextHAlignAsString = "Right"
        Appearance12.TextVAlignAsString = "Middle"
        Me.ul_PTV.Appearance = Appearance12
        Me.ul_PTV.Location = New System.Drawing.Point(18, 242)
        Me.ul_PTV.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_PTV.Name = "ul_PTV"
        Me.ul_PTV.Size = New System.Drawing.Size(100, 21)
        Me.ul_PTV.TabIndex = 17
        Me.ul_PTV.Text = "PTV:"
        '
        'usp_result
        '
        Me.usp_result.BackColor = System.Drawing.SystemColors.Control
        Me.usp_result.CollapseUIType = Infragistics.Win.Misc.CollapseUIType.None
        Me.usp_result.Dock = System.Windows.Forms.DockStyle.Right
        Me.usp_result.Location = New System.Drawing.Point(714, 33)
        Me.usp_result.Name = "usp_result"
        Me.usp_result.RestoreExtent = 272
        Me.usp_result.Size = New System.Drawing.Size(2, 538)
        Me.usp_result.TabIndex = 8
        '
        'UltraSplitter1
        '
        Me.UltraSplitter1.BackColor = System.Drawing.SystemColors.Control
        Me.UltraSplitter1.CollapseUIType = Infragistics.Win.Misc.CollapseUIType.None
        Me.UltraSplitter1.Dock = System.Windows.Forms.DockStyle.Right
        Me.UltraSplitter1.Location = New System.Drawing.Point(716, 33)
        Me.UltraSplitter1.Name = "UltraSplitter1"
        Me.UltraSplitter1.RestoreExtent = 272
        Me.UltraSplitter1.Size = New System.Drawing.Size(2, 538)
        Me.UltraSplitter1.TabIndex = 5
        '
        'udg_device
        '
        Me.udg_device.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.udg_device.Dock = System.Windows.Forms.DockStyle.Right
        Me.udg_device.Location = New System.Drawing.Point(718, 33)
        Me.udg_device.Margin = New System.Windows.Forms.Padding(1)
        Me.udg_device.Name = "udg_device"
        Me.udg_device.Size = New System.Drawing.Size(346, 538)
        Me.udg_device.TabIndex = 4
        Me.udg_device.Text = "Devices"
        '
        'upa_account
        '
        '
        'upa_account.ClientArea
        '
        Me.upa_account.ClientArea.Controls.Add(Me.upb_load)
        Me.upa_account.ClientArea.Controls.Add(Me.ute_password)
        Me.upa_account.ClientArea.Controls.Add(Me.ul_password)
        Me.upa_account.ClientArea.Controls.Add(Me.ul_account)
        Me.upa_account.ClientArea.Controls.Add(Me.ute_account)
        Me.upa_account.Dock = System.Windows.Forms.DockStyle.Top
        Me.upa_account.Location = New System.Drawing.Point(0, 0)
        Me.upa_account.Name = "upa_account"
        Me.upa_account.Size = New System.Drawing.Size(1064, 33)
        Me.upa_account.TabIndex = 3
        '
        'upb_load
        '
        Me.upb_load.Location = New System.Drawing.Point(495, 0)
        Me.upb_load.Name = "upb_load"
        Me.upb_load.Size = New System.Drawing.Size(75, 33)
        Me.upb_load.TabIndex = 4
        Me.upb_load.Text = "Laden"
        '
        'ute_password
        '
        Me.ute_password.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.System
        Me.ute_password.Location = New System.Drawing.Point(315, 6)
        Me.ute_password.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_password.Name = "ute_password"
        Me.ute_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ute_password.Size = New System.Drawing.Size(100, 21)
        Me.ute_password.TabIndex = 3
        '
        'ul_password
        '
        Appearance17.TextHAlignAsString = "Right"
        Appearance17.TextVAlignAsString = "Middle"
        Me.ul_password.Appearance = Appearance17
        Me.ul_password.Location = New System.Drawing.Point(213, 6)
        Me.ul_password.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_password.Name = "ul_password"
        Me.ul_password.Size = New System.Drawing.Size(100, 21)
        Me.ul_password.TabIndex = 2
        Me.ul_password.Text = "Password:"
        '
        'ul_account
        '
        Appearance15.TextHAlignAsString = "Right"
        Appearance15.TextVAlignAsString = "Middle"
        Me.ul_account.Appearance = Appearance15
        Me.ul_account.Location = New System.Drawing.Point(9, 6)
        Me.ul_account.Margin = New System.Windows.Forms.Padding(1)
        Me.ul_account.Name = "ul_account"
        Me.ul_account.Size = New System.Drawing.Size(100, 21)
        Me.ul_account.TabIndex = 1
        Me.ul_account.Text = "Account:"
        '
        'ute_account
        '
        Me.ute_account.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.System
        Me.ute_account.Location = New System.Drawing.Point(111, 6)
        Me.ute_account.Margin = New System.Windows.Forms.Padding(1)
        Me.ute_account.Name = "ute_account"
        Me.ute_account.Size = New System.Drawing.Size(100, 21)
        Me.ute_account.TabIndex = 0
        '
        'upa_bottom
        '
        '
        'upa_bottom.ClientArea
        '
        Me.upa_bottom.ClientArea.Controls.Add(Me.upb_close)
        Me.upa_bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.upa_bottom.Location = New System.Drawing.Point(0, 571)
        Me.upa_bottom.Name = "upa_bottom"
        Me.upa_bottom.Size = New System.Drawing.Size(1064, 33)
        Me.upa_bottom.TabIndex = 1
        '
        'upb_close
        '
        Me.upb_close.Dock = System.Windows.Forms.DockStyle.Left
        Me.upb_close.Location = New System.Drawing.Point(0, 0)
        Me.upb_close.Name = "upb_close"
        Me.upb_close.Size = New System.Drawing.Size(75, 33)
        Me.upb_close.TabIndex = 0
        Me.upb_close.Text = "Schließen"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(1064, 604)
        '
        'utc_form
        '
        Me.utc_form.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.utc_form.Controls.Add(Me.UltraTabPageControl1)
        Me.utc_form.Controls.Add(Me.UltraTabPageControl2)
        Me.utc_form.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utc_form.Location = New System.Drawing.Point(0, 0)
        Me.utc_form.Name = "utc_form"
        Me.utc_form.SharedControls.AddRange(New System.Windows.Forms.Control() {Me.UltraSplitter1, Me.udg_device, Me.upa_account, Me.upa_bottom})
        Me.utc_form.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.utc_form.Size = New System.Drawing.Size(1068, 630)
        Me.utc_form.TabIndex = 2
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "High Level Driver (TALNOTIX)"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "Anzeige"
        Me.utc_form.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Controls.Add(Me.UltraSplitter1)
        Me.UltraTabSharedControlsPage1.Controls.Add(Me.udg_device)
        Me.UltraTabSharedControlsPage1.Controls.Add(Me.upa_account)
        Me.UltraTabSharedControlsPage1.Controls.Add(Me.upa_bottom)
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(1064, 604)
        '
        'frm_TALNOTIX_Testcenter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1068, 630)
        Me.ControlBox = False
        Me.Controls.Add(Me.utc_form)
        Me.Name = "frm_TALNOTIX_Testcenter"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "TALNOTIX Testcenter"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.UltraTabPageControl1.ResumeLayout(False)
        CType(Me.udg_result, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ResumeLayout(False)
        CType(Me.udg_device, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_account.ClientArea.ResumeLayout(False)
        Me.upa_account.ClientArea.PerformLayout()
        Me.upa_account.ResumeLayout(False)
        CType(Me.ute_password, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ute_account, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upa_bottom.ClientArea.ResumeLayout(False)
        Me.upa_bottom.ResumeLayout(False)
        CType(Me.utc_form, System.ComponentModel.ISupportInitialize).EndInit()
        Me.utc_form.ResumeLayout(False)
        Me.UltraTabSharedControlsPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents upb_close As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upa_bottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents utc_form As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraSplitter1 As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents udg_device As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents upa_account As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents ute_password As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ul_password As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ul_account As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ute_account As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents upb_load As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_execute As Infragistics.Win.Misc.UltraButton
    Friend WithEvents udg_result As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents usp_result As Infragistics.Win.Misc.UltraSplitter
    Friend WithEvents upb_set_unread As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_set_read As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ul_get_filelist As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ul_Koordianten As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraButton1 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ul_TachoPlus As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upb_TachoPlusExecute As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ul_PTV As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upb_PTV As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ul_indi As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraButton2 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ul_timesheet As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraButton3 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnFahrerzeitkonto As Infragistics.Win.Misc.UltraButton
    Friend WithEvents upb_download_selected As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Winsped As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraButton4 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnJobGetstatus As Infragistics.Win.Misc.UltraButton
End Class
