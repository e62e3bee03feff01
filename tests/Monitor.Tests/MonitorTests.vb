' The jobs of the service monitor (007, TALNOTIX.ServiceMonitor.NET) and of the service controls,
' each run from mono-service. The tests share the config folder and run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MonitorTests

    ''' <summary>
    ''' The service executable name; Umgebung also uses it for the lock file name.
    ''' </summary>
    Const Dienst As String = "TALNOTIX.Service.NET"
    Const Monitor As String = "TALNOTIX.ServiceMonitor.NET"

    <Fact>
    Public Sub Start_liest_Account_und_Updater_und_meldet_den_Start()
        Using u As New Umgebung
            ' Account 1234 with the updater's restart flag set to "1".
            u.Konfiguration("1234", "1")
            u.Starte(Monitor)
            Assert.True(u.Warte("wurde gestartet."), u.Ereignisse())
            Dim e As String = u.Ereignisse()
            Assert.Contains("Der automatische Updater für den TALNOTIX.Service.NET wird gestartet.", e)
            ' EntryType 1 is EventLogEntryType.Error. The line feed stops the check from also
            ' matching a value such as 16.
            Assert.DoesNotContain("EntryType: 1" & vbLf, e)
        End Using
    End Sub

    <Fact>
    Public Sub Start_ohne_Accountdatei_meldet_den_Fehler()
        Using u As New Umgebung
            u.Konfiguration("1234", "1")
            ' Passing Nothing deletes the account file after Konfiguration has written it.
            u.Datei("TALNOTIX_account.xml", Nothing)
            u.Starte(Monitor)
            Assert.True(u.Warte("TALNOTIX_account.xml"), u.Ereignisse())
            ' Gives the monitor time to write any later entries before the test asserts that no
            ' start message came.
            Thread.Sleep(1000)
            Dim e As String = u.Ereignisse()
            Assert.Contains("EntryType: 1" & vbLf, e)
            Assert.DoesNotContain("gestartet.", e)
        End Using
    End Sub

    <Fact>
    Public Sub Neustart_um_1_Uhr_startet_den_Dienst_neu()
        Using u As New Umgebung
            ' With an emulation (1, CLogistic) its background threads run in the service process.
            u.Konfiguration("1234", "1", emulation:="1")
            ' The pid of the first service process, checked later to be gone.
            Dim alt As Integer = u.Starte(Dienst)
            Assert.True(u.Warte("Die Emulationsdienste wurden erfolgreich gestartet."), u.Ereignisse())
            ' The monitor's clock starts at 01:30, so the hourly check it runs sees hour 1.
            Dim m As Integer = u.Starte(Monitor, "01:30:00")
            Assert.True(u.Warte("wurde gestartet."), u.Ereignisse())
            ' Continue runs the hourly check at once.
            Umgebung.Signal(m, "USR1")
            Assert.True(u.Warte("wurde angehalten."), u.Ereignisse())
            Umgebung.Signal(m, "USR2")
            Assert.True(u.Warte("Der TALNOTIX.Service.NET wurde neu gestartet.", 60), u.Ereignisse())
            ' The emulation message must appear twice: once from the old process and once from the
            ' restarted one.
            Assert.True(u.Warte("Die Emulationsdienste wurden erfolgreich gestartet.", 30, 2), u.Ereignisse())
            Dim neu As Integer = u.Pid(Dienst)
            Assert.False(Umgebung.Lebt(alt))
            Assert.NotEqual(0, neu)
            Assert.NotEqual(alt, neu)
            ' Exactly one process names the lock file in its command line, so the restart left no
            ' second instance running.
            Assert.Equal({neu}, Umgebung.Prozesse(u.LockDatei(Dienst)))
            Assert.Contains("TALNOTIX.Service.NET: Der Dienst wurde gestoppt.", u.Ereignisse())
        End Using
    End Sub

    <Fact>
    Public Sub Kein_Neustart_ausserhalb_der_Stunde_1()
        Using u As New Umgebung
            u.Konfiguration("1234", "1")
            Dim s As Integer = u.Starte(Dienst)
            Assert.True(u.Warte("Die Emulationsdienste wurden erfolgreich gestartet."), u.Ereignisse())
            ' At 02:30 the check logs "Stunde: 2" and must leave the service alone.
            Dim m As Integer = u.Starte(Monitor, "02:30:00")
            Assert.True(u.Warte("wurde gestartet."), u.Ereignisse())
            Umgebung.Signal(m, "USR1")
            Assert.True(u.Warte("wurde angehalten."), u.Ereignisse())
            Umgebung.Signal(m, "USR2")
            Assert.True(u.Warte("Stunde: 2"), u.Ereignisse())
            ' Gives a wrongly started restart time to show before the pid is compared.
            Thread.Sleep(2000)
            Assert.Equal(s, u.Pid(Dienst))
            Assert.DoesNotContain("Der Dienst wurde gestoppt.", u.Ereignisse())
        End Using
    End Sub

    <Fact>
    Public Sub Anhalten_und_Fortsetzen_schreiben_ihre_Eintraege_und_pruefen_sofort()
        Using u As New Umgebung
            u.Konfiguration("1234", "0")
            Dim m As Integer = u.Starte(Monitor)
            Assert.True(u.Warte("wurde gestartet."), u.Ereignisse())
            Umgebung.Signal(m, "USR1")
            Assert.True(u.Warte("Der automatische Updater für den TALNOTIX.Service.NET wurde angehalten."), u.Ereignisse())
            Umgebung.Signal(m, "USR2")
            Assert.True(u.Warte("Der automatische Updater für den TALNOTIX.Service.NET wird fortgesetzt."), u.Ereignisse())
            ' The timer is re-armed with due time 0: the check runs at once, not after an hour.
            Assert.True(u.Warte("Der Timer wurde neu gestartet.", 10), u.Ereignisse())
            ' restart="0": no hour check.
            Assert.DoesNotContain("Stunde:", u.Ereignisse())
            ' TERM stops the monitor, and it logs that the updater was stopped.
            Umgebung.Signal(m, "TERM")
            Assert.True(u.Warte("Der automatische Updater für den TALNOTIX.Service.NET wurde gestoppt."), u.Ereignisse())
        End Using
    End Sub

    <Fact>
    Public Sub Dienst_stoppt_sich_bei_fehlerhaftem_Start()
        Using u As New Umgebung
            ' Account 0000 makes loading fail. The service must log this and end its own process.
            u.Konfiguration("0000", "0")
            Dim s As Integer = u.Starte(Dienst)
            Assert.True(u.Warte("Der Account konnte nicht erfolgreich geladen werden."), u.Ereignisse())
            Assert.True(Umgebung.WarteEnde(s), "Der Dienst läuft noch.")
            Assert.Contains("TALNOTIX.Service.NET: Der Dienst wurde gestoppt.", u.Ereignisse())
        End Using
    End Sub

    <Fact>
    Public Sub Dienst_stoppt_sich_bei_leerer_FMS_Statusliste()
        Using u As New Umgebung
            u.Konfiguration("1234", "0", emulation:="1")
            ' An empty FMS status file for the CLogistic emulation.
            u.Datei("TALNOTIX_EMU_CLogistic_FMSStatus.xml", "")
            Dim s As Integer = u.Starte(Dienst)
            Assert.True(u.Warte("Die FMS-Statusliste konnte nicht geladen werden. (CLogistic)"), u.Ereignisse())
            Assert.True(Umgebung.WarteEnde(s), "Der Dienst läuft noch.")
        End Using
    End Sub

    <Fact>
    Public Sub TaltaBex_mit_beiden_Diensten_stoppt_beide_bei_fehlerhaftem_Start()
        Using u As New Umgebung
            u.Konfiguration("1234", "0")
            Dim s As Integer = u.Starte(Dienst)
            Assert.True(u.Warte("Die Emulationsdienste wurden erfolgreich gestartet."), u.Ereignisse())
            Dim m As Integer = u.Starte(Monitor)
            Assert.True(u.Warte("wurde gestartet."), u.Ereignisse())
            ' echt writes the failing account into the real folder, which this test process reads,
            ' not the mounted copy the running services see.
            u.Konfiguration("0000", "0", echt:=True)
            Dim alt As String = Environment.GetEnvironmentVariable("TALNOTIX_LOCKDIR")
            ' TaltaBex reads the lock folder from this variable. It is restored in Finally so
            ' later tests see the old value.
            Environment.SetEnvironmentVariable("TALNOTIX_LOCKDIR", u.LockDir)
            Try
                Dim t As New GallaFen.TaltaBex(Dienst, Monitor)
                t.pus_start()
            Finally
                Environment.SetEnvironmentVariable("TALNOTIX_LOCKDIR", alt)
            End Try
            ' Both processes started above must end within five seconds of pus_start.
            Assert.True(Umgebung.WarteEnde(s, 5), "TALNOTIX.Service.NET läuft noch.")
            Assert.True(Umgebung.WarteEnde(m, 5), "TALNOTIX.ServiceMonitor.NET läuft noch.")
            Assert.True(u.Warte("TALNOTIX.ServiceMonitor.NET: Der automatische Updater für den TALNOTIX.Service.NET wurde gestoppt."), u.Ereignisse())
        End Using
    End Sub

End Class
