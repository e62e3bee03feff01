' Windows Forms under Mono is not safe for several threads at once: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A list row for the grids of the tests.</summary>
Public Class Fahrt
    Public Property ID As Integer
    Public Property Ziel As String
    Public Property Betrag As Decimal
    Public Property Identnummer As String
    Public Property X_Intern As String
End Class

''' <summary>Grids on forms and a SQLite database file (through the SQL Server stand-in) for the tests.</summary>
Public Class Umgebung
    Implements IDisposable
    Public ReadOnly Datei As String = IO.Path.Combine(IO.Path.GetTempPath(), "igt_test_" & Guid.NewGuid.ToString("N") & ".db")
    Public ReadOnly Form As New Form
    Public ReadOnly Db As ixledor.database.Database_Mssql

    Public Sub New()
        Db = New ixledor.database.Database_Mssql("Data Source=" & Datei, Guid.NewGuid)
        For Each befehl In {"CREATE TABLE tbl_sys_user_settings_objects (Form NVARCHAR(100), Object NVARCHAR(100), Art NVARCHAR(20), X INT, Y INT, IDUser UNIQUEIDENTIFIER, IDMandant UNIQUEIDENTIFIER)",
                         "CREATE TABLE tbl_sys_user_settings_masks (IDUser UNIQUEIDENTIFIER, IDMandant UNIQUEIDENTIFIER, Form NVARCHAR(100), Object NVARCHAR(100), Value INT, Description NVARCHAR(4000))",
                         "CREATE TABLE tbl_sys_user_settings_language (Language NVARCHAR(50), Field NVARCHAR(100), Description NVARCHAR(200))",
                         "CREATE TABLE tbl_sys_controls_language (control NVARCHAR(50), field NVARCHAR(100), description NVARCHAR(200), language NVARCHAR(50))",
                         "CREATE TABLE tbl_sys_inscriptions (control NVARCHAR(50), name NVARCHAR(50), band2 INT, name2 NVARCHAR(50), text2 NVARCHAR(100), language NVARCHAR(50), form NVARCHAR(50), sorting INT)"}
            Db.puf_create_table(befehl)
        Next
    End Sub

    ''' <summary>A SqlConnection of 004's SQL Server stand-in (the type 004's functions take).</summary>
    Public Function Verbindung() As Object
        Return Activator.CreateInstance(GetType(cls_infragistics).Assembly.GetType("System.Data.SqlClient.SqlConnection"), "Data Source=" & Datei)
    End Function

    ''' <summary>Runs one statement with @p0, @p1, … as parameters.</summary>
    Public Sub Ausfuehren(ByVal befehl As String, ByVal ParamArray werte As Object())
        Dim conn As Object = Verbindung()
        conn.Open()
        Dim cmd As Object = Activator.CreateInstance(GetType(cls_infragistics).Assembly.GetType("System.Data.SqlClient.SqlCommand"), befehl, conn)
        For i = 0 To werte.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, werte(i))
        Next
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub

    ''' <summary>A grid named name on the form, showing three trips.</summary>
    Public Function Grid(Optional ByVal name As String = "udg_fahrten") As UltraGrid
        Dim g As New UltraGrid With {.Name = name, .Dock = DockStyle.Fill}
        Form.Controls.Add(g)
        g.DataSource = New List(Of Fahrt) From {
            New Fahrt With {.ID = 1, .Ziel = "Hamburg", .Betrag = 1234.5D, .Identnummer = "A1", .X_Intern = "x"},
            New Fahrt With {.ID = 2, .Ziel = "München", .Betrag = 80D, .Identnummer = "B2", .X_Intern = "y"},
            New Fahrt With {.ID = 3, .Ziel = "Berlin", .Betrag = 7.25D, .Identnummer = "C3", .X_Intern = "z"}}
        Return g
    End Function

    Public Shared Function Spalte(ByVal g As UltraGrid, ByVal key As String) As DataGridViewColumn
        Return CType(g, DataGridView).Columns(key)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        IO.File.Delete(Datei)
    End Sub
End Class
