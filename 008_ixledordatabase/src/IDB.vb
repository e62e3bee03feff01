' Declares a SQL Server data-access contract for loading rows into objects or lists, reading
' DataTables, computing COUNT, MAX, MIN and AVG values, and saving or deleting objects. Most
' operations come as overload families that describe the query in one of three ways: a table name
' with cls_item_value lists for conditions and ordering, cls_inner_join entries for multi-table
' reads, or a SqlCommand the caller has already built. Single-object and list forms sit side by
' side, and most take the target ByRef so an implementation can replace the caller's instance or
' list.
Imports System.Data.SqlClient
Public Interface IDB
    ''' <summary>
    ''' This is the only connection member the interface declares, so a caller holding only an IDB
    ''' can supply nothing else about the connection.
    ''' </summary>
    Property conn_str As String

    Sub pus_fill_class(ByRef Obj As cls_functions, ByVal TableName As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal ParamList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing)
    ''' <summary>
    ''' The list form defaults ClearList to False here and in the other table and command list
    ''' forms, but the join list form below defaults clearList to True.
    ''' </summary>
    Sub pus_fill_class(ByRef Lst As List(Of cls_functions), ByVal TableName As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal ParamList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ClearList As Boolean = False)

    ''' <summary>
    ''' The generic forms put no constraint on T, unlike the IDatabase fill overloads that require
    ''' As New.
    ''' </summary>
    Sub pus_fill_class(Of T)(ByRef Obj As T, ByVal TableName As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal ParamList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing)
    Sub pus_fill_class(Of T)(ByRef Lst As List(Of T), ByVal TableName As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal ParamList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ClearList As Boolean = False)

    ''' <summary>
    ''' The command forms take no TableName, ParamList or OrderList, so filtering and ordering come
    ''' only from the SqlCommand the caller supplies.
    ''' </summary>
    Sub pus_fill_class(Of T)(ByRef Obj As T, ByVal cmd As SqlCommand, Optional ByVal IgnoreList As List(Of String) = Nothing)
    Sub pus_fill_class(Of T)(ByRef Lst As List(Of T), ByVal cmd As SqlCommand, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal ClearList As Boolean = False)

    ''' <summary>
    ''' In the join forms ParamList is required, and ColumnList uses cls_item_value, whose Table
    ''' property can name the source table of each column.
    ''' </summary>
    Sub pus_fill_class(Of T)(ByRef Obj As T, ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing)
    Sub pus_fill_class(Of T)(ByRef Lst As List(Of T), ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal clearList As Boolean = True)

    Function puf_fill_datatable(ByVal ColumnList As List(Of String), ByVal TableName As String, ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As DataTable
    Function puf_fill_datatable(ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As DataTable
    Function puf_fill_datatable(ByVal cmd As SqlCommand) As DataTable

    ''' <summary>
    ''' The first overload takes no column name; the others add one, and the join form also accepts
    ''' an Orderlist.
    ''' </summary>
    Function pus_get_COUNT(ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As Integer
    Function pus_get_COUNT(ByVal ColumnName As String, ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As Integer
    Function pus_get_COUNT(ByVal ColumnName As String, ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As Integer

    ''' <summary>
    ''' T appears in no parameter, so it cannot be inferred and must be written, e.g.
    ''' puf_get_scalar_object(Of Integer)(...).
    ''' </summary>
    Function puf_get_scalar_object(Of T)(ByVal column As String, ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As T
    Function puf_get_scalar_object(Of T)(ByVal ColumnName As String, ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As T

    ''' <summary>
    ''' MAX, MIN and AVG are all declared to return Integer, whatever the column type.
    ''' </summary>
    Function pus_get_MAX(ByVal ColumnName As String, ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As Integer
    Function pus_get_MAX(ByVal ColumnName As String, ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As Integer

    Function pus_get_MIN(ByVal ColumnName As String, ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As Integer
    Function pus_get_MIN(ByVal ColumnName As String, ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As Integer

    Function pus_get_AVG(ByVal ColumnName As String, ByVal TableName As String, ByVal ParamList As List(Of cls_item_value)) As Integer
    Function pus_get_AVG(ByVal ColumnName As String, ByVal JoinTables As List(Of cls_inner_join), ByVal ParamList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing) As Integer

    Sub pus_save_class(ByVal Obj As cls_functions, ByVal Table As String, ByVal IgnoreList As List(Of String), ByVal ParamList As List(Of cls_item_value))
    ''' <summary>
    ''' These two IEnumerable overloads differ only in the ParamList type, so passing a bare Nothing
    ''' as ParamList selects neither and the argument needs an explicit type.
    ''' </summary>
    Sub pus_save_class(ByVal Lst As IEnumerable(Of cls_functions), ByVal Table As String, ByVal IgnoreList As List(Of String), ByVal ParamList As List(Of String))
    Sub pus_save_class(ByVal Lst As IEnumerable(Of cls_functions), ByVal Table As String, ByVal IgnoreList As List(Of String), ByVal ParamList As List(Of cls_item_value))

    ''' <summary>
    ''' [new] is bracketed because New is a reserved word; it is required in both the object and
    ''' list forms.
    ''' </summary>
    Sub pus_save_class(Of T)(ByRef Obj As T, ByVal Table As String, ByVal IgnoreList As List(Of String), ByVal ParamList As List(Of cls_item_value), ByVal [new] As Boolean)
    Sub pus_save_class(Of T)(ByRef Lst As List(Of T), ByVal Table As String, ByVal IgnoreList As List(Of String), ByVal ParamList As List(Of cls_item_value), ByVal [new] As Boolean)


    ''' <summary>
    ''' T appears in no parameter and must be stated; cmd is ByRef, so the caller's SqlCommand
    ''' reference can be replaced.
    ''' </summary>
    Sub pus_delete_class(Of T)(ByRef cmd As SqlCommand)
    ''' <summary>
    ''' The object and list deletes take ParamList as List(Of String) instead of cls_item_value.
    ''' </summary>
    Sub pus_delete_class(Of T)(ByVal Obj As T, ByVal Table As String, ByVal ParamList As List(Of String))
    Sub pus_delete_class(Of T)(ByVal Lst As List(Of T), ByVal Table As String, ByVal ParamList As List(Of String), Optional ByVal ClearList As Boolean = True)
    Sub pus_delete_class(ByVal ParamList As List(Of cls_item_value), ByVal Table As String)
    ''' <summary>
    ''' T is inferred from IDValue, so passing a Guid binds T to Guid.
    ''' </summary>
    Sub pus_delete_class(Of T)(ByVal IDColumn As String, ByVal IDValue As T, ByVal Table As String)
End Interface
