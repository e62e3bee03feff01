Imports System.Configuration.Install
Imports System.ServiceProcess
Imports GallaFen.GlobalFunctions

<System.ComponentModel.RunInstaller(True)> Public Class JaldeTra_ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Installer überschreibt Dispose, um die Liste der Komponenten zu bereinigen.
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

    'Für den Windows Installer erforderlich.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Installer erforderlich.
    'Hier können Änderungen vorgenommen werden. Verwenden Sie den Code-Editor nicht.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.Description = "TALNOTIX.Service.NET - Datenaustausch über DATAoverIP"
        Me.ServiceInstaller1.DisplayName = "TALNOTIX.Service.NET"
        Me.ServiceInstaller1.ServiceName = "TALNOTIX.Service.NET"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'JaldeTra_ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

    Friend WithEvents ServiceProcessInstaller1 As ServiceProcess.ServiceProcessInstaller
    ''' <summary>
    ''' ServiceInstaller1.ServiceName must stay equal to the ServiceName set in JaldeTra, or the
    ''' registered service cannot find this service.
    ''' </summary>
    Friend WithEvents ServiceInstaller1 As ServiceProcess.ServiceInstaller
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class JaldeTra
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Created together with the service object, before OnStart runs. WithEvents is needed so
    ''' taltabex_service_stop can handle its service_stop event. With the service's own name,
    ''' prs_service_stop also stops it through the service manager: under mono-service Me.Stop()
    ''' only runs OnStop and the process goes on.
    ''' </summary>
    WithEvents cls_taltabex As New GallaFen.TaltaBex("TALNOTIX.Service.NET")

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        Try
            cls_taltabex.pus_start()
        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.Service.NET - Fehler: " & ex.Message, EventLogEntryType.Error, "Application")
            ' The error is written to the Application log first, so the reason for the stop is
            ' recorded. Stop then runs OnStop, which adds the shutdown entry.
            Me.Stop()
        End Try

    End Sub

    ''' <summary>
    ''' The component raises service_stop to end the whole service, on whatever thread it raises it
    ''' from.
    ''' </summary>
    Public Sub taltabex_service_stop() Handles cls_taltabex.service_stop

        Me.Stop()

    End Sub

    Protected Overrides Sub OnStop()

        pusf_WriteToEventLog("TALNOTIX.Service.NET: Der Dienst wurde gestoppt.", EventLogEntryType.Information, "Application")

    End Sub

    'Der Dienst überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Der Haupteinstiegspunkt für den Prozess
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New JaldeTra()}

        ' Blocks until the service has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Wird vom Dienst-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ' HINWEIS: Die folgende Prozedur ist für den Dienst-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Dienst-Designer möglich.  
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'JaldeTra
        '
        Me.ServiceName = "TALNOTIX.Service.NET"

    End Sub

End Class
