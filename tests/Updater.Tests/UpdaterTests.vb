<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Die Aufgaben des manuellen Updaters (006, frm_TALNOTIX_Update_manuell), jede vom Programmstart an.</summary>
Public Class UpdaterTests

    ''' <summary>
    ''' Umgebung writes client version 1.0 into the updater XML and gives the version service 2.0;
    ''' Start returns once the main window exists.
    ''' </summary>
    <Fact>
    Public Sub Laden_fragt_den_Versionsdienst_und_zeigt_ein_Update_an()
        Using u As New Umgebung("2.0", "1.0")
            u.Start()
            ' Mono names controls after their text, so the status label is found as a window of
            ' that exact name.
            u.WarteAuf("Es ist ein Update vorhanden.")
        End Using
    End Sub

    <Fact>
    Public Sub Laden_mit_der_Version_des_Servers_zeigt_das_System_als_aktuell()
        Using u As New Umgebung("2.0", "2.0")
            u.Start()
            u.WarteAuf("Das System ist aktuell.")
        End Using
    End Sub

    <Fact>
    Public Sub Updaten_stoppt_die_Dienste_laedt_die_Version_und_startet_ServiceCopy()
        Using u As New Umgebung("2.0", "1.0")
            ' The constructor created ftp/2.0, the folder pyftpdlib serves for server version 2.0.
            u.Sh("printf 'Inhalt A' > ftp/2.0/A.txt && printf 'Inhalt B' > ftp/2.0/B.dll")
            ' The stale alt.txt must not survive: the file list below allows only the two
            ' downloaded files.
            u.Sh("mkdir prog/UPDATE && printf alt > prog/UPDATE/alt.txt")
            u.Start(mitDiensten:=True)
            ' Both lock-file PIDs, taken while the services still run, so they can be checked
            ' after the update.
            Dim dienste = u.DienstProzesse()
            u.WarteAuf("Es ist ein Update vorhanden.")
            u.Klick("Updaten")
            u.WarteAuf("B.dll") ' Fortschritt: die zuletzt geladene Datei
            ' Meldung copies the box text with Ctrl+C, reads it through xclip and closes the box
            ' with OK.
            Assert.Contains("Das Update wurde ausgeführt.", u.Meldung())
            Assert.Equal(0, u.Ende())
            Assert.False(dienste.Any(Function(id) Umgebung.Laeuft(id)), "Dienste laufen noch")
            Dim update = u.P("prog/UPDATE")
            Assert.Equal({"A.txt", "B.dll"}, Directory.GetFiles(update).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
            Assert.Equal("Inhalt B", File.ReadAllText(Path.Combine(update, "B.dll")))
            Assert.Contains("<version>2.0</version>", File.ReadAllText(u.Updater))
            ' ServiceCopy must be started with the program folder as its argument.
            Assert.Contains("TALNOTIX.ServiceCopy.NET.exe " & u.P("prog"), File.ReadAllText(u.P("tmp/outside-programs.log")))
        End Using
    End Sub

    <Fact>
    Public Sub Updaten_mit_Fehler_bei_Dateien_behaelt_die_Version_und_startet_die_Dienste_wieder()
        Using u As New Umgebung("2.0", "1.0")
            ' The link points nowhere, so the server cannot deliver kaputt.dat and the download
            ' fails.
            u.Sh("printf 'Inhalt A' > ftp/2.0/A.txt && ln -s /nirgends ftp/2.0/kaputt.dat")
            ' ein Name, der aus UPDATE hinaus führt, und die Datei, die er dort träfe
            u.Sh("printf X > 'ftp/2.0/..\ausserhalb.txt' && printf X > ftp/ausserhalb.txt")
            u.Start(mitDiensten:=True)
            Dim dienste = u.DienstProzesse()
            u.WarteAuf("Es ist ein Update vorhanden.")
            u.Klick("Updaten")
            u.WarteAuf("kaputt.dat")
            ' The failed names appear together, each followed by a semicolon.
            Assert.Contains("Fehler bei File(s): ..\ausserhalb.txt; kaputt.dat;", u.Meldung())
            Assert.Equal(0, u.Ende())
            Assert.False(File.Exists(u.P("prog/ausserhalb.txt")))
            Assert.Contains("<version>1.0</version>", File.ReadAllText(u.Updater))
            ' If no outside program was started, the log may be missing, which counts as empty.
            Assert.DoesNotContain("ServiceCopy", If(File.Exists(u.P("tmp/outside-programs.log")), File.ReadAllText(u.P("tmp/outside-programs.log")), ""))
            ' DienstProzesse waits up to 60 s for running services; no shared PIDs means they were
            ' started again.
            Assert.Empty(u.DienstProzesse().Intersect(dienste))
        End Using
    End Sub

    <Fact>
    Public Sub Updaten_ohne_Dateien_meldet_den_Fehler_und_startet_die_Dienste_wieder()
        Using u As New Umgebung("2.0", "1.0")
            ' ftp/2.0 stays empty, so no update files are found.
            u.Start()
            u.WarteAuf("Es ist ein Update vorhanden.")
            u.Klick("Updaten")
            Assert.Contains("Es wurden keine Dateien für das Update gefunden.", u.Meldung())
            Assert.Equal(0, u.Ende())
            Assert.Contains("<version>1.0</version>", File.ReadAllText(u.Updater))
            ' The result is unused; the call only asserts that the services run again.
            u.DienstProzesse()
        End Using
    End Sub

    <Fact>
    Public Sub Abbrechen_startet_das_Tray_Programm_und_beendet_sich()
        Using u As New Umgebung("2.0", "1.0")
            u.Start()
            u.WarteAuf("Es ist ein Update vorhanden.")
            u.Klick("Abbrechen")
            Assert.Equal(0, u.Ende())
            ' Prozesse matches only processes whose environment names this test's lock folder.
            Assert.True(Warte(Function() u.Prozesse("TALNOTIX.ServiceProgramm.NET.exe").Any(), 30), "Tray-Programm nicht gestartet")
        End Using
    End Sub
End Class
