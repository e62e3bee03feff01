' Maps .NET objects to SQL Server tables by reflection: it builds parameterized SELECT, INSERT,
' UPDATE and DELETE text from property names, runs it on connections opened from conn_str, and
' copies result columns back into properties whose names match ignoring case. Every filter goes
' through prf_create_where, which numbers parameters @Param1, @Param2 and so on, and can continue
' numbering after the SET parameters of an UPDATE. Writes can log a row to tbl_sys_changelog with
' the server time and id_user. puf_fill_class, given a timestamp, replays other users' log rows to
' bring a list up to date. For objects derived from cls_functions, isNew and isChanged choose
' between insert and update, and pus_AcceptChanges resets them after loads and saves.
Imports System.Data.SqlClient

Public Class Database_Mssql
    Implements IDatabase

#Region "Constructors"

    ''' <summary>
    ''' Leaves conn_str unset, so it must be assigned before any query, because every operation
    ''' opens its connection from conn_str.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' _conn_str is the backing field of the conn_str auto-property, so it already holds Conn_Str
    ''' when the SqlConnection is built. A Guid compared with Nothing is compared with Guid.Empty,
    ''' so id_user stays unset when the empty Guid is passed.
    ''' </summary>
    Public Sub New(Conn_Str As String, _id_user As Guid)
        Me.conn_str = Conn_Str
        conn = New SqlConnection(_conn_str)
        If _id_user <> Nothing Then Me.id_user = _id_user
    End Sub
    ''' <summary>
    ''' Same as the two-argument constructor, but it also names the connection through ConnName.
    ''' </summary>
    Public Sub New(_Conn_str As String, _ConnName As String, _id_user As Guid)
        conn_str = _Conn_str
        conn = New SqlConnection(_Conn_str)
        ConnName = _ConnName
        If _id_user <> Nothing Then Me.id_user = _id_user
    End Sub
#End Region

#Region "Properties"
    Public Shared Property Connections As List(Of Database_Mssql)

    Public Property ConnName As String Implements IDatabase.ConnName

    ''' <summary>
    ''' Every query and command in this class runs on a new SqlConnection built from this string.
    ''' </summary>
    Public Property conn_str As String Implements IDatabase.conn_str

    ''' <summary>
    ''' Attached to SELECT commands by the builders, but puf_fill_datatable replaces it with a fresh
    ''' connection from conn_str before running them.
    ''' </summary>
    Public Property conn As SqlConnection Implements IDatabase.conn

    ''' <summary>
    ''' Table that receives the change log rows written by puf_log_changes and read back by the
    ''' incremental branch of puf_fill_class.
    ''' </summary>
    Public Const tbl_sys_changelog As String = "tbl_sys_changelog"
    ''' <summary>
    ''' Stamped on every change log row written here. The incremental fill skips log rows whose
    ''' id_user equals this value, so a client does not replay its own writes.
    ''' </summary>
    Public Property id_user As Guid Implements IDatabase.id_user
#End Region

#Region "Sub"
    ''' <summary>
    ''' Loads one object by building a SELECT from its own properties, filtered by _PKList, and
    ''' copies only the first result row into it.
    ''' </summary>
    Public Sub LoadClass(Of T As {cls_functions, New})(ByRef _Cls As T, _Table As String, _PKList As List(Of cls_item_value), Optional _IgnoreList As List(Of String) = Nothing, Optional OrderList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.LoadClass
        Try

            ' Columns come from the runtime type of _Cls, so a derived instance also selects its
            ' derived properties.
            Dim tp As Type = _Cls.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, _Table, _IgnoreList, _PKList, OrderList, ORList)

            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateObjectFromDatatable(_Cls, dt)
            End If

            ' Runs even when no row matched, so a missing record still ends up marked unchanged
            ' with its previous property values.
            _Cls.pus_AcceptChanges()
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs a command built by the caller and appends one T per result row to lst, which is not
    ''' cleared first.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef lst As List(Of T), cmd As SqlCommand, Optional IgnoreList As List(Of String) = Nothing) Implements IDatabase.pus_fill_class
        Try
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs a command built by the caller and copies the first row into cls; with no rows, cls is
    ''' left as it was.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef cls As T, cmd As SqlCommand, Optional IgnoreList As List(Of String) = Nothing) Implements IDatabase.pus_fill_class
        Try
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateObjectFromDatatable(cls, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills cls from the first row of a multi-table query built by prf_create_inner_join. That
    ''' command has no connection until puf_fill_datatable attaches one.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef cls As T, ColumnList As List(Of cls_item_value), JoinTables As List(Of cls_inner_join), IDList As List(Of cls_item_value), Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) Implements IDatabase.pus_fill_class
        Try
            Dim cmd As SqlCommand = prf_create_inner_join(ColumnList, JoinTables, IDList, Orderlist, ORList)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateObjectFromDatatable(cls, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Each property accepted by pusf_check_valid_dbtyp and not in IgnoreList becomes a selected
    ''' column, IDList and ORList become the WHERE clause, and the first row is copied back. Unlike
    ''' the cls_functions overloads, the change flags are not touched.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef obj As T, table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional OrderList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) Implements IDatabase.pus_fill_class
        Try

            Dim tp As Type = obj.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, IgnoreList, IDList, OrderList, ORList)

            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateObjectFromDatatable(obj, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads at most NumberOfRecords rows: the count reaches prf_create_fill_cmd, which writes
    ''' TOP(n). Without an Orderlist, no ORDER BY decides which rows TOP keeps.
    ''' </summary>
    Public Sub lstFillTop(Of t As New)(ByRef lst As List(Of t), table As String, NumberOfRecords As Integer, Optional IDList As List(Of cls_item_value) = Nothing, Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True) Implements IDatabase.lstFillTop
        Try
            If clearList Then lst.Clear()

            ' Columns come from the list's element type, not from existing items, so this also
            ' works on an empty list.
            Dim tp As Type = lst.GetType.GetGenericArguments()(0)
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, Nothing, IDList, Orderlist, ORList, NumberOfRecords)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same fill as the generic overload, then marks obj as existing and unchanged even when no row
    ''' matched. A later prs_save_class therefore neither inserts nor updates it until a property
    ''' changes.
    ''' </summary>
    Public Sub pus_fill_class(ByRef obj As cls_functions, table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional OrderList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) Implements IDatabase.pus_fill_class

        Try

            Dim tp As Type = obj.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, IgnoreList, IDList, OrderList, ORList)

            Dim dt As DataTable = puf_fill_datatable(cmd)
            If dt IsNot Nothing Then
                CreateObjectFromDatatable(obj, dt)
            End If

            obj.isChanged = False
            obj.isNew = False
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Shorthand for the fill above with no ignore, order or OR lists; lst_id alone supplies the
    ''' AND-joined filter.
    ''' </summary>
    Public Sub pus_fill_class(ByRef cls As cls_functions, table As String, lst_id As List(Of cls_item_value)) Implements IDatabase.pus_fill_class
        Try

            Dim tp As Type = cls.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, Nothing, lst_id)

            Dim dt As DataTable = puf_fill_datatable(cmd)
            If dt IsNot Nothing Then
                CreateObjectFromDatatable(cls, dt)
            End If

            cls.isChanged = False
            cls.isNew = False
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clears lst unless clearList is False, then appends one T per row returned by the caller's
    ''' command.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef lst As List(Of T), cmd As SqlCommand, Optional clearList As Boolean = True) Implements IDatabase.pus_fill_class
        Dim _conn As New SqlConnection(_conn_str)

        Try
            If clearList Then lst.Clear()

            Dim dt As DataTable = puf_fill_datatable(cmd)
            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' List fill driven by T's properties: it selects every valid, non-ignored property FROM table,
    ''' with IDList as AND filters, ORList as one OR group and Orderlist as ORDER BY.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef lst As List(Of T), table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True) Implements IDatabase.pus_fill_class
        Try
            If clearList Then lst.Clear()

            Dim tp As Type = lst.GetType.GetGenericArguments()(0)
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, IgnoreList, IDList, Orderlist, ORList)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' List version of the join fill. Rows map to T's properties by column name, and existing items
    ''' stay when clearList is False.
    ''' </summary>
    Public Sub pus_fill_class(Of T As {New})(ByRef lst As List(Of T), ColumnList As List(Of cls_item_value), JoinTables As List(Of cls_inner_join), IDList As List(Of cls_item_value), Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True) Implements IDatabase.pus_fill_class
        Try
            If clearList Then lst.Clear()
            Dim cmd As SqlCommand = prf_create_inner_join(ColumnList, JoinTables, IDList, Orderlist, ORList)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The element type is cls_functions itself, so columns come from cls_functions' own properties
    ''' and each new item is a cls_functions instance. Afterwards every item in lst has its changes
    ''' accepted, including items kept with clearList False.
    ''' </summary>
    Public Sub pus_fill_class(ByRef lst As List(Of cls_functions), table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional OrderList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True) Implements IDatabase.pus_fill_class
        Try
            If clearList Then lst.Clear()

            Dim tp As Type = lst.GetType.GetGenericArguments()(0)
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, IgnoreList, IDList, OrderList, ORList)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
            For Each item As cls_functions In lst
                item.pus_AcceptChanges()
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Identical in behavior to the generic table-based pus_fill_class list overload, exposed under
    ''' its own name.
    ''' </summary>
    Public Sub pus_fill_list(Of T As {New})(ByRef lst As List(Of T), table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True) Implements IDatabase.pus_fill_list
        Try
            If clearList Then lst.Clear()

            Dim tp As Type = lst.GetType.GetGenericArguments()(0)
            Dim propInfo As System.Reflection.PropertyInfo() = tp.GetProperties()

            Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table, IgnoreList, IDList, Orderlist, ORList)
            Dim dt As DataTable = puf_fill_datatable(cmd)

            If dt IsNot Nothing Then
                CreateListFromDatatable(lst, dt)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    Public Sub pus_delete_class(Of T)(lst As List(Of T), table As String, IDList As List(Of String), Optional logChanges As Boolean = False) Implements IDatabase.pus_delete_class
        Dim _conn As New SqlConnection(_conn_str)

        Try

            Dim commandStr As String = "DELETE FROM " + table + " WHERE "
            Dim param As String = ""
            Dim ParamValue As Integer = 1
            Dim cmd As SqlCommand

            ' Rejected up front, because the WHERE clause is built only from IDList.
            If IDList Is Nothing Then
                Throw New Exception("IDList is empty.")
            Else
                If IDList.Count = 0 Then
                    Throw New Exception("IDList is empty.")
                End If
            End If

            For counter As Integer = 0 To IDList.Count - 1
                ' For IDList {"id","type"} this builds "id = @Param1 AND type = @Param2 AND ". The
                ' column names are not bracketed here.
                param += IDList(counter) + " = @Param" + ParamValue.ToString + " AND "
                ParamValue = ParamValue + 1
            Next

            ' Each TrimEnd strips every trailing copy of one character, in the order space, D, N,
            ' A. This removes the final " AND" and leaves the space before it, for example "id =
            ' @Param1 AND " becomes "id = @Param1 ".
            param = param.TrimEnd(" ").TrimEnd("D").TrimEnd("N").TrimEnd("A")
            commandStr += param

            cmd = New SqlCommand(commandStr, _conn)

            Dim propInfo As System.Reflection.PropertyInfo() = lst.GetType.GetGenericArguments()(0).GetProperties()

            ParamValue = 1

            If _conn.State = ConnectionState.Closed Then
                _conn.Open()
            End If

            For Each item As T In lst
                ' Parameters are cleared here and ParamValue is reset after each execution, so the
                ' same command text is reused with the next item's key values.
                cmd.Parameters.Clear()
                For counter As Integer = 0 To IDList.Count - 1
                    For Each pinfo As System.Reflection.PropertyInfo In propInfo
                        If pinfo.Name.ToLower = IDList.Item(counter).ToLower Then
                            cmd.Parameters.AddWithValue("@Param" & ParamValue, pusf_check_Nothing(pinfo.GetValue(item, Nothing)))
                            ParamValue += 1
                            Exit For
                        End If
                    Next
                Next
                cmd.ExecuteNonQuery()
                ParamValue = 1

                ' Change log rows are never logged themselves. For other types, a delete entry
                ' keyed on the item's id property is written after its row is removed.
                If Not TypeOf (item) Is cls_changelog Then
                    If logChanges Then
                        puf_log_changes(item, table, IDatabase.action_type.delete)
                    End If
                End If
            Next

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        Finally
            If _conn.State = ConnectionState.Open Then
                _conn.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete: it builds the same command text as the list overload and runs it once,
    ''' on a connection scoped by Using.
    ''' </summary>
    Public Sub pus_delete_class(Of T)(obj As T, table As String, IDList As List(Of String), Optional logChanges As Boolean = False) Implements IDatabase.pus_delete_class
        Try

            Dim commandStr As String = "DELETE FROM " + table + " WHERE "
            Dim param As String = ""
            Dim ParamValue As Integer = 1
            Dim cmd As SqlCommand

            If IDList Is Nothing Then
                Throw New Exception("IDList is empty.")
            Else
                If IDList.Count = 0 Then
                    Throw New Exception("IDList is empty.")
                End If
            End If

            For counter As Integer = 0 To IDList.Count - 1
                param += IDList(counter) + " = @Param" + ParamValue.ToString + " AND "
                ParamValue = ParamValue + 1
            Next

            param = param.TrimEnd(" ").TrimEnd("D").TrimEnd("N").TrimEnd("A")
            commandStr += param

            Using _conn As New SqlConnection(conn_str)
                cmd = New SqlCommand(commandStr, _conn)

                Dim propInfo As System.Reflection.PropertyInfo() = obj.GetType.GetProperties()

                ParamValue = 1

                For counter As Integer = 0 To IDList.Count - 1
                    For Each pinfo As System.Reflection.PropertyInfo In propInfo
                        If pinfo.Name.ToLower = IDList.Item(counter).ToLower Then
                            cmd.Parameters.AddWithValue("@Param" & ParamValue, pusf_check_Nothing(pinfo.GetValue(obj, Nothing)))
                            ParamValue += 1
                            Exit For
                        End If
                    Next
                Next

                _conn.Open()
                cmd.ExecuteNonQuery()
                If Not TypeOf (obj) Is cls_changelog Then
                    If logChanges Then
                        puf_log_changes(obj, table, IDatabase.action_type.delete)
                    End If
                End If
            End Using
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Synchronizes lst with table and returns the server time, which the caller passes as
    ''' timestamp on the next call. Without a timestamp it reloads everything; with one it replays
    ''' log entries written by other users since then. The log window is timestamp &lt;= t &lt;
    ''' returned time, so consecutive calls cover adjacent windows with no overlap or gap.
    ''' </summary>
    Public Function puf_fill_class(Of T As {New})(ByRef lst As List(Of T), table As String, Optional IgnoreList As List(Of String) = Nothing, Optional ByRef ParamList As List(Of cls_item_value) = Nothing, Optional timestamp As DateTime = Nothing) As DateTime Implements IDatabase.puf_fill_class
        Try
            ' A scratch instance supplies the property list for the full-download SELECT and the
            ' id lookup.
            Dim cls As New T
            Dim propInfo As System.Reflection.PropertyInfo() = cls.GetType.GetProperties()

            Dim tmp_date As DateTime

            'Incremental Download
            If timestamp <> Nothing Then

                ' The server clock, not the client's, bounds the window, so the bound and the log
                ' timestamps come from one clock.
                Dim dbtime As DateTime = puf_get_database_time()
                tmp_date = dbtime

                ' T needs a public property named id (any case) whose value parses as a Guid.
                ' Without it, the incremental branch changes nothing and only returns the new
                ' time.
                Dim pInfo = cls.GetType.GetProperty("id", System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                Dim changelog As New cls_changelog
                Dim pInfo_Id_data As System.Reflection.PropertyInfo = changelog.GetType.GetProperty("Id_data", System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)


                If pInfo IsNot Nothing Then
                    'fill changelog from last sync
                    Dim lstID As New List(Of cls_item_value)
                    ' Filter on this table's entries whose timestamp lies in [timestamp, dbtime)
                    ' and whose id_user differs from this instance's.
                    lstID.Add(New cls_item_value With {.item = "table", .value = table})
                    lstID.Add(New cls_item_value With {.item = "timestamp", .value = timestamp, .Operator = cls_item_value.Operator_Type.Greater_Equals})
                    lstID.Add(New cls_item_value With {.item = "timestamp", .value = dbtime, .Operator = cls_item_value.Operator_Type.Less_Than})
                    lstID.Add(New cls_item_value With {.item = "id_user", .value = Me.id_user, .Operator = cls_item_value.Operator_Type.Not_Equal})

                    Dim orlist As New List(Of cls_item_value)
                    ' Sorted by action ascending and newest first within each action; the replay
                    ' below applies entries in this order.
                    orlist.Add(New cls_item_value With {.item = "action", .Ascending = True})
                    orlist.Add(New cls_item_value With {.item = "timestamp", .Ascending = False})

                    Dim lstCL As New List(Of cls_changelog)
                    ' The named arguments select the generic table-based list overload, so log
                    ' rows are read through the same reflection mapping as data rows.
                    pus_fill_class(lstCL, tbl_sys_changelog, IDList:=lstID, Orderlist:=orlist, clearList:=True)

                    'create single objects
                    Dim cl_IDList As New cls_item_value With {.item = "id"}
                    If ParamList Is Nothing Then
                        ParamList = New List(Of cls_item_value)
                    End If
                    ' ParamList is ByRef, so this "id" entry is taken out of the caller's list
                    ' again after the fetches. Its value is overwritten for each changelog entry
                    ' before the fetch.
                    ParamList.Add(cl_IDList)
                    ' Holds one freshly loaded object per log entry, in log order. For a row
                    ' deleted since, the query finds nothing and the object keeps the defaults of
                    ' New T.
                    Dim lst_of_single_objects As New List(Of T)

                    For Each cl As cls_changelog In lstCL
                        ' Only the value of the shared id filter changes per entry, so the
                        ' caller's other ParamList filters apply to every fetch.
                        cl_IDList.value = cl.Id_data
                        Dim cls_sing As New T
                        pus_fill_class(cls_sing, table, IgnoreList, ParamList)
                        lst_of_single_objects.Add(cls_sing)

                    Next
                    ' Only the temporary id filter is removed, so a ParamList passed as Nothing
                    ' comes back as an empty list.
                    ParamList.Remove(cl_IDList)


                    'create
                    For Each cls_changelog As cls_changelog In lstCL
                        ' Inserts add the fetched object, and deletes remove the matching list
                        ' item. Updates copy the fetched values into the matching existing item,
                        ' so lst keeps the same object references.
                        Select Case cls_changelog.Action
                            Case IDatabase.action_type.insert
                                For Each obj As T In lst_of_single_objects
                                    Dim val_changelog = pInfo_Id_data.GetValue(cls_changelog)
                                    Dim val_obj = pInfo.GetValue(obj)

                                    ' Ids are compared as Guids parsed from their string forms, so
                                    ' both Guid and string id properties work; a value that is not
                                    ' a Guid throws.
                                    If Guid.Parse(val_changelog.ToString) = Guid.Parse(val_obj.ToString) Then
                                        lst.Add(obj)
                                        Exit For
                                    End If
                                Next
                            Case IDatabase.action_type.update
                                For Each objList As T In lst
                                    Dim val_changelog = pInfo_Id_data.GetValue(cls_changelog)
                                    Dim val_objList = pInfo.GetValue(objList)

                                    If Guid.Parse(val_changelog.ToString) = Guid.Parse(val_objList.ToString) Then
                                        'get single object
                                        For Each singObj As T In lst_of_single_objects
                                            Dim val_singObj = pInfo.GetValue(singObj)

                                            If Guid.Parse(val_objList.ToString) = Guid.Parse(val_singObj.ToString) Then
                                                'clone objectList
                                                prs_clone_properties(objList, singObj)

                                                Exit For
                                            End If
                                        Next
                                    End If
                                Next
                            Case IDatabase.action_type.delete
                                For Each obj As T In lst
                                    Dim val_changelog = pInfo_Id_data.GetValue(cls_changelog)
                                    Dim val_obj = pInfo.GetValue(obj)

                                    If Guid.Parse(val_changelog.ToString) = Guid.Parse(val_obj.ToString) Then
                                        ' Exit For right after Remove ends the For Each before it
                                        ' advances over the changed list, which List(Of T) would
                                        ' reject with an exception.
                                        lst.Remove(obj)
                                        Exit For
                                    End If
                                Next
                        End Select
                    Next

                End If
            Else
                ' Full download: lst is always cleared, ParamList is the only filter, and no TOP
                ' or ORDER BY is applied.
                lst.Clear()
                ' The time is read before the SELECT, so a change committed during the load also
                ' falls inside the next incremental window.
                Dim dbtime As DateTime = puf_get_database_time()
                tmp_date = dbtime

                'Complete Download
                Dim cmd As SqlCommand = prf_create_fill_cmd(conn, propInfo, table,
                                                            IgnoreList, ParamList, Nothing, Nothing, -1)
                Dim dt As DataTable = puf_fill_datatable(cmd)
                If dt IsNot Nothing Then
                    CreateListFromDatatable(lst, dt)
                End If
            End If

            ' tmp_date holds the server time read in whichever branch ran.
            Return tmp_date
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies every public property value of cloneObject onto mainObj by reflection, so mainObj
    ''' keeps its identity but takes the fresh values.
    ''' </summary>
    Private Sub prs_clone_properties(Of T)(ByRef mainObj As T, cloneObject As T)
        Try
            For Each pInfo As System.Reflection.PropertyInfo In mainObj.GetType.GetProperties
                pInfo.SetValue(mainObj, pInfo.GetValue(cloneObject))
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds one new T per row and sets each property whose name matches a column, ignoring case.
    ''' Columns without a property are skipped, and values pass through pusf_check_DBNULL before
    ''' assignment. Rows are appended, so any earlier items in lst remain.
    ''' </summary>
    Public Shared Sub CreateListFromDatatable(Of T As {New})(ByRef lst As List(Of T), dt As DataTable)
        Try

            Dim tmp As T
            For Each row As DataRow In dt.Rows
                tmp = New T

                For Each col As DataColumn In row.Table.Columns
                    Dim pInfo As System.Reflection.PropertyInfo = tmp.GetType.GetProperty(col.ColumnName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

                    If pInfo IsNot Nothing Then

                        pInfo.SetValue(tmp, pusf_check_DBNULL(row(col)), Nothing)
                    End If
                Next

                lst.Add(tmp)
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the first row of dt into cls; an empty table leaves cls unchanged.
    ''' </summary>
    Public Shared Sub CreateObjectFromDatatable(Of T As {New})(ByRef cls As T, dt As DataTable)

        Dim col_name As String = Nothing

        Try
            If dt.Rows.Count > 0 Then
                For Each col As DataColumn In dt.Rows(0).Table.Columns
                    col_name = col.ColumnName
                    Dim pInfo As System.Reflection.PropertyInfo = cls.GetType.GetProperty(col.ColumnName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

                    If pInfo IsNot Nothing Then
                        Try
                            pInfo.SetValue(cls, pusf_check_DBNULL(dt.Rows(0).Item(col)), Nothing)
                        Catch ex As Exception
                            'Automatically create Boolean 
                            Try
                                ' If direct assignment fails, the value is retried as CInt and
                                ' then as CBool. For example, a bit True bound for an Integer
                                ' property becomes CInt(True) = -1, and an integer 1 bound for a
                                ' Boolean property fails as CInt and succeeds as CBool(1) = True.
                                ' If all three attempts fail, the last error propagates.
                                pInfo.SetValue(cls, pusf_check_DBNULL(CInt(dt.Rows(0).Item(col))), Nothing)
                            Catch ex2 As Exception
                                pInfo.SetValue(cls, pusf_check_DBNULL(CBool(dt.Rows(0).Item(col))), Nothing)
                            End Try


                        End Try

                    End If

                Next
            End If

        Catch ex As Exception
            ' col_name still holds the column that was being assigned when the failure happened,
            ' so it is visible at the rethrow.
            Dim ImportantVariable As String = col_name
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs cmd on a new connection from conn_str and replaces any connection already set on cmd.
    ''' Unlike most methods here, it reports failure by returning False instead of rethrowing.
    ''' </summary>
    Public Function puf_execute_cmd(cmd As SqlCommand) As Boolean Implements IDatabase.puf_execute_cmd
        Try

            Using _conn As New SqlConnection(conn_str)

                cmd.Connection = _conn
                _conn.Open()
                cmd.ExecuteNonQuery()

            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function puf_select_aggregate(Of T)(column As String, table As String, ParamList As List(Of cls_item_value), aggregate As IDatabase.aggregate_type) As T Implements IDatabase.puf_select_aggregate
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()
                Dim commandString As String = "SELECT "
                Dim cmd As New SqlCommand

                Select Case aggregate
                    Case IDatabase.aggregate_type.sum
                        commandString += "SUM(" + column + ") "
                    Case IDatabase.aggregate_type.min
                        commandString += "MIN(" + column + ") "
                    Case IDatabase.aggregate_type.max
                        commandString += "MAX(" + column + ") "
                    Case IDatabase.aggregate_type.count
                        commandString += "COUNT(" + column + ") "
                    Case IDatabase.aggregate_type.avg
                        commandString += "AVG(" + column + ") "
                End Select

                commandString += " FROM " + table

                'Where 
                commandString += prf_create_where(ParamList, cmd)

                cmd.CommandText = commandString
                cmd.Connection = _conn

                Return pusf_check_DBNULL(cmd.ExecuteScalar())
            End Using
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' [new] applies to every item: all are inserted or all are updated, in one connection, without
    ''' checking isNew or isChanged. For an update the IDList values are taken from each item's own
    ''' key properties, as in the cls_functions overloads below.
    ''' </summary>
    Public Sub pus_save_class(Of T)(ByRef lst As List(Of T), table As String, IgnoreList As List(Of String), IDList As List(Of cls_item_value), [new] As Boolean, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.pus_save_class
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()

                For Each item As T In lst
                    If [new] Then
                        prs_create_insert(_conn, item, table, IgnoreList, logChanges, False)
                    ElseIf [new] = False Then
                        prs_set_key_values(item, IDList)
                        prs_create_update(_conn, item, table, IgnoreList, IDList, ORList, logChanges)
                    End If
                Next
            End Using
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' For each item, copies its key property values into the shared IDList, looking them up by
    ''' exact-case name, then saves the item through prs_save_class. The caller's IDList is left
    ''' holding the last item's key values.
    ''' </summary>
    Public Sub pus_save_class(lst As IEnumerable(Of cls_functions), table As String, IgnoreList As List(Of String), IDList As List(Of cls_item_value), Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.pus_save_class
        Try
            For Each item As cls_functions In lst
                For i As Integer = 0 To IDList.Count - 1
                    IDList.Item(i).value = item.GetType.GetProperty(IDList(i).item).GetValue(item)
                Next
                prs_save_class(item, table, IgnoreList, IDList, ORList, logChanges)
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Turns the key column names into an IDList once. For each item it then fills that list's
    ''' values with prs_set_key_values and saves the item through prs_save_class.
    ''' </summary>
    Public Sub pus_save_class(lst As IEnumerable(Of cls_functions), table As String, IgnoreList As List(Of String), IDList_Str As List(Of String), Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.pus_save_class
        Try
            Dim IDList As New List(Of cls_item_value)
            If IDList_Str IsNot Nothing Then
                Dim str As String
                For Each str In IDList_Str
                    IDList.Add(New cls_item_value With {.item = str})
                Next
            End If


            For Each item As cls_functions In lst
                prs_set_key_values(item, IDList)
                prs_save_class(item, table, IgnoreList, IDList, ORList, logChanges)
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' IDList is used exactly as given, so for an update its values must already identify obj's
    ''' row.
    ''' </summary>
    Public Sub pus_save_class(Of T)(ByRef obj As T, table As String, IgnoreList As List(Of String), IDList As List(Of cls_item_value), [new] As Boolean, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.pus_save_class
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()
                If [new] Then
                    prs_create_insert(_conn, obj, table, IgnoreList, logChanges)
                ElseIf [new] = False Then
                    prs_create_update(_conn, obj, table, IgnoreList, IDList, ORList, logChanges)
                End If
            End Using

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Saves one object: isNew selects INSERT (optionally with IDENTITY_INSERT on) or an UPDATE
    ''' keyed by _PKList, and the changes are then accepted. Errors are not rethrown; they come back
    ''' in the Response with Sucessful False and Ex set.
    ''' </summary>
    Public Function SaveClass(Of T As {cls_functions})(ByRef _Cls As T, _Table As String, Optional _PKList As List(Of cls_item_value) = Nothing, Optional _IgnoreList As List(Of String) = Nothing, Optional logChanges As Boolean = False, Optional _IdendityInsert As Boolean = False) As Response Implements IDatabase.SaveClass
        Dim re As New Response
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()

                If _Cls.isNew Then
                    prs_create_insert(_conn, _Cls, _Table, _IgnoreList, logChanges, _IdendityInsert)
                ElseIf _Cls.isNew = False Then
                    ' The update runs even when isChanged is False, unlike prs_save_class.
                    prs_create_update(_conn, _Cls, _Table, _IgnoreList, _PKList, Nothing, logChanges)
                End If

                _Cls.pus_AcceptChanges()
            End Using

            Return re
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)

            re.Sucessful = False
            re.Ex = ex

            Return re
        End Try
    End Function

    ''' <summary>
    ''' isNew selects insert or update. The update runs whether or not isChanged is set, and the
    ''' change flags are left as they were.
    ''' </summary>
    Public Sub pus_save_class(Of T As {cls_functions})(ByRef obj As T, table As String, IgnoreList As List(Of String), IDList As List(Of cls_item_value), Optional logChanges As Boolean = False) Implements IDatabase.pus_save_class
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()
                If obj.isNew Then
                    prs_create_insert(_conn, obj, table, IgnoreList, logChanges)
                ElseIf obj.isNew = False Then
                    prs_create_update(_conn, obj, table, IgnoreList, IDList, Nothing, logChanges)
                End If
            End Using

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to prs_save_class, which writes only new or changed objects; Accept_changes clears
    ''' the flags afterwards.
    ''' </summary>
    Public Sub pus_save_class(obj As cls_functions, table As String, Optional IgnoreList As List(Of String) = Nothing, Optional IDList As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False, Optional Accept_changes As Boolean = False) Implements IDatabase.pus_save_class
        Try
            prs_save_class(obj, table, IgnoreList, IDList, ORList, logChanges, Accept_changes)
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    Private Sub prs_create_update(Of T)(ByRef conn As SqlConnection,
                                        obj As T,
                                        table As String,
                                        Optional IgnoreList As List(Of String) = Nothing,
                                        Optional IDList As List(Of cls_item_value) = Nothing,
                                        Optional ORList As List(Of List(Of cls_item_value)) = Nothing,
                                        Optional logChanges As Boolean = False)
        Try

            ' bt exists only to supply the Byte() type for the comparison below.
            Dim bt(0) As Byte

            Dim commandstring As String = "UPDATE " + table + " SET "
            Dim where As String = " WHERE "

            Dim counter As Integer = 1

            Dim cmd As SqlCommand = New SqlCommand("", conn)

            Dim ty As Type = obj.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = ty.GetProperties()

            ' Without an IDList, the row is keyed on a property named id in any case. IDList is a
            ' local copy of the reference, so the caller's argument stays Nothing.
            If IDList Is Nothing Then

                IDList = New List(Of cls_item_value)
                For Each Item As Reflection.PropertyInfo In propInfo

                    If Item.Name.ToLower = "id" Then
                        IDList.Add(New cls_item_value With {
                           .item = "id",
                           .value = pusf_check_Nothing(Item.GetValue(obj, Nothing))})
                    End If
                Next

            End If

            For Each Item As Reflection.PropertyInfo In propInfo
                If prf_is_in_ignorelist(IgnoreList, Item.Name, IDList) = False Then
                    ' Byte() values get an explicit Binary parameter type instead of relying on
                    ' AddWithValue's type inference.
                    If Item.PropertyType Is bt.GetType Then
                        cmd.Parameters.Add("@Param" + counter.ToString, SqlDbType.Binary).Value = pusf_check_Nothing(Item.GetValue(obj, Nothing))
                        commandstring += "[" + Item.Name + "] = @Param" + counter.ToString + ","
                    Else
                        Dim As_Param As SqlParameter = cmd.Parameters.AddWithValue("@Param" + counter.ToString, pusf_check_Nothing(Item.GetValue(obj, Nothing)))

                        ' A value whose type pusf_check_valid_dbtyp rejects is dropped from the
                        ' SET list, but counter still advances. Parameter numbers can therefore
                        ' skip, which is fine because they only need to be unique.
                        If pusf_check_DBNULL(As_Param.Value) Is Nothing OrElse pusf_check_valid_dbtyp(As_Param.Value.GetType) Then
                            commandstring += "[" + Item.Name + "] = @Param" + counter.ToString + ","
                        Else
                            cmd.Parameters.Remove(As_Param)
                        End If
                    End If

                    counter = counter + 1
                End If
            Next

            ' Trim(",") drops the comma after the last SET entry.
            commandstring = commandstring.Trim(",")
            ' set_where True adds the WHERE keyword, and counter continues the numbering so key
            ' parameters never reuse a SET parameter's name.
            commandstring += prf_create_where(IDList, cmd, ORList, True, counter)

            cmd.CommandText = commandstring

            cmd.ExecuteNonQuery()

            ' Change log rows are not logged again. Other types log an update keyed on their id
            ' property when logChanges is set.
            If TypeOf (obj) Is cls_changelog Then

            ElseIf logChanges Then
                puf_log_changes(obj, table, IDatabase.action_type.update)
            End If

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    Private Sub prs_create_insert(Of T)(ByRef conn As SqlConnection,
                                        obj As T,
                                        table As String,
                                        Optional IgnoreList As List(Of String) = Nothing,
                                        Optional logChanges As Boolean = False,
                                        Optional IdentityInsert As Boolean = False)
        Try
            Dim bt(0) As Byte

            Dim AddSql As String = ""
            ' With IdentityInsert, the same batch switches IDENTITY_INSERT on before the insert
            ' and off after it, so explicit values can be written to an identity column.
            If IdentityInsert Then AddSql = "Set IDENTITY_INSERT " + table + " On;"
            Dim commandstring As String = AddSql + "INSERT INTO " + table + " ("
            Dim val As String = ") VALUES ("

            Dim counter As Integer = 0

            Dim cmd As New SqlCommand()
            Dim ty As Type = obj.GetType
            Dim propInfo As System.Reflection.PropertyInfo() = ty.GetProperties()

            cmd.Connection = conn

            For Each Item As Reflection.PropertyInfo In propInfo
                If prf_is_in_ignorelist(IgnoreList, Item.Name) = False Then
                    If Item.PropertyType Is bt.GetType Then

                        cmd.Parameters.Add("@Param" + counter.ToString, SqlDbType.Binary).Value = pusf_check_Nothing(Item.GetValue(obj, Nothing))
                        commandstring += "[" + Item.Name + "],"
                        val += "@Param" + counter.ToString + ","

                    Else
                        Dim as_param As SqlParameter = cmd.Parameters.AddWithValue("@Param" + counter.ToString, pusf_check_Nothing(Item.GetValue(obj, Nothing)))

                        ' Null values are always inserted. Non-null values are kept only when
                        ' pusf_check_valid_dbtyp accepts their runtime type; otherwise the
                        ' parameter is removed and the column is left out.
                        If pusf_check_DBNULL(as_param.Value) Is Nothing Then
                            commandstring += "[" + Item.Name + "],"
                            val += "@Param" + counter.ToString + ","
                        Else
                            If pusf_check_valid_dbtyp(as_param.Value.GetType) = False Then
                                cmd.Parameters.Remove(as_param)
                            Else
                                commandstring += "[" + Item.Name + "],"
                                val += "@Param" + counter.ToString + ","
                            End If

                        End If
                    End If


                    counter = counter + 1
                End If
            Next

            ' Trim(",") removes the trailing comma from both the column list and the value list
            ' before they are joined.
            commandstring = commandstring.Trim(",") + val.Trim(",") + ")"
            If IdentityInsert Then commandstring += ";Set IDENTITY_INSERT " + table + " Off;"
            cmd.CommandText = commandstring

            cmd.ExecuteNonQuery()

            If TypeOf (obj) Is cls_changelog Then

            ElseIf logChanges Then
                puf_log_changes(obj, table, IDatabase.action_type.insert)
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes only what the flags require: INSERT when isNew, otherwise UPDATE when isChanged,
    ''' otherwise nothing. Accept_changes resets the flags afterwards even when no SQL ran.
    ''' </summary>
    Private Sub prs_save_class(ByRef obj As cls_functions,
                                    table As String,
                                    Optional IgnoreList As List(Of String) = Nothing,
                                    Optional IDList As List(Of cls_item_value) = Nothing,
                                    Optional ORList As List(Of List(Of cls_item_value)) = Nothing,
                                    Optional logChanges As Boolean = False,
                                    Optional Accept_changes As Boolean = False)
        Try

            Using _conn As New SqlConnection(conn_str)
                Dim ty As Type = obj.GetType
                Dim propInfo As System.Reflection.PropertyInfo() = ty.GetProperties()

                _conn.Open()
                If obj.isNew Then
                    prs_create_insert(_conn, obj, table, IgnoreList, logChanges)
                ElseIf obj.isChanged Then
                    prs_create_update(_conn, obj, table, IgnoreList, IDList, ORList, logChanges)
                End If

                If Accept_changes Then
                    obj.pus_AcceptChanges()
                End If

            End Using

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' [new] decides insert or update for every item, all on one connection, without looking at
    ''' isNew or isChanged.
    ''' </summary>
    Public Sub pus_save_list(Of T)(ByRef lst As List(Of T), table As String, IgnoreList As List(Of String), IDList As List(Of cls_item_value), [new] As Boolean, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional logChanges As Boolean = False) Implements IDatabase.pus_save_list
        Try
            Using _conn As New SqlConnection(conn_str)
                _conn.Open()

                For Each item As T In lst
                    If [new] Then
                        prs_create_insert(_conn, item, table, IgnoreList, logChanges)

                    ElseIf [new] = False Then
                        ' Must run before prs_create_update, which reads the IDList values when it
                        ' binds the WHERE parameters.
                        prs_set_key_values(item, IDList)
                        prs_create_update(_conn, item, table, IgnoreList, IDList, ORList, logChanges)
                    End If
                Next
            End Using
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the IDList values with the item's key properties, found by name ignoring case, so
    ''' the update of a list item hits its own row. Without an IDList the update keys on "id".
    ''' </summary>
    Private Sub prs_set_key_values(Of T)(item As T, IDList As List(Of cls_item_value))
        ' Each IDList item must name a public instance property of item, because its value is read
        ' from the result of GetProperty.
        If IDList Is Nothing Then Return
        For i As Integer = 0 To IDList.Count - 1
            IDList.Item(i).value = item.GetType.GetProperty(IDList(i).item, System.Reflection.BindingFlags.Instance Or
                                            System.Reflection.BindingFlags.Public Or
                                            System.Reflection.BindingFlags.IgnoreCase).GetValue(item)
        Next
    End Sub

    Public Sub pus_lock_function(id_user As Guid, id_data As Guid, formname As String, username As String) Implements IDatabase.pus_lock_function
        Try


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub pus_unlock_function(id_user As Guid, id_data As Guid, formname As String) Implements IDatabase.pus_unlock_function
        Try


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


#Region "Function"

    ''' <summary>
    ''' Fills a DataTable from cmd on a new connection opened from conn_str. cmd.Connection is
    ''' overwritten, so any connection a builder attached is not the one used, and the connection
    ''' closes when the Using ends.
    ''' </summary>
    Public Function puf_fill_datatable(cmd As SqlCommand) As DataTable Implements IDatabase.puf_fill_datatable
        Try
            Dim dt As New DataTable

            Using _conn As New SqlConnection(conn_str)

                cmd.Connection = _conn
                _conn.Open()

                Dim da As New SqlDataAdapter(cmd)
                da.Fill(dt)

            End Using

            Return dt
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Selects the given columns, or * when ColumnList is empty or Nothing, with the IDList and
    ''' ORList filter and Orderlist, and returns the raw rows.
    ''' </summary>
    Public Function puf_fill_datatable(ColumnList As List(Of String), table As String, IDList As List(Of cls_item_value), Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As DataTable Implements IDatabase.puf_fill_datatable
        Try
            Dim dt As New DataTable

            Using _conn As New SqlConnection(conn_str)

                Dim cmd As SqlCommand = prf_create_fill_cmd(_conn, table, IDList, ColumnList, Orderlist, ORList)
                _conn.Open()
                cmd.Connection = _conn
                Dim da As New SqlDataAdapter(cmd)
                da.Fill(dt)

            End Using

            Return dt
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw rows of the join query built by prf_create_inner_join.
    ''' </summary>
    Public Function puf_fill_datatable(ColumnList As List(Of cls_item_value), JoinTables As List(Of cls_inner_join), IDList As List(Of cls_item_value), Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As DataTable Implements IDatabase.puf_fill_datatable
        Try
            Dim dt As New DataTable

            Using _conn As New SqlConnection(conn_str)

                Dim cmd As SqlCommand = prf_create_inner_join(ColumnList, JoinTables, IDList, Orderlist, ORList)
                _conn.Open()
                cmd.Connection = _conn
                Dim da As New SqlDataAdapter(cmd)
                da.Fill(dt)

            End Using

            Return dt
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs cmd and returns the first column of the first row through pusf_check_DBNULL, converted
    ''' to T. The inner Using disposes cmd, so the caller must not reuse it.
    ''' </summary>
    Public Function puf_get_scalar(Of T)(cmd As SqlCommand) As T Implements IDatabase.puf_get_scalar
        Try
            Using _conn As New SqlConnection(conn_str)
                Using cmd
                    cmd.Connection = _conn
                    _conn.Open()
                    Return pusf_check_DBNULL(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Debug.WriteLine("--------------------------------------" + ex.Message + vbNewLine + ex.StackTrace + vbNewLine + "--------------------------------------")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Each item.item is used verbatim as the parameter name, so it must match the placeholder as
    ''' spelled in Command.
    ''' </summary>
    Public Function puf_get_scalar(Of T)(Command As String, ParamList As List(Of cls_item_value)) As T Implements IDatabase.puf_get_scalar
        Try
            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand(Command, _conn)

                    For Each item As cls_item_value In ParamList
                        cmd.Parameters.AddWithValue(item.item, item.value)
                    Next

                    _conn.Open()
                    Return pusf_check_DBNULL(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Debug.WriteLine("--------------------------------------" + ex.Message + vbNewLine + ex.StackTrace + vbNewLine + "--------------------------------------")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Selects only the given column with the IDList and ORList filter. ExecuteScalar yields the
    ''' first row's value, so when several rows match, the server decides which value is returned.
    ''' </summary>
    Public Function puf_get_scalar_object(Of T)(column As String, table As String, IDList As List(Of cls_item_value), Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As T Implements IDatabase.puf_get_scalar_object
        Try
            Dim retVal As T
            Using _conn As New SqlConnection(conn_str)
                Dim cmd As SqlCommand = prf_create_fill_cmd(_conn, table, IDList, New List(Of String) From {column}, Nothing, ORList)
                cmd.Connection = _conn
                _conn.Open()
                retVal = pusf_check_DBNULL(cmd.ExecuteScalar())
            End Using

            Return retVal
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Deletes every row matching ParamList and returns the number of rows affected. With
    ''' logChanges, a delete entry is logged for the first ParamList item named id, whose value must
    ''' parse as a Guid; this log is written before the DELETE runs.
    ''' </summary>
    Public Function puf_delete_class(table As String, ParamList As List(Of cls_item_value), Optional logChanges As Boolean = False) As Integer Implements IDatabase.puf_delete_class
        Try
            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand()
                    _conn.Open()
                    cmd.Connection = _conn
                    ' prf_create_where returns the clause with its WHERE keyword and adds the
                    ' matching parameters to cmd as it builds it.
                    cmd.CommandText = "DELETE FROM " + table + " " + prf_create_where(ParamList, cmd)
                    If ParamList IsNot Nothing Then

                        For Each item As cls_item_value In ParamList
                            If item.item.ToLower = "id" Then
                                If logChanges Then
                                    puf_log_changes(Guid.Parse(item.value.ToString), table, IDatabase.action_type.delete)
                                End If
                                Exit For
                            End If
                        Next
                    End If

                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "private Subs"

    Private Function prf_create_fill_cmd(
                                        conn As SqlConnection,
                                        propInfo As System.Reflection.PropertyInfo(),
                                        table As String,
                                        IgnoreList As List(Of String),
                                        IDList As List(Of cls_item_value),
                                        Optional OrderList As List(Of cls_item_value) = Nothing,
                                        Optional ORList As List(Of List(Of cls_item_value)) = Nothing,
                                        Optional NumberOfRecords As Integer = -1) As SqlCommand
        Try
            Dim commandstring As String
            Dim param As String = ""
            Dim paramValue As Integer = 1
            Dim cmd As New SqlCommand


            ' A query passed in as table must accept a WHERE appended after it, because the filter
            ' follows it whenever IDList or ORList has items.
            If Left(table, 6) = "SELECT" Then
                commandstring = table

            Else
                commandstring = "SELECT "
                ' -1 means no limit; any other value, including 0, is written as TOP(n).
                If NumberOfRecords <> -1 Then
                    commandstring += "TOP(" + NumberOfRecords.ToString() + ")"
                End If
                For Each item As Reflection.PropertyInfo In propInfo
                    If pusf_check_valid_dbtyp(item.PropertyType) Then
                        ' Properties whose type fails pusf_check_valid_dbtyp are never selected,
                        ' even when IgnoreList does not name them.
                        If prf_is_in_ignorelist(IgnoreList, item.Name) Then Continue For
                        commandstring += "[" + item.Name + "],"
                    End If
                Next

                commandstring = commandstring.Trim(",") + " FROM " + table
            End If


            'Where 
            commandstring += prf_create_where(IDList, cmd, ORList, True)

            'OrderBy
            If OrderList IsNot Nothing Then
                If OrderList.Count > 0 Then
                    commandstring += " " + prf_create_order_by(OrderList)
                End If
            End If

            cmd.CommandText = commandstring
            cmd.Connection = conn
            Return cmd
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Column-list SELECT: the names are inserted without brackets, so they may carry table
    ''' prefixes or expressions, and an empty or missing list selects *.
    ''' </summary>
    Private Function prf_create_fill_cmd(
                                        conn As SqlConnection,
                                        table As String,
                                        IDList As List(Of cls_item_value),
                                        ColumnList As List(Of String),
                                        Optional OrderList As List(Of cls_item_value) = Nothing,
                                        Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As SqlCommand
        Try
            Dim commandstring As String

            commandstring = "SELECT "

            If ColumnList Is Nothing OrElse ColumnList.Count <= 0 Then
                commandstring += "* "
            Else
                For Each item As String In ColumnList
                    commandstring += item + ","
                Next

                commandstring = commandstring.TrimEnd(","c)
            End If

            Dim param As String = ""
            Dim paramValue As Integer = 1
            Dim cmd As New SqlCommand

            commandstring = commandstring.Trim(",") + " FROM " + table
            commandstring += prf_create_where(IDList, cmd, ORList)

            'OrderBy
            If OrderList IsNot Nothing Then
                If OrderList.Count > 0 Then
                    commandstring += " " + prf_create_order_by(OrderList)
                End If
            End If

            cmd.CommandText = commandstring
            cmd.Connection = conn
            Return cmd
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Joins OrderList into an ORDER BY. A name that already starts with [ is kept as written;
    ''' other names are bracketed. Example: {action ascending, timestamp descending} gives ORDER BY
    ''' [action] ASC,[timestamp] DESC. A missing or empty list returns Nothing, which callers avoid
    ''' by checking Count first.
    ''' </summary>
    Private Function prf_create_order_by(OrderList As List(Of cls_item_value)) As String
        Dim tmpOrder As String
        If OrderList IsNot Nothing Then
            If OrderList.Count > 0 Then
                tmpOrder = "ORDER BY "
                For Each item As cls_item_value In OrderList

                    If Left(item.item, 1) = "[" Then
                        tmpOrder += item.item
                    Else
                        tmpOrder += "[" + item.item + "]"

                    End If

                    If Not item.Ascending Then
                        tmpOrder += " DESC,"
                    Else
                        tmpOrder += " ASC,"
                    End If
                Next

                Return tmpOrder.Trim(",")
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Creates an instance of t through its public parameterless constructor; GetConstructor
    ''' returns Nothing when t has none.
    ''' </summary>
    Private Function prf_get_new_instance(t As Type) As Object
        Try

            Return t.GetConstructor(New Type() {}).Invoke(New Object() {})

        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Case-insensitive membership test; a Nothing IgnoreList ignores nothing.
    ''' </summary>
    Private Function prf_is_in_ignorelist(IgnoreList As List(Of String), name As String) As Boolean
        Try
            If IgnoreList IsNot Nothing Then
                For Each item As String In IgnoreList
                    If item.ToLower = name.ToLower Then
                        Return True
                    End If
                Next

                Return False
            Else
                Return False
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Also treats every IDList column as ignored, so key columns stay out of an UPDATE's SET list
    ''' and appear only in its WHERE.
    ''' </summary>
    Private Function prf_is_in_ignorelist(IgnoreList As List(Of String), name As String, IDList As List(Of cls_item_value)) As Boolean
        Try
            If IgnoreList IsNot Nothing Then
                For Each item As String In IgnoreList
                    If item.ToLower = name.ToLower Then
                        Return True
                    End If
                Next

                If IDList IsNot Nothing Then
                    For Each item As cls_item_value In IDList
                        If item.item.ToLower = name.ToLower Then
                            Return True
                        End If
                    Next

                End If

                Return False
            Else
                If IDList IsNot Nothing Then
                    For Each item As cls_item_value In IDList
                        If item.item.ToLower = name.ToLower Then
                            Return True
                        End If
                    Next

                End If

                Return False
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        End Try
    End Function

#End Region

#Region "INNER JOIN"
    Private Function prf_create_inner_join(ColumnList As List(Of cls_item_value), JoinTables As List(Of cls_inner_join), IDList As List(Of cls_item_value), Orderlist As List(Of cls_item_value), Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As SqlCommand
        Try
            Dim cmd As New SqlCommand()
            Dim command As String = "SELECT "
            Dim columns As String = ""
            Dim tables As String = ""
            Dim tables_al As New List(Of String)
            Dim param As String = ""

            Dim counter As Integer = 1

            'Columns
            If ColumnList Is Nothing Then
                columns = "* "
            Else
                For Each item As cls_item_value In ColumnList
                    ' In VB, comparing a string with Nothing is also True for an empty string, so
                    ' a column with an empty Table stays unqualified.
                    If item.Table = Nothing Then
                        columns += item.item + ","
                    Else
                        columns += item.Table + "." + item.item + ","
                    End If
                Next
            End If

            columns = columns.TrimEnd(",") + " FROM "

            For Each item As cls_inner_join In JoinTables
                Dim found_1 As Boolean = False
                Dim found_2 As Boolean = False

                ' Each table is listed once, compared ignoring case, in the order it is first seen
                ' across Table_1 and Table_2.
                For Each tmp As String In tables_al
                    If tmp.ToLower = item.Table_1.ToLower Then
                        found_1 = True
                    End If

                    If tmp.ToLower = item.Table_2.ToLower Then
                        found_2 = True
                    End If
                Next

                If found_1 = False Then
                    tables_al.Add(item.Table_1)
                End If

                If found_2 = False Then
                    tables_al.Add(item.Table_2)
                End If
            Next

            For Each item As String In tables_al
                tables = tables + item + ","
            Next

            tables = tables.TrimEnd(",")

            For Each item As cls_inner_join In JoinTables
                param += item.Table_1 + "." + item.Link_column_1 + " = " + item.Table_2 + "." + item.Link_column_2 + " AND "
            Next

            param = " WHERE " + param

            ' set_where is False because WHERE is already written; the filter follows the trailing
            ' AND of the join conditions.
            param += prf_create_where(IDList, cmd, ORList, False)
            ' With no IDList or ORList, the join conditions still end in AND, which is removed
            ' here.
            If param.EndsWith(" AND ") Then param = param.Remove(param.Length - 5)

            command += columns + " " + tables + " " + param


            If Orderlist IsNot Nothing Then
                If Orderlist.Count > 0 Then
                    command += " " + prf_create_order_by(Orderlist)
                End If
            End If

            cmd.CommandText = command

            Return cmd
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "WHERE"
    Private Function prf_create_where(IDList As List(Of cls_item_value), ByRef cmd As SqlCommand, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional set_where As Boolean = True, Optional counter As Integer = 1) As String
        Try
            Dim param As String = ""

            If IDList IsNot Nothing Then
                For Each item As cls_item_value In IDList

                    ' Function items are written raw, so item.item can hold an expression. Plain
                    ' items are bracketed as column names and optionally prefixed with item.Table.
                    If item.Function = False Then
                        If item.Table IsNot Nothing Then
                            param += item.Table + ".[" + item.item + "]"
                        Else
                            param += "[" + item.item + "]"
                        End If
                    Else
                        If item.Table IsNot Nothing Then
                            param += item.Table + "." + item.item
                        Else
                            param += item.item
                        End If
                    End If
                    Select Case item.Operator
                        Case cls_item_value.Operator_Type.Equals
                            param += " = "
                        Case cls_item_value.Operator_Type.Greater_Than
                            param += " > "
                        Case cls_item_value.Operator_Type.Less_Than
                            param += " < "
                        Case cls_item_value.Operator_Type.Is
                            param += " IS "
                        Case cls_item_value.Operator_Type.Greater_Equals
                            param += " >= "
                        Case cls_item_value.Operator_Type.Less_Equals
                            param += " <= "
                        Case cls_item_value.Operator_Type.Not_Equal
                            param += " != "
                        Case cls_item_value.Operator_Type.Like
                            param += " LIKE "
                    End Select

                    param += " @Param" + counter.ToString + " AND "

                    cmd.Parameters.AddWithValue("@Param" + counter.ToString, item.value)
                    counter = counter + 1

                Next
            End If

            'OR PARAMS
            If ORList IsNot Nothing Then
                For Each lst As List(Of cls_item_value) In ORList
                    ' A reference comparison with the first group decides whether to open the OR
                    ' block or to close the previous group and start the next one.
                    param += If(lst Is ORList(0), "((", ") OR (")
                    For Each item As cls_item_value In lst

                        If item.Function = False Then
                            If item.Table IsNot Nothing Then
                                param += item.Table + ".[" + item.item + "]"
                            Else
                                param += "[" + item.item + "]"
                            End If
                        Else
                            If item.Table IsNot Nothing Then
                                param += item.Table + "." + item.item
                            Else
                                param += item.item
                            End If
                        End If
                        Select Case item.Operator
                            Case cls_item_value.Operator_Type.Equals
                                param += " = "
                            Case cls_item_value.Operator_Type.Greater_Than
                                param += " > "
                            Case cls_item_value.Operator_Type.Less_Than
                                param += " < "
                            Case cls_item_value.Operator_Type.Is
                                param += " IS "
                            Case cls_item_value.Operator_Type.Greater_Equals
                                param += " >= "
                            Case cls_item_value.Operator_Type.Less_Equals
                                param += " <= "
                            Case cls_item_value.Operator_Type.Not_Equal
                                param += " != "
                            Case cls_item_value.Operator_Type.Like
                                param += " LIKE "
                        End Select

                        param += " @Param" + counter.ToString + " AND "
                        cmd.Parameters.AddWithValue("@Param" + counter.ToString, item.value)

                        counter = counter + 1
                    Next
                    ' Removes the trailing AND of this group only, so each group closes cleanly
                    ' before the next ) OR (.
                    If param.EndsWith(" AND ") Then param = param.Remove(param.Length - 5)
                Next
                If ORList.Count > 0 Then param += "))"

            End If

            ' Callers that have already written WHERE, such as the join builder, pass set_where
            ' False, and an empty filter never gets the keyword.
            If set_where = True Then
                If param.Length > 0 Then
                    param = " WHERE " + param
                End If
            End If

            ' Removes a trailing AND left by IDList when no OR group follows. When an OR group
            ' follows, that AND stays and joins the two parts.
            param = param.TrimEnd(" ").TrimEnd("D").TrimEnd("N").TrimEnd("A")
            Return param
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns True as soon as any item reports a change; an empty sequence gives False.
    ''' </summary>
    Public Function puf_Get_ChangeState(lst As IEnumerable(Of cls_functions)) As Boolean Implements IDatabase.puf_Get_ChangeState
        Try
            For Each item As cls_functions In lst
                If item.puf_getChangestate() Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls pus_AcceptChanges on every item, clearing their change state without writing anything
    ''' to the database.
    ''' </summary>
    Public Sub pus_Accept_Changes(lst As IEnumerable(Of cls_functions)) Implements IDatabase.pus_Accept_Changes
        Try
            For Each item As cls_functions In lst
                item.pus_AcceptChanges()
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows matching IDList and ORList. The scalar is converted to Integer on return,
    ''' and the connection is closed in Finally.
    ''' </summary>
    Private Function IDatabase_pus_Select_Count(table As String, IDList As List(Of cls_item_value), Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As Integer Implements IDatabase.pus_Select_Count
        Dim _conn As New SqlConnection(_conn_str)
        Try
            If _conn.State = ConnectionState.Closed Then
                _conn.Open()
            End If

            Dim command_str As String = "SELECT COUNT(*) FROM " + table
            Dim cmd As New SqlCommand
            command_str += prf_create_where(IDList, cmd, ORList)
            cmd.CommandText = command_str
            cmd.Connection = _conn
            Return cmd.ExecuteScalar
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbNewLine + ex.StackTrace)
            Throw ex
        Finally
            If _conn.State = ConnectionState.Open Then
                _conn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads CURRENT_TIMESTAMP from the server, so change log times and sync windows all come from
    ''' the server's clock.
    ''' </summary>
    Public Function puf_get_database_time() As DateTime Implements IDatabase.puf_get_database_time
        Try
            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand("SELECT current_timestamp", _conn)
                    _conn.Open()
                    Dim _date As DateTime = pusf_check_DBNULL(cmd.ExecuteScalar)
                    Return _date
                End Using
            End Using

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "SQL SERVER DESIGNER"

    ''' <summary>
    ''' Looks up dbo.table as a user table. The query returns 1 when it exists and no row otherwise,
    ''' and the result is converted to Boolean.
    ''' </summary>
    Public Function puf_check_table_exists(table As String) As Boolean Implements IDatabase.puf_check_table_exists
        Try
            Dim ret As Boolean = False

            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand("IF OBJECT_ID(@object_name, 'U') IS NOT NULL SELECT 1", _conn)
                    cmd.Parameters.AddWithValue("@object_name", "dbo." + table)
                    _conn.Open()
                    ret = pusf_check_DBNULL(cmd.ExecuteScalar())
                End Using
            End Using

            Return ret
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the given DDL text. It returns True on success and rethrows on failure, so it never
    ''' returns False.
    ''' </summary>
    Public Function puf_create_table(command As String) As Boolean Implements IDatabase.puf_create_table
        Try
            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand(command, _conn)
                    _conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA.COLUMNS by table name and column name, without any schema filter;
    ''' the query always returns 1 or 0.
    ''' </summary>
    Public Function puf_check_column_exists(table As String, column As String) As Boolean Implements IDatabase.puf_check_column_exists
        Try
            Dim ret As Boolean = False

            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand("IF EXISTS (SELECT * FROM Information_Schema.Columns WHERE Table_Name = @table_name And Column_Name = @column_name) SELECT 1 ELSE SELECT 0", _conn)
                    cmd.Parameters.AddWithValue("@table_name", table)
                    cmd.Parameters.AddWithValue("@column_name", column)
                    _conn.Open()
                    ret = pusf_check_DBNULL(cmd.ExecuteScalar())
                End Using
            End Using

            Return ret
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds a column whose SQL type comes from the sql_type value. length is used as the NVARCHAR
    ''' length and as the DECIMAL scale, with precision fixed at 18. Example: string with length 50
    ''' gives NVARCHAR(50), and decimal with the default length 1 gives DECIMAL(18,1).
    ''' </summary>
    Public Function puf_create_column(table As String, column As String, type As IDatabase.sql_type, Optional length As Integer = 1) As Boolean Implements IDatabase.puf_create_column
        Try
            Dim command As String = "ALTER TABLE " + table + " ADD " + column + " "
            Select Case type
                Case IDatabase.sql_type.bigint
                    command += "BIGINT"
                Case IDatabase.sql_type.[boolean]
                    command += "BIT"
                Case IDatabase.sql_type.bytearray
                    command += "VARBINARY(MAX)"
                Case IDatabase.sql_type.[date]
                    command += "DATE"
                Case IDatabase.sql_type.datetime
                    command += "DATETIME"
                Case IDatabase.sql_type.[decimal]
                    command += "DECIMAL(18," & length & ")"
                Case IDatabase.sql_type.[double]
                    command += "FLOAT"
                Case IDatabase.sql_type.guid
                    command += "UNIQUEIDENTIFIER"
                Case IDatabase.sql_type.[integer]
                    command += "INT"
                Case IDatabase.sql_type.[string]
                    command += "NVARCHAR(" & length & ")"
                Case IDatabase.sql_type.time
                    command += "TIME(0)"
            End Select

            Using _conn As New SqlConnection(conn_str)
                Using cmd As New SqlCommand(command, _conn)
                    _conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#Region "Changelog"


    ''' <summary>
    ''' Writes one change log row for id_data with a new row id, the current id_user and the server
    ''' time. The call resolves to the generic pus_save_class that takes [new], so True makes it an
    ''' INSERT, and logChanges False keeps the log write itself from being logged.
    ''' </summary>
    Public Function puf_log_changes(id_data As Guid, table As String, action As IDatabase.action_type) As Boolean Implements IDatabase.puf_log_changes
        Try
            Dim cl As New cls_changelog

            cl.Id = Guid.NewGuid
            cl.Id_data = id_data
            cl.Id_user = id_user
            cl.Table = table
            cl.Action = action
            cl.Timestamp = puf_get_database_time()

            pus_save_class(cl, tbl_sys_changelog, Nothing, Nothing, True, Nothing, False)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Logs a change for obj using its id property (any case), whose value must parse as a Guid.
    ''' When obj has no such property, nothing is written and the result is False.
    ''' </summary>
    Public Function puf_log_changes(Of T)(obj As T, table As String, action As IDatabase.action_type) As Boolean Implements IDatabase.puf_log_changes
        Try

            Dim pInfo_id = obj.GetType.GetProperty("id", System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)

            If pInfo_id IsNot Nothing Then
                Dim id_data As Guid = Guid.Parse(pInfo_id.GetValue(obj).ToString)

                Dim cl As New cls_changelog

                cl.Id = Guid.NewGuid
                cl.Id_data = id_data
                cl.Id_user = id_user
                cl.Table = table
                cl.Action = action
                cl.Timestamp = puf_get_database_time()

                pus_save_class(cl, tbl_sys_changelog, Nothing, Nothing, True, Nothing, False)

                Return True
            End If

            Return False

        Catch ex As Exception
            Throw ex
        End Try


    End Function

#End Region

#End Region

End Class
