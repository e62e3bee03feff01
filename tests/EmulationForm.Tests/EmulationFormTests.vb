Imports Infragistics.Win.UltraWinTabControl

''' <summary>Die Aufgaben des Emulationsformulars, je vom Programmstart aus (Start → Konfiguration → BtnEmu).</summary>
Public Class EmulationFormTests

    ''' <summary>
    ''' Fetches a form member by name through Programm.Feld and casts it to X. A wrong type throws
    ''' InvalidCastException.
    ''' </summary>
    Private Shared Function T(Of X)(f As Form, name As String) As X
        Return CType(Programm.Feld(f, name), X)
    End Function

    ' Wählt einen Reiter, wie der Anwender ihn anklickt.
    Private Shared Function Reiter(pr As Programm, name As String) As Func(Of Boolean)
        ' Builds a step without running it. The tab is selected only when the step is invoked as
        ' part of the list given to pr.Emulation.
        Return Programm.Tu(Sub() T(Of UltraTabPageControl)(pr.Emu, name).Tab.Selected = True)
    End Function

    ''' <summary>
    ''' Opening emulation 1 with a saved file must show its input folder, enable the data fields
    ''' tab, hide the individual tab and fill the table list.
    ''' </summary>
    <Fact>
    Public Sub Laden_bindet_die_Datei_und_zeigt_die_Reiter_der_Emulation()
        Using pr As New Programm
            ' The settings file is written before the form opens, so loading can bind it.
            Programm.EmulationsDatei("TALNOTIX_EMU_CLogistic.xml", New GallaFen.Emulation With {.dir_to_gps = pr.P("clog"), .FTP_Password = "ftp"})
            ' The defaults are the opposite of the expected values, so a step that never ran fails
            ' the asserts.
            Dim eingang = "", reiterDaten = False, reiterIndividuell = True, tabellen = 0
            pr.Emulation("1", Programm.Tu(Sub()
                                             eingang = T(Of UltraTextEditor)(pr.Emu, "ute_in").Text
                                             reiterDaten = T(Of UltraTabPageControl)(pr.Emu, "utp_data_datafields").Tab.Enabled
                                             reiterIndividuell = T(Of UltraTabPageControl)(pr.Emu, "utp_individual").Tab.Visible
                                             tabellen = T(Of UltraComboEditor)(pr.Emu, "uce_Table").Items.Count
                                         End Sub))
            Assert.Equal(pr.P("clog"), eingang)
            Assert.True(reiterDaten)
            Assert.False(reiterIndividuell)
            ' At least three translation tables are offered.
            Assert.True(tabellen >= 3)
        End Using
    End Sub

    ''' <summary>
    ''' Saving emulation 10 writes its settings and device list, and reopening shows the same
    ''' values.
    ''' </summary>
    <Fact>
    Public Sub Speichern_schreibt_Emulation_und_Listen_und_zeigt_sie_wieder()
        Using pr As New Programm
            Dim ein = pr.P("ein"), wieder = "", passwort = ""
            ' Input folder first, then the FTP tab, the credentials and save.
            pr.Emulation("10", Programm.Tu(Sub() T(Of UltraTextEditor)(pr.Emu, "ute_in").Text = ein),
                         Reiter(pr, "utp_data_ftp"), Programm.Tu(Sub()
                                                                      T(Of UltraTextEditor)(pr.Emu, "ute_ftp_user").Text = "ftpnutzer"
                                                                      T(Of UltraTextEditor)(pr.Emu, "ute_ftp_password").Text = "Geheim1"
                                                                      Programm.Klick(Programm.Feld(pr.Emu, "upb_save"))
                                                                  End Sub))
            Dim datei = File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Astrata.xml"))
            Assert.Contains("<dir_to_gps>" & ein & "</dir_to_gps>", datei)
            ' The password is stored only in its encrypted field; the plain text must not appear.
            Assert.Contains("<FTP_PasswordCrypt>", datei)
            Assert.DoesNotContain("Geheim1", datei)
            ' The device list file is written alongside the settings.
            Assert.True(File.Exists(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Astrata_Devices.xml")))
            ' The second opening reads the values back, with the FTP tab selected before the
            ' password is read.
            pr.Emulation("10", Reiter(pr, "utp_data_ftp"), Programm.Tu(Sub()
                                             wieder = T(Of UltraTextEditor)(pr.Emu, "ute_in").Text
                                             passwort = T(Of UltraTextEditor)(pr.Emu, "ute_ftp_password").Text
                                         End Sub))
            Assert.Equal(ein, wieder)
            ' The password is shown decrypted again.
            Assert.Equal("Geheim1", passwort)
        End Using
    End Sub

    ''' <summary>
    ''' Saving emulation 99 with a name puts that name into the emulation list and keeps the other
    ''' entries.
    ''' </summary>
    <Fact>
    Public Sub Speichern_der_individuellen_Emulation_benennt_sie_in_der_Emulationsliste()
        Using pr As New Programm
            pr.Emulation("99", Programm.Tu(Sub()
                                              T(Of UltraTextEditor)(pr.Emu, "ute_individual_emulationname").Text = "Hofladen Export"
                                              Programm.Klick(Programm.Feld(pr.Emu, "upb_save"))
                                          End Sub))
            Dim liste = File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_Emulation_List.xml"))
            Assert.Contains("<name>Hofladen Export</name>", liste)
            Assert.Contains("<name>SAP</name>", liste)
        End Using
    End Sub

    <Fact>
    Public Sub Ordnerauswahl_fuellt_die_Verzeichnisse()
        ' ute_db liegt in ugb_db, das prs_form_design für keine Emulation freigibt; die anderen fünf wählt der Anwender.
        Using pr As New Programm
            ' The five folder fields, in the order compared at the end.
            Dim felder = {"ute_Log", "ute_in", "ute_out", "ute_Archiv_Erfolg", "ute_Archiv_Fehler"}
            Dim schritte As New List(Of Func(Of Boolean))
            Dim ergebnis As New List(Of String)
            For Each f In felder
                ' One folder per field, so each field's result is distinct.
                Dim ordner = pr.P("wahl_" & f)
                Directory.CreateDirectory(ordner)
                ' Copies the loop variable for the lambda below.
                Dim name = f
                ' Clicks the field's embedded button, which opens a folder dialog. The next step
                ' chooses the folder.
                schritte.Add(Programm.Tu(Sub() Programm.Klick(T(Of UltraTextEditor)(pr.Emu, name).Controls.OfType(Of Button).First())))
                schritte.Add(Programm.Waehle(ordner))
            Next
            ' The last step reads all five texts in the same order.
            schritte.Add(Programm.Tu(Sub() ergebnis.AddRange(felder.Select(Function(f) T(Of UltraTextEditor)(pr.Emu, f).Text))))
            pr.Emulation("1", schritte.ToArray())
            ' Comparing the joined strings shows that each field received its own folder.
            Assert.Equal(String.Join(",", felder.Select(Function(f) pr.P("wahl_" & f))), String.Join(",", ergebnis))
        End Using
    End Sub

    ''' <summary>
    ''' Runs the FTP test against a local FTP server and the connection test of emulation 11 against
    ''' a local script, each with good and bad input.
    ''' </summary>
    <Fact>
    Public Sub FTP_Test_gegen_den_FTP_Server_und_Dako_Verbindungstest()
        Using pr As New Programm
            ' Two separate free ports, one per service.
            Dim port = FreierPort(), dport = FreierPort()
            Directory.CreateDirectory(pr.P("ftp"))
            Directory.CreateDirectory(pr.P("dako"))
            ' A local FTP server with one user whose root is the ftp folder, and the script
            ' service for the connection test.
            Using ftp = Programm.Dienst("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -u nutzer -P kennwort -d """ & pr.P("ftp") & """", port),
                  dako = Programm.Dienst("python3", """" & Path.Combine(Programm.Root, "stubs", "Dako", "dako.py") & """ " & dport & " """ & pr.P("dako") & """ nutzer kennwort", dport)
                ' The trailing "()" runs the built step at once, so ftpTest acts when it is called
                ' inside the outer step.
                Dim ftpTest = Sub(server As String) Programm.Tu(Sub()
                                                                   T(Of UltraTextEditor)(pr.Emu, "ute_FTP_Server").Text = server
                                                                   T(Of UltraTextEditor)(pr.Emu, "ute_ftp_user").Text = "nutzer"
                                                                   T(Of UltraTextEditor)(pr.Emu, "ute_ftp_password").Text = "kennwort"
                                                                   ' prs_form_design blendet den Testknopf für jede Emulation aus: sein Click läuft hier direkt.
                                                                   Programm.Ausloesen(Programm.Feld(pr.Emu, "upb_ftp_test"))
                                                               End Sub)()
                ' A path that does not exist must fail. After each test, a Meldung step handles
                ' the message box.
                pr.Emulation("10", Programm.Tu(Sub() ftpTest("ftp://127.0.0.1:" & port & "/")), pr.Meldung(),
                                   Programm.Tu(Sub() ftpTest("ftp://127.0.0.1:" & port & "/fehlt/")), pr.Meldung())
                ' Messages are recorded as title|text, in order.
                Assert.Equal({"FTP Connection|Der Test war erfolgreich.", "FTP Connection|Es konnte keine Verbindung hergestellt werden."}, pr.Meldungen)
                Dim ergebnisse As New List(Of String)
                ' Acts directly and is wrapped into steps below.
                Dim dakoTest = Sub(pw As String)
                                   T(Of UltraTextEditor)(pr.Emu, "ute_FTP_Server").Text = "http://127.0.0.1:" & dport
                                   T(Of UltraTextEditor)(pr.Emu, "ute_ftp_user").Text = "nutzer"
                                   T(Of UltraTextEditor)(pr.Emu, "ute_ftp_password").Text = pw
                                   Programm.Klick(Programm.Feld(pr.Emu, "BtnDAKOTest"))
                                   ' The result field's text after the click.
                                   ergebnisse.Add(CType(Programm.Feld(pr.Emu, "TxtResultMessage"), Control).Text)
                               End Sub
                pr.Emulation("11", Reiter(pr, "utp_data_ftp"), Programm.Tu(Sub() dakoTest("kennwort")), Programm.Tu(Sub() dakoTest("falsch")))
                ' The right password gives 200-OK, and the wrong one a text starting with 401-.
                Assert.Equal("200-OK", ergebnisse(0))
                Assert.StartsWith("401-", ergebnisse(1))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Translation tables: add rows, delete one with confirmation, list the FMS fields and try a
    ''' table that is not yet available.
    ''' </summary>
    <Fact>
    Public Sub Uebersetzungstabellen_anlegen_loeschen_und_FMS_Felder_aus_der_Tabelle()
        Using pr As New Programm
            ' The FMS field table is copied into cfg, where table 10 reads it.
            File.Copy(Path.Combine(Programm.Root, "005_LandaNex", "src", "Resources", "FMS_Fields_TaltaBex.xlsx"), Path.Combine(Programm.Cfg, "FMS_Fields_TaltaBex.xlsx"))
            Dim fms As New List(Of String)
            ' Neue Zeile, in der Zeilenvorlage ausgefüllt und gespeichert.
            Dim neu = Function(tabelle As Integer, editor As String, wert As Object, emu As String) New List(Of Func(Of Boolean)) From {
                Programm.Tu(Sub()
                                ' Selects table tabelle and opens the row template with New.
                                T(Of UltraComboEditor)(pr.Emu, "uce_Table").Value = tabelle
                                Programm.Klick(Programm.Feld(pr.Emu, "upb_translator_new"))
                            End Sub),
                Programm.Dialog(Sub(d)
                                    ' In the template dialog: value into the given combo,
                                    ' emulation text, save.
                                    T(Of UltraComboEditor)(pr.Emu, editor).Value = wert
                                    T(Of UltraTextEditor)(pr.Emu, "ute_emu").Text = emu
                                    Programm.Klick(Programm.Feld(pr.Emu, "upb_translation_save"))
                                End Sub)}
            ' Two device rows in table 0: 100 to FZ-1 and 200 to FZ-2.
            Dim schritte = neu(0, "uce_Devices", "100", "FZ-1")
            schritte.AddRange(neu(0, "uce_Devices", "200", "FZ-2"))
            ' One status row in table 1, which the delete below removes again.
            schritte.AddRange(neu(1, "uce_gps", 5, "erledigt"))
            ' Delete acts on table 1, still selected, and is confirmed with Yes.
            schritte.Add(Programm.Tu(Sub() Programm.Klick(Programm.Feld(pr.Emu, "upb_translator_delete"))))
            schritte.Add(pr.Meldung("Yes"))
            schritte.Add(Programm.Tu(Sub()
                                         ' Table 10 lists the FMS fields in its gps combo.
                                         T(Of UltraComboEditor)(pr.Emu, "uce_Table").Value = 10
                                         fms.AddRange(T(Of UltraComboEditor)(pr.Emu, "uce_gps").Items.Cast(Of Infragistics.Win.ValueListItem).Select(Function(x) x.DisplayText))
                                     End Sub))
            schritte.Add(Programm.Tu(Sub()
                                         ' New on table 11 only gives a message.
                                         T(Of UltraComboEditor)(pr.Emu, "uce_Table").Value = 11
                                         Programm.Klick(Programm.Feld(pr.Emu, "upb_translator_new"))
                                     End Sub))
            schritte.Add(pr.Meldung())
            pr.Emulation("1", schritte.ToArray())
            Dim fahrzeuge = File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_CLogistic_Devices.xml"))
            Assert.Contains("<TaltaBex>100</TaltaBex>", fahrzeuge)
            Assert.Contains("<Emulation>FZ-1</Emulation>", fahrzeuge)
            Assert.Contains("<Emulation>FZ-2</Emulation>", fahrzeuge)
            ' The deleted row leaves no trace in the status file.
            Assert.DoesNotContain("erledigt", File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_CLogistic_Tourstatus.xml")))
            Assert.Equal("Löschen|Wollen Sie den Datensatz wirklich löschen?", pr.Meldungen(0))
            Assert.Contains("noch nicht aktiviert", pr.Meldungen(1))
            Assert.Contains("ODOMETER_MAX", fms)
            ' Exactly eight FMS fields, including ODOMETER_MAX.
            Assert.Equal(8, fms.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Selecting a placeholder on the texts tab of emulation 5 puts its text on the clipboard.
    ''' </summary>
    <Fact>
    Public Sub Platzhalter_der_Geraetetexte_kommen_in_die_Zwischenablage()
        Using pr As New Programm
            Dim ablage As New List(Of String), texte As New List(Of String)
            Dim waehle = Function(i As Integer) Programm.Tu(Sub()
                                                                Dim l = T(Of ListView)(pr.Emu, "LisSharedProperties")
                                                                ' Cleared first, so only one item is selected.
                                                                l.SelectedItems.Clear()
                                                                l.Items(i).Selected = True
                                                                texte.Add(l.Items(i).Text)
                                                                ' The clipboard is read right after the selection,
                                                                ' in the same step.
                                                                ablage.Add(Clipboard.GetText())
                                                            End Sub)
            pr.Emulation("5", Reiter(pr, "TpcTexte"), waehle(0), waehle(2))
            Assert.Equal(texte, ablage)
            ' Items 0 and 2 differ, so a clipboard that was never updated fails.
            Assert.NotEqual(ablage(0), ablage(1))
        End Using
    End Sub

    <Fact>
    Public Sub Individuell_CSV_Spalten_Vorlage_Zuordnung_und_Logo()
        Using pr As New Programm
            Dim csv = pr.P("vorlage.csv")
            ' The header row gives the field names Auftrag, Kunde and Ort.
            File.WriteAllText(csv, "Auftrag;Kunde;Ort" & vbCrLf & "1;Meier;Berlin" & vbCrLf)
            Dim logo = pr.P("logo.png")
            ' An 8 by 8 PNG to serve as the logo.
            Using b As New Drawing.Bitmap(8, 8)
                b.Save(logo, Drawing.Imaging.ImageFormat.Png)
            End Using
            Dim felder As New List(Of String)
            Dim bild As Drawing.Image = Nothing, panel = False
            ' Each lambda looks the control up again when called.
            Dim typ = Function() T(Of UltraGrid)(pr.Emu, "udg_individual_type")
            Dim zu = Function() T(Of UltraGrid)(pr.Emu, "udg_individual_assign")
            Dim namen = Function() T(Of UltraGrid)(pr.Emu, "udg_individual_texteditor")
            Dim rtb = Function() T(Of RichTextBox)(pr.Emu, "rtb_individual_texteditor")
            ' Typ wählen (die Zeile, die das Raster nach dem Laden aktiv zeigt), CSV-Vorlage laden; in der Zeile zum
            ' Hinzufügen das TaltaBex-Feld "Beschreibung" wählen, Texteditor ankreuzen, den Feldnamen "Kunde" mit der Maus
            ' in den Vorlagentext ziehen und übernehmen; Logo wählen, speichern
            pr.Emulation("99", Programm.Tu(Sub() Maus(typ(), 0, Nothing)),
                         Programm.Tu(Sub() Programm.Ausloesen(T(Of UltraTextEditor)(pr.Emu, "ute_csv_import").Controls.OfType(Of Button).First())),
                         pr.Meldung("Yes"), Programm.Waehle(csv), pr.Meldung(),
                         Programm.Tu(Sub() felder.AddRange(namen().Rows.Cast(Of UltraGridRow).Select(Function(r) CStr(r.Cells("value").Value)))),
                         Reiter(pr, "utp_individual_assign"),
                         Programm.Tu(Sub()
                                         ' Row index Rows.Count is the add row after the last data
                                         ' row. Clicking its TaltaBex cell starts a new row.
                                         Maus(zu(), zu().Rows.Count, "TaltaBex")
                                         zu().BeginEdit(True)
                                         ' The cell's editing control is a ComboBox, and
                                         ' FindStringExact gives the item's index.
                                         Dim auswahl = CType(zu().EditingControl, ComboBox)
                                         auswahl.SelectedIndex = auswahl.FindStringExact("Beschreibung")
                                     End Sub),
                         Programm.Tu(Sub() Maus(zu(), 0, "Texteditor")),
                         Programm.Tu(Sub()
                                         ' Ticking Texteditor must have shown the editor panel.
                                         panel = T(Of Control)(pr.Emu, "upa_texteditor").Visible
                                         rtb().Text = "Kunde: "
                                         ' Screen point at the middle of the text box, the drop
                                         ' target.
                                         Dim z = rtb().PointToScreen(New Drawing.Point(rtb().Width \ 2, rtb().Height \ 2))
                                         ' Presses on the Value cell of row 1 ("Kunde") and moves
                                         ' 20 pixels left to start the drag. It then moves to the
                                         ' text box, nudges 5,5 and releases; the sleeps give the
                                         ' form time to react.
                                         Process.Start("xdotool", Zelle(namen(), 1, "Value") & " mousedown 1 sleep 0.3 mousemove_relative -- -20 0 sleep 0.3 mousemove " &
                                                       z.X & " " & z.Y & " sleep 0.3 mousemove_relative 5 5 sleep 0.3 mouseup 1")
                                     End Sub),
                         Function() rtb().Text.Contains("{"),
                         Programm.Tu(Sub() Programm.Klick(Programm.Feld(pr.Emu, "upb_texteditor_apply"))),
                         Programm.Tu(Sub() Programm.Klick(T(Of UltraTextEditor)(pr.Emu, "ute_individual_emulationpicture").Controls.OfType(Of Button).First())),
                         Programm.Waehle(logo),
                         Programm.Tu(Sub()
                                         ' The logo image is read before saving.
                                         bild = T(Of Infragistics.Win.UltraWinEditors.UltraPictureBox)(pr.Emu, "upb_Logo").Image
                                         Programm.Klick(Programm.Feld(pr.Emu, "upb_save"))
                                     End Sub))
            ' The CSV header gives exactly three names.
            Assert.Equal({"Auftrag", "Kunde", "Ort"}, felder)
            Assert.True(panel)
            Assert.NotNull(bild)
            Assert.Contains("<picture_path>" & logo & "</picture_path>", File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_Emulation_List.xml")))
            ' Reads the saved assign list of type 1.
            Dim tour = GlobalFunctions.pusf_default_Deserialisieren(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Individual_AssignList_Tour.xml"), New IndividualAssignTotal).puf_get_IndividualAssignList("1")
            ' One row: description, with the editor ticked and the text "Kunde: " plus the dropped
            ' placeholder "{Kunde}" and a trailing space.
            Assert.Equal({"description|True|Kunde: {Kunde} "}, tour.IndividualAssignList.Select(Function(z) z.TaltaBex & "|" & z.Texteditor & "|" & z.Emulation))
        End Using
    End Sub

    ''' <summary>
    ''' Ticking Texteditor shows the row's own text and locks its Emulation cell only until it is
    ''' unticked.
    ''' </summary>
    <Fact>
    Public Sub Individuell_Texteditor_ankreuzen_zeigt_den_Text_der_Zeile_und_sperrt_nur_solange_die_Zelle()
        Using pr As New Programm
            Dim tour As New IndividualAssignTotal
            ' Row 1 has editor text with "&", and row 2 has none.
            tour.puf_get_IndividualAssignList("1").IndividualAssignList.AddRange({
                New IndividualAssignTotal.IndividualAssignListType.IndividualAssign With {.Sequence = "1", .TaltaBex = "name", .Texteditor = "True", .Emulation = "Müller & Söhne"},
                New IndividualAssignTotal.IndividualAssignListType.IndividualAssign With {.Sequence = "2", .TaltaBex = "city", .Texteditor = "False"}})
            ' Written before the form opens, so loading reads it.
            GlobalFunctions.pusf_default_Serialisieren(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Individual_AssignList_Tour.xml"), tour)
            Dim zu = Function() T(Of UltraGrid)(pr.Emu, "udg_individual_assign")
            Dim text = "", panel = False, gesperrt = False, frei = False
            ' Die Zeile mit Text füllt beim Laden den Editor; in der zweiten, leeren Zeile die Zelle Texteditor wählen, ankreuzen und
            ' wieder abwählen
            pr.Emulation("99", Programm.Tu(Sub() Maus(T(Of UltraGrid)(pr.Emu, "udg_individual_type"), 0, Nothing)),
                         Reiter(pr, "utp_individual_assign"),
                         Programm.Tu(Sub() Maus(zu(), 1, "Texteditor")),
                         Programm.Tu(Sub() Maus(zu(), 1, "Texteditor")),
                         Programm.Tu(Sub()
                                         text = T(Of RichTextBox)(pr.Emu, "rtb_individual_texteditor").Text
                                         panel = T(Of Control)(pr.Emu, "upa_texteditor").Visible
                                         ' Locked while ticked.
                                         gesperrt = zu().Rows(1).Cells("Emulation").Activation = Activation.NoEdit
                                         ' The third click unticks it.
                                         Maus(zu(), 1, "Texteditor")
                                     End Sub),
                         Programm.Tu(Sub() frei = zu().Rows(1).Cells("Emulation").Activation = Activation.AllowEdit))
            ' Empty, because the editor shows row 2's text, not row 1's.
            Assert.Equal("", text)
            Assert.True(panel)
            Assert.True(gesperrt)
            Assert.True(frei)
        End Using
    End Sub

    ''' <summary>
    ''' Unit table 4: the template's unit and text are saved.
    ''' </summary>
    <Fact>
    Public Sub Einheiten_aus_der_Zeilenvorlage_werden_gespeichert()
        Using pr As New Programm
            pr.Emulation("99", Programm.Tu(Sub()
                                              T(Of UltraComboEditor)(pr.Emu, "uce_Table").Value = 4
                                              Programm.Klick(Programm.Feld(pr.Emu, "upb_translator_new"))
                                          End Sub),
                         Programm.Dialog(Sub(d)
                                             ' Unit value 2 must be stored as TaltaBex 2, next to
                                             ' the text PAL.
                                             T(Of UltraComboEditor)(pr.Emu, "uce_gps_unit").Value = 2
                                             T(Of UltraTextEditor)(pr.Emu, "ute_emu").Text = "PAL"
                                             Programm.Klick(Programm.Feld(pr.Emu, "upb_translation_save"))
                                         End Sub))
            Dim datei = File.ReadAllText(Path.Combine(Programm.Cfg, "TALNOTIX_EMU_Individual_UnitTranslation.xml"))
            Assert.Contains("<TaltaBex>2</TaltaBex>", datei)
            Assert.Contains("<Emulation>PAL</Emulation>", datei)
        End Using
    End Sub

    ''' <summary>
    ''' Wrong password, then an empty server address; each test gives one message.
    ''' </summary>
    <Fact>
    Public Sub FTP_Test_meldet_abgelehnte_Anmeldung_und_leere_Adresse()
        Using pr As New Programm
            Dim port = FreierPort()
            Directory.CreateDirectory(pr.P("ftp"))
            Using ftp = Programm.Dienst("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -u nutzer -P kennwort -d """ & pr.P("ftp") & """", port)
                Dim ftpTest = Function(server As String) Programm.Tu(Sub()
                                                                        T(Of UltraTextEditor)(pr.Emu, "ute_FTP_Server").Text = server
                                                                        T(Of UltraTextEditor)(pr.Emu, "ute_ftp_user").Text = "nutzer"
                                                                        T(Of UltraTextEditor)(pr.Emu, "ute_ftp_password").Text = "falsch"
                                                                        Programm.Ausloesen(Programm.Feld(pr.Emu, "upb_ftp_test"))
                                                                    End Sub)
                ' Two tests and two Meldung steps.
                pr.Emulation("10", ftpTest("ftp://127.0.0.1:" & port & "/"), pr.Meldung(), ftpTest(""), pr.Meldung())
            End Using
            ' A refused login gives the connection failure text.
            Assert.Equal("FTP Connection|Es konnte keine Verbindung hergestellt werden.", pr.Meldungen(0))
            ' The empty address also gives exactly one message.
            Assert.Equal(2, pr.Meldungen.Count)
        End Using
    End Sub

    ''' <summary>
    ''' For emulations 6 and 10 the data fields tab can be selected.
    ''' </summary>
    <Fact>
    Public Sub Translator_Editor_laesst_sich_bei_Transporeon_und_Astrata_oeffnen()
        Using pr As New Programm
            Dim offen As New List(Of Boolean)
            ' Records whether the tab is selected after the click step.
            Dim pruefe = Programm.Tu(Sub() offen.Add(T(Of UltraTabPageControl)(pr.Emu, "utp_data_datafields").Tab.Selected))
            pr.Emulation("6", Reiter(pr, "utp_data_datafields"), pruefe)
            pr.Emulation("10", Reiter(pr, "utp_data_datafields"), pruefe)
            Assert.Equal({True, True}, offen)
        End Using
    End Sub

    ''' <summary>
    ''' There is no assert: the test passes when saving, choosing a new logo on reopening and
    ''' reselecting the emulation in the account form raise no exception.
    ''' </summary>
    <Fact>
    Public Sub Logo_waehlen_laesst_das_Bild_der_Emulationsliste_heil()
        Using pr As New Programm
            Dim logo = pr.P("logo.png")
            Using b As New Drawing.Bitmap(8, 8)
                b.Save(logo, Drawing.Imaging.ImageFormat.Png)
            End Using
            Dim waehle = Programm.Tu(Sub() Programm.Klick(T(Of UltraTextEditor)(pr.Emu, "ute_individual_emulationpicture").Controls.OfType(Of Button).First()))
            ' The account form's emulator combo, found among the open forms.
            Dim emulator = Function() T(Of UltraComboEditor)(Application.OpenForms.OfType(Of frm_TALNOTIX_Account).First(), "uce_Emulator")
            ' Gespeichert ist das Logo nach dem nächsten Start das Bild der Emulationsliste, das Konto- und Emulationsformular
            ' zeigen; ein neu gewähltes Logo, dann im Kontoformular die Emulation neu wählen
            pr.Emulation("99", waehle, Programm.Waehle(logo), Programm.Tu(Sub() Programm.Klick(Programm.Feld(pr.Emu, "upb_save"))))
            pr.Emulation("99", waehle, Programm.Waehle(logo), Programm.Tu(Sub()
                                                                            ' Switching away and back to 99 reselects the
                                                                            ' emulation while the new logo is chosen but not
                                                                            ' saved.
                                                                            emulator().Value = "0"
                                                                            emulator().Value = "99"
                                                                        End Sub))
        End Using
    End Sub

    ' Klickt mit der linken Maustaste in die Mitte einer Zelle (Zeile des DataGridView, Spalte nach Schlüssel, Nothing:
    ' der Zeilenkopf), über die Maus-Handler des Rasters.
    Private Shared Sub Maus(g As DataGridView, zeile As Integer, spalte As String)
        ' Column -1 is the row header when spalte is Nothing, and the rectangle is in grid
        ' coordinates.
        Dim r = g.GetCellDisplayRectangle(If(spalte Is Nothing, -1, g.Columns(spalte).Index), zeile, False)
        ' The click point is the cell's centre: for X 100, width 80, Y 20 and height 22 it is 140,
        ' 31.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        ' Calls the protected handlers through Programm.Aufruf in the order down, up, click, so
        ' the grid's own handling runs without a real mouse.
        For Each m In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            Programm.Aufruf(g, m, e)
        Next
    End Sub

    ' Der Mauszeiger (xdotool unter Xvfb) über der Mitte einer Zelle des DataGridView.
    Private Shared Function Zelle(g As DataGridView, zeile As Integer, spalte As String) As String
        ' Same centre as Maus, but always for a named column.
        Dim r = g.GetCellDisplayRectangle(g.Columns(spalte).Index, zeile, False)
        ' Converted to screen coordinates, which xdotool needs.
        Dim p = g.PointToScreen(New Drawing.Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
        ' Returns an xdotool fragment that is joined into a longer command line.
        Return "mousemove " & p.X & " " & p.Y
    End Function
End Class
