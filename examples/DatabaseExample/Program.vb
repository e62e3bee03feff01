''' <summary>
''' Example for 008: opens the database file named by the setting "ixledor" (or the first argument),
''' creates a table, saves two vehicles, loads one by key and lists all through Database_Mssql.
''' </summary>
Module Program
    Public Class cls_fahrzeug
        Inherits cls_functions
        Public Property id As Guid
        Public Property Name As String
        Public Property km As Integer
    End Class

    Function Main(args As String()) As Integer
        Try
            ' With an argument, that argument is taken as the file path and gets the prefix "Data
            ' Source="; without one, the configuration entry "ixledor" is used. If that entry is
            ' missing, the lookup gives Nothing and the access throws, so the program ends in the
            ' catch with exit code 1.
            Dim conn_str As String = If(args.Length > 0, "Data Source=" + args(0), Configuration.ConfigurationManager.ConnectionStrings("ixledor").ConnectionString)
            Dim db As New Database_Mssql(conn_str, Guid.NewGuid)

            ' The table is created only when it is absent, so the example can run again on the
            ' same file. Each such run adds two more rows, because every id is a new Guid.
            If Not db.puf_check_table_exists("tbl_fahrzeug") Then
                db.puf_create_table("CREATE TABLE tbl_fahrzeug (id UNIQUEIDENTIFIER NOT NULL PRIMARY KEY, Name NVARCHAR(50), km INT)")
                Console.WriteLine("Tabelle tbl_fahrzeug angelegt.")
            End If

            Dim neu As New List(Of cls_fahrzeug)
            For Each name As String In {"Actros", "Sprinter"}
                ' km comes from the length of the name: "Actros" has 6 letters and gets 6000,
                ' "Sprinter" has 8 and gets 8000.
                Dim f As New cls_fahrzeug With {.id = Guid.NewGuid, .Name = name, .km = name.Length * 1000, .isNew = True}
                Dim re As Response = db.SaveClass(f, "tbl_fahrzeug")
                ' A failed save is turned back into its exception, so it ends in the catch below
                ' like any other error.
                If Not re.Sucessful Then Throw re.Ex
                neu.Add(f)
            Next
            Console.WriteLine("2 Fahrzeuge gespeichert.")

            Dim geladen As New cls_fahrzeug
            ' The filter pair takes the id of the first vehicle saved in this run, so this run's
            ' Actros is the row that is loaded.
            db.LoadClass(geladen, "tbl_fahrzeug", New List(Of cls_item_value) From {New cls_item_value With {.item = "id", .value = neu(0).id}})
            Console.WriteLine("Geladen: " + geladen.Name + " (" + geladen.km.ToString + " km)")

            Dim alle As New List(Of cls_fahrzeug)
            ' The order entry names only a column and has no value. On a first run this lists
            ' Actros before Sprinter.
            db.pus_fill_class(alle, "tbl_fahrzeug", Orderlist:=New List(Of cls_item_value) From {New cls_item_value With {.item = "Name"}})
            Console.WriteLine("Alle Fahrzeuge (" + alle.Count.ToString + "):")
            For Each f As cls_fahrzeug In alle
                Console.WriteLine("  " + f.Name + vbTab + f.km.ToString + " km" + vbTab + f.id.ToString)
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Fehler: " + ex.Message)
            Return 1
        End Try
    End Function
End Module
