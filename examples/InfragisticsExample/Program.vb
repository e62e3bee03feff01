''' <summary>
''' Example for 004 on the Infragistics stand-in: a form with a grid bound to a list of trips, formatted
''' with gpf_UltraGrid_Format (money column, hidden ID). Its layout (widths, order, hidden columns) is
''' loaded from the database file at start (puss_ultragrid_load) and saved there on closing
''' (puss_ultragrid_save). Argument: the database file (default: beispiel_layout.db next to the exe).
''' </summary>
Module Program
    Public Class Fahrt
        Public Property ID As Integer
        Public Property Ziel As String
        Public Property Fahrer As String
        Public Property Datum As Date
        Public Property Betrag As Decimal
    End Class

    ''' <summary>
    ''' These keys are fixed, so the layout saved for this user and client on closing is found again
    ''' on the next start.
    ''' </summary>
    Private ReadOnly user As New Guid("11111111-1111-1111-1111-111111111111")
    Private ReadOnly client As New Guid("22222222-2222-2222-2222-222222222222")

    <STAThread>
    Sub Main(args As String())
        ' Without an argument, the file sits beside the executable, so every start from the same
        ' folder shares one layout.
        Dim datei = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "beispiel_layout.db"))
        Dim conn_str = "Data Source=" & datei
        Dim db As New ixledor.database.Database_Mssql(conn_str, user)
        ' On the first start against a new file, the settings table is created; later starts reuse
        ' the existing one.
        If Not db.puf_check_table_exists("tbl_sys_user_settings_masks") Then
            db.puf_create_table("CREATE TABLE tbl_sys_user_settings_masks (IDUser UNIQUEIDENTIFIER, IDMandant UNIQUEIDENTIFIER, Form NVARCHAR(100), Object NVARCHAR(100), Value INT, Description NVARCHAR(4000))")
        End If

        Dim frm As New Form With {.Text = "Fahrten (Beispiel ixledor.infragisticstools)", .Size = New Size(720, 360), .StartPosition = FormStartPosition.CenterScreen}
        Dim grid As New UltraGrid With {.Name = "udg_fahrten", .Dock = DockStyle.Fill}
        Dim info As New Label With {.Dock = DockStyle.Bottom, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft}
        ' The label is added after the grid, so it is docked first and keeps the bottom strip, and
        ' the filled grid takes the rest. In the reverse order the grid would cover the label.
        frm.Controls.Add(grid)
        frm.Controls.Add(info)

        grid.DataSource = New List(Of Fahrt) From {
            New Fahrt With {.ID = 1, .Ziel = "Hamburg", .Fahrer = "Meier", .Datum = #3/2/2026#, .Betrag = 1234.5D},
            New Fahrt With {.ID = 2, .Ziel = "München", .Fahrer = "Schulz", .Datum = #3/3/2026#, .Betrag = 860D},
            New Fahrt With {.ID = 3, .Ziel = "Berlin", .Fahrer = "Yilmaz", .Datum = #3/4/2026#, .Betrag = 99.95D}}

        ' On failure, status is False and wert carries the message; the form is shown all the
        ' same.
        Dim ergebnis = cls_infragistics.gpf_UltraGrid_Format(grid, False, True, False, True, False, True)
        If Not ergebnis.status Then MessageBox.Show("Fehler beim Formatieren: " & CStr(ergebnis.wert))
        cls_infragistics.gpf_UltraGrid_Money(grid, "Betrag")
        cls_infragistics.gpf_UltraGrid_Versteckt(grid)
        cls_infragistics.gpf_UltraGrid_Feld_umbenennen(grid, "Betrag", "Betrag (EUR)")

        Try
            ' The load runs after the data source and the formatting are set, so the stored
            ' widths, order and hidden columns apply to columns that already exist. A failed load
            ' only writes its message into the label, and the form still opens.
            cls_infragistics.puss_ultragrid_load(conn_str, "frm_beispiel", grid, 1, user, client)
            info.Text = "Layout geladen aus " & datei & " - Spaltenbreite, Reihenfolge und ausgeblendete Spalten werden beim Schließen gespeichert."
        Catch ex As Exception
            info.Text = "Layout konnte nicht geladen werden: " & ex.Message
        End Try

        ' The layout is saved while the form is closing and the grid still exists. An error is
        ' shown but does not stop the close.
        AddHandler frm.FormClosing, Sub()
                                        Try
                                            cls_infragistics.puss_ultragrid_save(conn_str, "frm_beispiel", grid, 1, True, True, user, client)
                                        Catch ex As Exception
                                            MessageBox.Show("Layout konnte nicht gespeichert werden: " & ex.Message)
                                        End Try
                                    End Sub
        ' This call blocks until the form is closed, so the closing handler has to be attached
        ' before it. The STAThread attribute on Main is needed for the WinForms message loop.
        Application.Run(frm)
    End Sub
End Module
