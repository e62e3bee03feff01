' Runs as a Windows service that restarts a second service, TALNOTIX.Service.NET, during the 1
' a.m. hour. OnStart reads the account and updater settings from XML files under the common
' application data folder into cls_GPS. If an account was loaded, it starts a timer that calls
' KeepAliveTimerHandler every hour. Each tick goes through ps_Restart, which stops and restarts
' the monitored service through the shared ServiceController only when the updater's restart flag
' is "1" and the local hour is 1. OnContinue recreates the timer so it ticks at once, while the
' other lifecycle handlers only write to the Application event log.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading

Imports GallaFen.GlobalFunctions
Imports System.Diagnostics

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class BrabeRa
    Inherits System.ServiceProcess.ServiceBase

    Dim sc As New ServiceController("TALNOTIX.Service.NET")
    ''' <summary>
    ''' Holds the account and updater settings that OnStart loads; ps_Restart reads the restart flag
    ''' from its TALNOTIXUpdater on every tick.
    ''' </summary>
    Dim cls_GPS As New GallaFen.TaltaBex

    Dim dir_config As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")

    ''' <summary>
    ''' KeepAliveDelegate is set once in OnStart and reused by OnContinue. KeepAliveTimer keeps the
    ''' active System.Threading.Timer referenced, because an unreferenced timer can be
    ''' garbage-collected and stop ticking.
    ''' </summary>
    Dim KeepAliveDelegate As TimerCallback
    Dim KeepAliveTimer As Timer

    Dim _path As String

    Friend _path_xml As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")
    Friend _path_config As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET\config")

    ' check service manager
    Private Sub KeepAliveTimerHandler(state As Object)
        pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: Der Timer wurde neu gestartet.", EventLogEntryType.Information, "Application")
        ps_Restart()
    End Sub

    Private Sub ps_Restart()

        Try
            ' Any restart value other than "1" leaves the service alone. If TALNOTIXUpdater is
            ' Nothing, the resulting exception is logged by the catch.
            If cls_GPS.TALNOTIXUpdater.restart = "1" Then
                pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & "Stunde: " & Hour(Now).ToString, EventLogEntryType.Information, "Application")
                ' Hour(Now) is local time from 0 to 23. With a 60-minute period, normally one tick
                ' falls in the 01:00–01:59 window each day; for example, a start at 14:20 gives
                ' ticks at 15:20 and so on, and the restart happens at the 01:20 tick.
                If Hour(Now) = 1 Then
                    ' The controller is reused across ticks and caches Status until Refresh is
                    ' called, so this read reflects the current state.
                    sc.Refresh()
                    ' Stop is skipped for a service that is already stopped, and the code goes
                    ' straight to the wait and Start.
                    If Not sc.Status = ServiceControllerStatus.Stopped Then
                        sc.Stop()
                    End If
                    ' Stop only sends the request, so Start is called only once the service has
                    ' reached Stopped. If it has not within a minute, WaitForStatus throws and the
                    ' catch below logs the message.
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromMinutes(1))
                    sc.Start()
                    pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: Der TALNOTIX.Service.NET wurde neu gestartet.", EventLogEntryType.Information, "Application")

                End If
            End If
        Catch ex As Exception
            ' A failed stop, wait or start is only logged, and the next tick falls outside hour 1,
            ' so the restart is not tried again until the next day.
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        Try
            KeepAliveDelegate = AddressOf KeepAliveTimerHandler

            _path = Directory.GetCurrentDirectory()

            ' The current object is passed along with each file path, and the returned object
            ' replaces the field.
            cls_GPS.User = pusf_default_Deserialisieren(Of GallaFen.Account)(System.IO.Path.Combine(dir_config, "TALNOTIX_account.xml"), cls_GPS.User)
            ' dir_config is set after deserialization, so it comes from this class and not from
            ' the XML file.
            cls_GPS.User.dir_config = dir_config
            cls_GPS.TALNOTIXUpdater = pusf_default_Deserialisieren(Of GallaFen.Updater)(System.IO.Path.Combine(dir_config, "TALNOTIX_updater.xml"), cls_GPS.TALNOTIXUpdater)

            pusf_WriteToEventLog(
                      "TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wird gestartet.", EventLogEntryType.Information, "Application")

            ' Without a loaded account no timer is created here, and no restarts happen unless
            ' OnContinue later creates one.
            If Not cls_GPS.User Is Nothing Then
                ' Due time and period are both 3,600,000 ms (one hour), so the first check runs an
                ' hour after start.
                KeepAliveTimer = New Timer(KeepAliveDelegate, Nothing, 3600000, 3600000)
            End If

            pusf_WriteToEventLog(
                      "TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wurde gestartet.", EventLogEntryType.Information, "Application")

        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try

    End Sub

    Protected Overrides Sub OnStop()

        Try
                pusf_WriteToEventLog(
"TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wurde gestoppt.", EventLogEntryType.Information, "Application")
        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try
    End Sub
    ''' <summary>
    ''' Pausing only logs; the timer keeps ticking, and ps_Restart still runs while the service is
    ''' paused.
    ''' </summary>
    Protected Overrides Sub OnPause()

        MyBase.OnPause()

        Try
                pusf_WriteToEventLog(
"TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wurde angehalten.", EventLogEntryType.Warning, "Application")

        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try
    End Sub

    Protected Overrides Sub OnContinue()

        MyBase.OnContinue()

        Try
            ' Disposes the timer from OnStart or an earlier continue, so only one timer calls the
            ' handler.
            If KeepAliveTimer IsNot Nothing Then
                KeepAliveTimer.Dispose()
            End If
            ' A due time of 0 runs a check immediately and then hourly from the continue time; for
            ' example, a continue at 09:05 gives ticks at 09:05, 10:05 and so on, up to 01:05.
            KeepAliveTimer = New Timer(KeepAliveDelegate, Nothing, 0, 3600000)

            pusf_WriteToEventLog(
"TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wird fortgesetzt.", EventLogEntryType.Warning, "Application")
        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try
    End Sub


    Protected Overrides Sub OnShutdown()

        MyBase.OnShutdown()

        Try
                pusf_WriteToEventLog(
"TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wurde deaktiviert.", EventLogEntryType.Warning, "Application")
        Catch ex As Exception
            pusf_WriteToEventLog("TALNOTIX.ServiceMonitor.NET: " & ex.Message, EventLogEntryType.Error, "Application")
        End Try

    End Sub

    ''' <summary>
    ''' InitializeComponent sets CanPauseAndContinue, which is what lets the service control manager
    ''' call OnPause and OnContinue.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Designer components are disposed only when Disposing is True, and the base class is disposed
    ''' in Finally, so that step runs even if the first throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Overloads Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    ' Die Haupteinstiegsstelle des Prozesses
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Shared Sub Main()
        ' ServiceBase.Run hands the single instance to the service control manager and blocks
        ' until the service stops.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Es können mehr als ein NT-Dienst im gleichen Prozess ausgeführt werden. Um
        ' dies hinzuzufügen, wechseln Sie den Code, so dass
        ' ein zusätzliches NT-Dienstobjekt erzeugt wird
        ' und zum Array ServicesToRun hinzugefügt wird

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New BrabeRa}


        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Erforderlich durch Designer
    Private components As System.ComponentModel.IContainer

    ' HINWEIS: Die folgende Prozedur ist für den Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Komponentendesigner möglich.
    ' Bearbeiten Sie die Prozedur nicht über den Code-Editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        '
        'Service1
        '
        Me.ServiceName = "Service1"
        Me.CanPauseAndContinue = True

    End Sub

End Class
