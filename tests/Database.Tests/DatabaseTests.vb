''' <summary>
''' Runs the jobs of Database_Mssql against the SQL Server stand-in (stubs/SqlClient, a SQLite
''' file per test).
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID in the name gives each test its own SQLite file in the temp folder. xUnit
    ''' builds a new instance for each test, so no test sees another's rows, and Dispose removes the
    ''' file afterwards.
    ''' </summary>
    Private ReadOnly file As String = IO.Path.Combine(IO.Path.GetTempPath(), "db_test_" + Guid.NewGuid.ToString("N") + ".db")
    ''' <summary>
    ''' This is the user that db acts as. The changelog test opens a second Database_Mssql with
    ''' another GUID to stand for a different user.
    ''' </summary>
    Private ReadOnly userA As Guid = Guid.NewGuid
    Private ReadOnly db As Database_Mssql

    Public Sub New()
        db = New Database_Mssql("Data Source=" + file, userA)
        ' The T-SQL translation strips the dbo. prefix and gives NVARCHAR(50) COLLATE NOCASE. The
        ' case-insensitive name comparisons below depend on that collation.
        db.puf_create_table("CREATE TABLE dbo.tbl_fahrzeug (id UNIQUEIDENTIFIER NOT NULL PRIMARY KEY, Name NVARCHAR(50), km INT, aktiv BIT)")
        ' IDENTITY(1,1) becomes a trigger that fills nr only when a row arrives with nr NULL. The
        ' first such row gets COALESCE(NULL, 1 - 1) + 1 = 1, and the next gets MAX(nr) + 1 = 2.
        db.puf_create_table("CREATE TABLE tbl_fahrt (nr INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_fahrzeug UNIQUEIDENTIFIER, ziel NVARCHAR(50))")
        ' Table is bracketed because it is an SQL keyword. The changelog test counts the rows of
        ' this table.
        db.puf_create_table("CREATE TABLE tbl_sys_changelog (Id UNIQUEIDENTIFIER PRIMARY KEY, Id_data UNIQUEIDENTIFIER, Id_user UNIQUEIDENTIFIER, [Table] NVARCHAR(100), Action INT, Timestamp DATETIME)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' Rows with km over 100 are stored as aktiv, so Actros 120 and Crafter 200 are aktiv and
    ''' Berlingo 80 is not. The changelog test uses d to pick another connection and log to turn on
    ''' change logging.
    ''' </summary>
    Private Function prf_add(name As String, km As Integer, Optional d As Database_Mssql = Nothing, Optional log As Boolean = False) As cls_fahrzeug
        Dim f As New cls_fahrzeug With {.id = Guid.NewGuid, .Name = name, .km = km, .aktiv = km > 100, .isNew = True}
        Assert.True((If(d, db)).SaveClass(f, "tbl_fahrzeug", logChanges:=log).Sucessful)
        Return f
    End Function

    ''' <summary>
    ''' Builds one filter entry; without op the comparison is Equals.
    ''' </summary>
    Private Shared Function prf_where(item As String, value As Object, Optional op As cls_item_value.Operator_Type = cls_item_value.Operator_Type.Equals) As cls_item_value
        Return New cls_item_value With {.item = item, .value = value, .Operator = op}
    End Function

    ''' <summary>
    ''' Reads the vehicles that match the optional AND list and OR groups, ordered by Name. It joins
    ''' their names with commas so that an assertion compares a single string.
    ''' </summary>
    Private Function prf_namen(Optional IDList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As String
        Dim lst As New List(Of cls_fahrzeug)
        db.pus_fill_class(lst, "tbl_fahrzeug", IDList:=IDList, Orderlist:=New List(Of cls_item_value) From {New cls_item_value With {.item = "Name"}}, ORList:=ORList)
        Return String.Join(",", lst.Select(Function(f) f.Name))
    End Function

    <Fact>
    Public Sub Schema_CreateAndCheckTableAndColumn()
        Assert.True(db.puf_check_table_exists("tbl_fahrzeug"))
        Assert.False(db.puf_check_table_exists("tbl_fehlt"))
        Assert.False(db.puf_check_column_exists("tbl_fahrzeug", "kennzeichen"))
        Assert.True(db.puf_create_column("tbl_fahrzeug", "kennzeichen", IDatabase.sql_type.string, 12))
        ' The table and column were created in lower case and are looked up here in other case, so
        ' the check must ignore case.
        Assert.True(db.puf_check_column_exists("TBL_FAHRZEUG", "Kennzeichen"))
    End Sub

    <Fact>
    Public Sub Save_InsertsNewAndUpdatesChanged()
        Dim a = prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        ' Setting isChanged marks the loaded object for an update. The count of 3 below then shows
        ' that it was not inserted a second time.
        a.km = 150
        a.isChanged = True
        Assert.True(db.SaveClass(a, "tbl_fahrzeug").Sucessful)
        Dim b As New cls_fahrzeug With {.id = Guid.NewGuid, .Name = "Crafter", .isNew = True}
        ' Even with both lists Nothing, the new object is expected to be inserted.
        db.pus_save_class(b, "tbl_fahrzeug", Nothing, Nothing)
        Assert.Equal(3, CType(db, IDatabase).pus_Select_Count("tbl_fahrzeug", Nothing))
        Assert.Equal(150, db.puf_get_scalar_object(Of Integer)("km", "tbl_fahrzeug", New List(Of cls_item_value) From {prf_where("id", a.id)}))
    End Sub

    <Fact>
    Public Sub SaveList_UpdatesEachItemByItsOwnKey()
        Dim lst As New List(Of cls_fahrzeug) From {prf_add("Actros", 120), prf_add("Berlingo", 80)}
        Dim IDList As New List(Of cls_item_value) From {prf_where("id", lst(0).id)}
        lst.ForEach(Sub(f) f.Name += " 2")
        ' IDList holds only the first item's id, yet both rows take their new names. So each item
        ' is expected to be written under its own id.
        db.pus_save_list(lst, "tbl_fahrzeug", Nothing, IDList, False)
        Assert.Equal("Actros 2,Berlingo 2", prf_namen())
        ' "Actros 2" becomes "Actros 3". Saving the list through the pus_save_class overload must
        ' give the same result as pus_save_list.
        lst.ForEach(Sub(f) f.Name = f.Name.Replace("2", "3"))
        db.pus_save_class(lst, "tbl_fahrzeug", Nothing, IDList, False)
        Assert.Equal("Actros 3,Berlingo 3", prf_namen())
    End Sub

    <Fact>
    Public Sub SaveClass_ReportsFailureInResponse()
        ' The target table does not exist. The failure is expected inside the returned response,
        ' with Sucessful False and the exception in Ex, rather than thrown.
        Dim r = db.SaveClass(New cls_fahrzeug With {.id = Guid.NewGuid, .isNew = True}, "tbl_fehlt")
        Assert.False(r.Sucessful)
        Assert.NotNull(r.Ex)
    End Sub

    <Fact>
    Public Sub Save_IdentityColumnNumbersRowsAndTakesIdentityInsert()
        Dim id_f = prf_add("Actros", 10).id
        For Each ziel In {"Hamburg", "Bremen"}
            ' Ignoring nr leaves it NULL in the insert, so the trigger numbers these two rows 1
            ' and 2.
            Assert.True(db.SaveClass(New cls_fahrt With {.id_fahrzeug = id_f, .ziel = ziel, .isNew = True}, "tbl_fahrt", _IgnoreList:=New List(Of String) From {"nr"}).Sucessful)
        Next
        ' The translation drops SET IDENTITY_INSERT, and SQLite stores the explicit 100. The
        ' trigger's WHEN NEW.nr IS NULL condition leaves this row alone.
        Assert.True(db.SaveClass(New cls_fahrt With {.nr = 100, .id_fahrzeug = id_f, .ziel = "Kiel", .isNew = True}, "tbl_fahrt", _IdendityInsert:=True).Sucessful)
        Dim lst As New List(Of cls_fahrt)
        db.pus_fill_class(lst, "tbl_fahrt", Orderlist:=New List(Of cls_item_value) From {New cls_item_value With {.item = "nr"}})
        Assert.Equal("1 Hamburg,2 Bremen,100 Kiel", String.Join(",", lst.Select(Function(f) f.nr & " " & f.ziel)))
    End Sub

    <Fact>
    Public Sub Load_ByKey()
        prf_add("Actros", 120)
        Dim b = prf_add("Berlingo", 80)
        Dim key As New List(Of cls_item_value) From {prf_where("id", b.id)}
        Dim f As New cls_fahrzeug With {.isNew = True}
        ' Loading by key is expected to fill the fields and clear isNew.
        db.LoadClass(f, "tbl_fahrzeug", key)
        Assert.Equal("Berlingo", f.Name)
        Assert.False(f.isNew)
        Dim g As New cls_fahrzeug
        ' The single-object form of pus_fill_class reads the same row into a new object.
        db.pus_fill_class(g, "tbl_fahrzeug", IDList:=key)
        Assert.Equal(80, g.km)
    End Sub

    <Fact>
    Public Sub FillList_FilterLikeOrderAndOrGroups()
        prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        prf_add("Crafter", 200)
        ' km > 100 keeps Actros 120 and Crafter 200.
        Assert.Equal("Actros,Crafter", prf_namen(New List(Of cls_item_value) From {prf_where("km", 100, cls_item_value.Operator_Type.Greater_Than)}))
        ' The upper-case pattern %ER% still matches Berlingo and Crafter; Actros contains no "er".
        Assert.Equal("Berlingo,Crafter", prf_namen(New List(Of cls_item_value) From {prf_where("Name", "%ER%", cls_item_value.Operator_Type.Like)}))
        ' OR groups: (Name = actros) OR (km < 100), compared without case as in SQL Server
        Dim ors As New List(Of List(Of cls_item_value)) From {
            New List(Of cls_item_value) From {prf_where("Name", "actros")},
            New List(Of cls_item_value) From {prf_where("km", 100, cls_item_value.Operator_Type.Less_Than)}}
        ' 'actros' finds Actros through the case-insensitive collation, and km < 100 adds
        ' Berlingo.
        Assert.Equal("Actros,Berlingo", prf_namen(ORList:=ors))
        ' IDList and OR groups: aktiv AND ((Name LIKE c%) OR (Name LIKE a%))
        ors = New List(Of List(Of cls_item_value)) From {
            New List(Of cls_item_value) From {prf_where("Name", "c%", cls_item_value.Operator_Type.Like)},
            New List(Of cls_item_value) From {prf_where("Name", "b%", cls_item_value.Operator_Type.Like)}}
        ' The AND list narrows the rows to the aktiv Actros and Crafter. Of the OR groups, c%
        ' matches Crafter and b% matches only Berlingo, which is not aktiv, so Crafter alone
        ' remains.
        Assert.Equal("Crafter", prf_namen(New List(Of cls_item_value) From {prf_where("aktiv", True)}, ors))
    End Sub

    <Fact>
    Public Sub FillTop_TakesFirstRowsInOrder()
        prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        prf_add("Crafter", 200)
        Dim lst As New List(Of cls_fahrzeug)
        ' With Ascending False the order is by km descending (200, 120, 80), so the first 2 rows
        ' are Crafter and then Actros.
        db.lstFillTop(lst, "tbl_fahrzeug", 2, Orderlist:=New List(Of cls_item_value) From {New cls_item_value With {.item = "km", .Ascending = False}})
        Assert.Equal("Crafter,Actros", String.Join(",", lst.Select(Function(f) f.Name)))
    End Sub

    <Fact>
    Public Sub Join_WithAndWithoutIDList()
        Dim a = prf_add("Actros", 120)
        Dim b = prf_add("Berlingo", 80)
        For Each t In {Tuple.Create(a, "Hamburg"), Tuple.Create(b, "Bremen")}
            db.SaveClass(New cls_fahrt With {.id_fahrzeug = t.Item1.id, .ziel = t.Item2, .isNew = True}, "tbl_fahrt", _IgnoreList:=New List(Of String) From {"nr"})
        Next
        Dim cols As New List(Of cls_item_value) From {New cls_item_value With {.item = "Name", .Table = "tbl_fahrzeug"}, New cls_item_value With {.item = "ziel", .Table = "tbl_fahrt"}}
        ' Joins each trip to its vehicle through id_fahrzeug and id, with each requested column
        ' qualified by its table.
        Dim joins As New List(Of cls_inner_join) From {New cls_inner_join("tbl_fahrt", "tbl_fahrzeug", "id_fahrzeug", "id")}
        Dim lst As New List(Of cls_fahrt_ansicht)
        db.pus_fill_class(lst, cols, joins, Nothing, New List(Of cls_item_value) From {New cls_item_value With {.item = "ziel"}})
        ' Ordered by ziel, Bremen sorts before Hamburg, so Berlingo's trip comes first.
        Assert.Equal("Berlingo Bremen,Actros Hamburg", String.Join(",", lst.Select(Function(v) v.Name & " " & v.ziel)))
        ' The filter on the vehicle's km > 100 leaves only Actros's single trip, to Hamburg.
        Dim dt = db.puf_fill_datatable(cols, joins, New List(Of cls_item_value) From {New cls_item_value With {.item = "km", .Table = "tbl_fahrzeug", .value = 100, .Operator = cls_item_value.Operator_Type.Greater_Than}})
        Assert.Equal("Hamburg", dt.Rows.Cast(Of DataRow).Single()("ziel"))
    End Sub

    <Fact>
    Public Sub ScalarsAndAggregates()
        prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        prf_add("Crafter", 200)
        Dim aktiv As New List(Of cls_item_value) From {prf_where("aktiv", True)}
        ' The aktiv rows are Actros and Crafter, so the count is 2.
        Assert.Equal(2, CType(db, IDatabase).pus_Select_Count("tbl_fahrzeug", aktiv))
        Assert.Equal(3, db.puf_select_aggregate(Of Integer)("id", "tbl_fahrzeug", Nothing, IDatabase.aggregate_type.count))
        ' The aktiv rows sum to 120 + 200 = 320, and their average below is 320 / 2 = 160.
        Assert.Equal(320, db.puf_select_aggregate(Of Integer)("km", "tbl_fahrzeug", aktiv, IDatabase.aggregate_type.sum))
        Assert.Equal(80, db.puf_select_aggregate(Of Integer)("km", "tbl_fahrzeug", Nothing, IDatabase.aggregate_type.min))
        Assert.Equal(200, db.puf_select_aggregate(Of Integer)("km", "tbl_fahrzeug", Nothing, IDatabase.aggregate_type.max))
        Assert.Equal(160.0, db.puf_select_aggregate(Of Double)("km", "tbl_fahrzeug", aktiv, IDatabase.aggregate_type.avg))
        ' Here the filter entry supplies the @km parameter of hand-written SQL. Only Berlingo has
        ' km below 100.
        Assert.Equal("Berlingo", db.puf_get_scalar(Of String)("SELECT Name FROM tbl_fahrzeug WHERE km < @km", New List(Of cls_item_value) From {prf_where("@km", 100)}))
    End Sub

    <Fact>
    Public Sub FillDataTable_ByColumnsAndByCommand()
        prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        ' km <= 100 leaves Berlingo alone, so row 0 carries 80.
        Dim dt = db.puf_fill_datatable(New List(Of String) From {"Name", "km"}, "tbl_fahrzeug", New List(Of cls_item_value) From {prf_where("km", 100, cls_item_value.Operator_Type.Less_Equals)})
        Assert.Equal(80, dt.Rows(0)("km"))
        ' The test project cannot name SqlCommand (System.Data has one too), so it takes the library's type.
        Dim cmd As Object = Activator.CreateInstance(GetType(Database_Mssql).Assembly.GetType("System.Data.SqlClient.SqlCommand"))
        ' The command is late-bound through Object. TOP(1) is rewritten to LIMIT 1, and with km
        ' descending over the two rows it yields Actros.
        cmd.CommandText = "SELECT TOP(1) * FROM tbl_fahrzeug ORDER BY km DESC"
        dt = db.puf_fill_datatable(cmd)
        Assert.Equal("Actros", dt.Rows.Cast(Of DataRow).Single()("Name"))
        Assert.IsType(Of Guid)(dt.Rows(0)("id"))
    End Sub

    <Fact>
    Public Sub Delete_ByKeyNamesAndByParameterList()
        Dim a = prf_add("Actros", 120)
        prf_add("Berlingo", 80)
        prf_add("Crafter", 200)
        ' A key name starting with N must not be clipped.
        db.pus_delete_class(a, "tbl_fahrzeug", New List(Of String) From {"Name"})
        ' The call above deleted Actros by its Name. km < 100 then deletes only Berlingo, so the
        ' returned count is 1.
        Assert.Equal(1, db.puf_delete_class("tbl_fahrzeug", New List(Of cls_item_value) From {prf_where("km", 100, cls_item_value.Operator_Type.Less_Than)}))
        Assert.Equal("Crafter", prf_namen())
        ' An empty key list is expected to throw a plain Exception carrying this message.
        Dim ex = Assert.Throws(Of Exception)(Sub() db.pus_delete_class(a, "tbl_fahrzeug", New List(Of String)))
        Assert.Equal("IDList is empty.", ex.Message)
    End Sub

    <Fact>
    Public Sub ChangeLog_IncrementalFillAppliesOtherUsersChanges()
        Dim a = prf_add("Actros", 120)
        Dim b = prf_add("Berlingo", 80)
        Dim lst As New List(Of cls_fahrzeug)
        ' The full fill returns a stamp that the later incremental fills start from.
        Dim stamp As Date = db.puf_fill_class(lst, "tbl_fahrzeug")
        Assert.Equal(2, lst.Count)
        ' A second object on the same file, under a new user GUID, makes the following changes
        ' belong to another user.
        Dim dbB As New Database_Mssql("Data Source=" + file, Guid.NewGuid)
        prf_add("Crafter", 200, dbB, True)
        b.km = 95
        dbB.pus_save_class(b, "tbl_fahrzeug", Nothing, Nothing, False, logChanges:=True)
        dbB.pus_delete_class(a, "tbl_fahrzeug", New List(Of String) From {"id"}, True)
        ' This change is logged under db's own user.
        prf_add("Eigener", 1, db, True)
        Threading.Thread.Sleep(20)
        Dim filter As List(Of cls_item_value) = Nothing
        ' The incremental fill from stamp is expected to apply the other user's insert, update and
        ' delete to lst. It should leave out Eigener, which db's own user saved.
        stamp = db.puf_fill_class(lst, "tbl_fahrzeug", ParamList:=filter, timestamp:=stamp)
        Assert.Equal("Berlingo 95,Crafter 200", String.Join(",", lst.OrderBy(Function(f) f.Name).Select(Function(f) f.Name & " " & f.km)))
        ' Four logged changes: Crafter's insert, Berlingo's update, Actros's delete and Eigener's
        ' insert.
        Assert.Equal(4, CType(db, IDatabase).pus_Select_Count(Database_Mssql.tbl_sys_changelog, Nothing))
        ' The returned stamp lies within a minute either side of the current time.
        Assert.True(stamp > Date.Now.AddMinutes(-1) AndAlso stamp < Date.Now.AddMinutes(1))
        ' Der nächste Abgleich mit derselben Liste findet die nächste Änderung.
        b.km = 90
        ' Passing the stamp from the previous incremental fill must still find this one update,
        ' from km 95 to 90.
        dbB.pus_save_class(b, "tbl_fahrzeug", Nothing, Nothing, False, logChanges:=True)
        Threading.Thread.Sleep(20)
        db.puf_fill_class(lst, "tbl_fahrzeug", ParamList:=filter, timestamp:=stamp)
        Assert.Equal(90, lst.Single(Function(f) f.Name = "Berlingo").km)
    End Sub

    <Fact>
    Public Sub ItemValueAdd_KeepsValueWhenAscending()
        Dim lst As New List(Of cls_item_value)
        ' With Ascending True, the entry keeps the value 5 and also records the ordering flag.
        cls_item_value.puss_value_add(lst, "km", 5, True)
        Assert.Equal(5, lst(0).value)
        Assert.True(lst(0).Ascending)
    End Sub

    ''' <summary>
    ''' A cls_functions subclass with a Short and an enum property, used by the Clear test.
    ''' </summary>
    Private Class cls_zaehler
        Inherits cls_functions
        Public Property anzahl As Short
        Public Property tag As DayOfWeek
    End Class

    <Fact>
    Public Sub Clear_ResetsShortAndEnumProperties()
        Dim z As New cls_zaehler With {.anzahl = 5, .tag = DayOfWeek.Friday}
        ' Clear is expected to reset the Short to 0 and the enum to Sunday, the DayOfWeek member
        ' with value 0.
        z.Clear()
        Assert.Equal(0S, z.anzahl)
        Assert.Equal(DayOfWeek.Sunday, z.tag)
    End Sub
End Class
