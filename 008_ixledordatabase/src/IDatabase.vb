' Declares the fuller data-access contract: connection details and a user id, enums for logged
' actions, aggregates and column types, then members that load, fill, save and delete objects or
' lists, read scalars and DataTables, run commands, lock and unlock by user, record and form,
' check or create tables and columns, and log or accept changes. Queries are described by a table
' name with cls_item_value conditions, ignore and order lists, by cls_inner_join lists, or by a
' SqlCommand, and many fill and save members also take ORList, a list of condition lists. Logging
' is requested through optional logChanges flags that default to False.
Imports System.Data.SqlClient
Public Interface IDatabase
    ''' <summary>
    ''' ConnName, conn_str and conn are all read-write, so a caller can swap the SqlConnection
    ''' exposed here; id_user is separate from the id_user parameter the lock members take.
    ''' </summary>
    Property ConnName As String
    Property conn_str As String
    Property conn As SqlConnection
    Property id_user As Guid
    ''' <summary>
    ''' Passed to puf_log_changes to tag an entry as an insert, update or delete.
    ''' </summary>
    Enum action_type
        insert
        update
        delete
    End Enum
    ''' <summary>
    ''' Selects the aggregate for puf_select_aggregate, whose result type T the caller picks; count
    ''' and sum appear here alongside max, min and avg.
    ''' </summary>
    Enum aggregate_type
        max
        min
        avg
        count
        sum
    End Enum
    ''' <summary>
    ''' Column types for puf_create_column; several names are bracketed to avoid clashing with VB
    ''' keywords.
    ''' </summary>
    Enum sql_type
        [integer]
        [decimal]
        [string]
        [boolean]
        guid
        [date]
        [datetime]
        [time]
        [double]
        bytearray
        bigint
    End Enum


    ''' <summary>
    ''' T must be a cls_functions with a parameterless constructor; _PKList is required here, while
    ''' SaveClass makes its _PKList optional.
    ''' </summary>
    Sub LoadClass(Of T As {New, cls_functions})(ByRef _Cls As T, ByVal _Table As String, ByVal _PKList As List(Of cls_item_value), Optional ByVal _IgnoreList As List(Of String) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)

    'Database fill class sub functions
    Sub pus_fill_class(Of T As New)(ByRef obj As T, ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing)

    'Database fill join class sub function
    Sub pus_fill_class(Of T As New)(ByRef cls As T, ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal IDList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing)

    'Database fill cls_functions sub functions
    Sub pus_fill_class(ByRef obj As cls_functions, ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing)
    ''' <summary>
    ''' The only fill overload with no optional parameters.
    ''' </summary>
    Sub pus_fill_class(ByRef cls As cls_functions, ByVal table As String, ByVal lst_id As List(Of cls_item_value))

    'Database fill list sub functions
    Sub pus_fill_class(Of T As New)(ByRef cls As T, ByVal cmd As SqlCommand, Optional ByVal IgnoreList As List(Of String) = Nothing)
    ''' <summary>
    ''' This command list form takes IgnoreList, while the command list form below takes clearList
    ''' instead; neither declares both.
    ''' </summary>
    Sub pus_fill_class(Of T As New)(ByRef lst As List(Of T), ByVal cmd As SqlCommand, Optional ByVal IgnoreList As List(Of String) = Nothing)
    ''' <summary>
    ''' clearList defaults to True throughout this interface, whereas IDB's table and command list
    ''' forms default ClearList to False.
    ''' </summary>
    Sub pus_fill_class(ByRef lst As List(Of cls_functions), ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal OrderList As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal clearList As Boolean = True)

    'Database fill list join sub functions
    Sub pus_fill_class(Of T As New)(ByRef lst As List(Of T), ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal clearList As Boolean = True)

    'Database fill top list join subs
    Sub lstFillTop(Of T As New)(ByRef lst As List(Of T), ByVal table As String, ByVal NumberOfRecords As Integer, Optional IDList As List(Of cls_item_value) = Nothing, Optional Orderlist As List(Of cls_item_value) = Nothing, Optional ORList As List(Of List(Of cls_item_value)) = Nothing, Optional clearList As Boolean = True)
    ''' <summary>
    ''' The join list form requires IDList, unlike the table-based forms where it is optional.
    ''' </summary>
    Sub pus_fill_class(Of T As New)(ByRef lst As List(Of T), ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal IDList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal clearList As Boolean = True)

    Sub pus_fill_class(Of T As New)(ByRef lst As List(Of T), ByVal cmd As SqlCommand, Optional ByVal clearList As Boolean = True)
    ''' <summary>
    ''' Same parameters as the table-based generic list fill above, but with its own name, so
    ''' callers can reach it without overload resolution.
    ''' </summary>
    Sub pus_fill_list(Of T As New)(ByRef lst As List(Of T), ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal clearList As Boolean = True)

    ''' <summary>
    ''' T cannot be inferred from the arguments and must be written, e.g. puf_get_scalar_object(Of
    ''' String)(...).
    ''' </summary>
    Function puf_get_scalar_object(Of T)(ByVal column As String, ByVal table As String, ByVal IDList As List(Of cls_item_value), Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing) As T
    Function puf_fill_datatable(ByVal ColumnList As List(Of String), ByVal table As String, ByVal IDList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing) As DataTable
    Function puf_fill_datatable(ByVal ColumnList As List(Of cls_item_value), ByVal JoinTables As List(Of cls_inner_join), ByVal IDList As List(Of cls_item_value), Optional ByVal Orderlist As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing) As DataTable
    Function puf_fill_datatable(ByVal cmd As SqlCommand) As DataTable
    ''' <summary>
    ''' The only save member that returns a value, a Response; _PKList may be omitted and the
    ''' identity-insert flag defaults to False.
    ''' </summary>
    Function SaveClass(Of T As cls_functions)(ByRef _Cls As T, ByVal _Table As String, Optional ByVal _PKList As List(Of cls_item_value) = Nothing, Optional ByVal _IgnoreList As List(Of String) = Nothing, Optional ByVal logChanges As Boolean = False, Optional ByVal _IdendityInsert As Boolean = False) As Response
    'Database save cls_functions sub functions
    Sub pus_save_class(ByVal obj As cls_functions, ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByVal IDList As List(Of cls_item_value) = Nothing, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False, Optional ByVal Accept_changes As Boolean = False)

    'Database save list of cls_functions sub functions
    Sub pus_save_class(ByVal lst As IEnumerable(Of cls_functions), ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of String), Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)
    ''' <summary>
    ''' The two list saves differ only in the IDList type, so a bare Nothing for IDList does not
    ''' select either.
    ''' </summary>
    Sub pus_save_class(ByVal lst As IEnumerable(Of cls_functions), ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of cls_item_value), Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)

    'Database save class sub functions
    Sub pus_save_class(Of T)(ByRef obj As T, ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of cls_item_value), ByVal [new] As Boolean, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)
    ''' <summary>
    ''' Constrained to cls_functions and, unlike the unconstrained generic save above, without the
    ''' [new] flag.
    ''' </summary>
    Sub pus_save_class(Of T As cls_functions)(ByRef obj As T, ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of cls_item_value), Optional ByVal logChanges As Boolean = False)

    'Database save list sub function
    Sub pus_save_class(Of T)(ByRef lst As List(Of T), ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of cls_item_value), ByVal [new] As Boolean, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)
    Sub pus_save_list(Of T)(ByRef lst As List(Of T), ByVal table As String, ByVal IgnoreList As List(Of String), ByVal IDList As List(Of cls_item_value), ByVal [new] As Boolean, Optional ByVal ORList As List(Of List(Of cls_item_value)) = Nothing, Optional ByVal logChanges As Boolean = False)

    'Database delete class sub functions
    Sub pus_delete_class(Of T)(ByVal obj As T, ByVal table As String, ByVal IDList As List(Of String), Optional ByVal logChanges As Boolean = False)
    ''' <summary>
    ''' Object and list deletes take IDList as List(Of String); puf_delete_class takes
    ''' cls_item_value conditions and is the only delete that returns a value.
    ''' </summary>
    Sub pus_delete_class(Of T)(ByVal lst As List(Of T), ByVal table As String, ByVal IDList As List(Of String), Optional ByVal logChanges As Boolean = False)
    Function puf_delete_class(ByVal table As String, ByVal ParamList As List(Of cls_item_value), Optional logChanges As Boolean = False) As Integer

    'Database select count function
    Function pus_Select_Count(ByVal table As String, ByVal IDList As List(Of cls_item_value), Optional ORList As List(Of List(Of cls_item_value)) = Nothing) As Integer

    'Database select aggregate functions
    Function puf_select_aggregate(Of T)(ByVal column As String, ByVal table As String, ByVal ParamList As List(Of cls_item_value), ByVal aggregate As aggregate_type) As T
    ''' <summary>
    ''' ParamList is ByRef, so the caller's list can be replaced; omitting timestamp passes
    ''' Date.MinValue, because Nothing for a value type means its default.
    ''' </summary>
    Function puf_fill_class(Of T As New)(ByRef lst As List(Of T), ByVal table As String, Optional ByVal IgnoreList As List(Of String) = Nothing, Optional ByRef ParamList As List(Of cls_item_value) = Nothing, Optional ByVal timestamp As Date = Nothing) As Date
    Function puf_execute_cmd(ByVal cmd As SqlCommand) As Boolean

    ''' <summary>
    ''' One form takes a prepared SqlCommand, the other command text with cls_item_value parameters;
    ''' in both, T must be stated.
    ''' </summary>
    Function puf_get_scalar(Of T)(ByVal cmd As SqlCommand) As T
    Function puf_get_scalar(Of T)(ByVal Command As String, ByVal ParamList As List(Of cls_item_value)) As T

    Function puf_get_database_time() As Date

    'Database lock and unlock subs
    Sub pus_lock_function(ByVal id_user As Guid, ByVal id_data As Guid, ByVal formname As String, ByVal username As String)
    ''' <summary>
    ''' Takes the same user, record and form identifiers as the lock call, but no username.
    ''' </summary>
    Sub pus_unlock_function(ByVal id_user As Guid, ByVal id_data As Guid, ByVal formname As String)
    Function puf_check_table_exists(ByVal table As String) As Boolean
    ''' <summary>
    ''' Takes whole command text, not a table name, unlike the existence check above it.
    ''' </summary>
    Function puf_create_table(ByVal command As String) As Boolean
    Function puf_check_column_exists(ByVal table As String, ByVal column As String) As Boolean
    ''' <summary>
    ''' length defaults to 1 whenever it is omitted, whatever the sql_type.
    ''' </summary>
    Function puf_create_column(ByVal table As String, ByVal column As String, ByVal type As sql_type, Optional ByVal length As Integer = 1) As Boolean
    ''' <summary>
    ''' Logging can be keyed by a Guid record id or by the object itself, each with an action_type.
    ''' </summary>
    Function puf_log_changes(ByVal id_data As Guid, ByVal table As String, ByVal action As action_type) As Boolean
    Function puf_log_changes(Of T)(ByVal obj As T, ByVal table As String, ByVal action As action_type) As Boolean
    ''' <summary>
    ''' Both take IEnumerable(Of cls_functions), so a list or an array of such objects can be
    ''' passed.
    ''' </summary>
    Function puf_Get_ChangeState(ByVal lst As IEnumerable(Of cls_functions)) As Boolean
    Sub pus_Accept_Changes(ByVal lst As IEnumerable(Of cls_functions))
End Interface
