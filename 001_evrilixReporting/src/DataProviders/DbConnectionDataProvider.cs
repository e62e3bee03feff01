/*
 * Defines event argument types and the abstract base class for database-backed data providers. The
 * base class passes almost every table, relation and option member through to a lazily created
 * DbCommandSetDataProvider. That command set's filter-translation, command-execution and
 * aggregate-name events are routed back to overridable methods and public events of this class.
 * Subclasses provide Init and register commands and relations through AddCommand and AddRelation.
 * Tables, Relations, GetTable, GetRelation and SupportsAnyBaseTable call Init first while
 * Initialized is false. The base class serializes a version number and option flags; the
 * connection and command set are not serialized, and the command set is created again on first
 * access.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Security.Permissions;


namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// Carries one part of a filter expression to TranslateFilterSyntax handlers. Result and Handled
  /// are the only members a handler can write.
  /// </summary>
  public sealed class TranslateFilterSyntaxEventArgs : EventArgs {
    /// <summary>
    /// The private parameterless constructor means instances can be created only through the full
    /// constructor.
    /// </summary>
    private TranslateFilterSyntaxEventArgs() {

    }
    public LlExpressionPart Part { get; private set; }
    public int ArgumentCount { get; private set; }
    public object Name { get; private set; }
    public object[] Arguments { get; private set; }
    public object Result { get; set; }
    public bool Handled { get; set; }
    public string TableName { get; private set; }

    public TranslateFilterSyntaxEventArgs(string tableName, LlExpressionPart part, int argumentCount, object name, object[] arguments, object result) {
      Arguments = arguments;
      ArgumentCount = argumentCount;
      Name = name;
      Part = part;
      Result = result;
      Handled = false;
      TableName = tableName;
    }
  }
  /// <summary>
  /// Given to ExecuteDbCommand handlers together with the command for a table. Command and
  /// RecordLimit are writable, so a handler may replace either one.
  /// </summary>
  public sealed class ExecuteDbCommandEventArgs : EventArgs {
    public IDbCommand Command { get; set; }
    public string TableName { get; private set; }

    private ExecuteDbCommandEventArgs() {
      
    }
    public int? RecordLimit { get; set; }

    public ExecuteDbCommandEventArgs(IDbCommand command, string tableName, int? recordLimit) {
      Command = command;
      TableName = tableName;
      RecordLimit = recordLimit;
    }
  }

  /// <summary>
  /// Event args for the AddDbCommand event
  /// </summary>
  public class AddDbCommandEventArgs : EventArgs {
    /// <summary>
    /// Creates a new instance of the AddDbCommandEventArgs class
    /// </summary>
    /// <param name="dbCommand"></param>
    /// <param name="tableName"></param>
    public AddDbCommandEventArgs(IDbCommand dbCommand, string tableName) {
      this.DbCommand = dbCommand;
      this.TableName = tableName;
    }

    /// <summary>
    /// Gets the table name of the new dbCommand
    /// </summary>
    public string TableName { get; private set; }

    /// <summary>
    /// Gets the new dbCommand
    /// </summary>
    public IDbCommand DbCommand { get; private set; }
  }

  /// <summary>
  /// Event args for the GetNativeAggregateFunctionName event
  /// </summary>
  internal sealed class GetNativeAggregateFunctionNameEventArgs : EventArgs {
    /// <summary>
    /// Gets the function for which the translated name is requested
    /// </summary>
    public NativeAggregateFunction AggregateFunction { get; private set; }

    /// <summary>
    /// Gets or sets the physical name of the aggregate function, for use in an SQL proc
    /// </summary>
    public string PhysicalName { get; set; }

    /// <summary>
    /// Creates a new instance of the GetNativeAggregateFunctionNameEventArgs class
    /// </summary>
    /// <param name="aggregateFunction">The NativeAggregateFunction to be translated</param>
    public GetNativeAggregateFunctionNameEventArgs(NativeAggregateFunction aggregateFunction) {
      this.AggregateFunction = aggregateFunction;
    }
  }


  /// <summary>
  /// Pairs a conversion delegate with the type of the values that delegate produces.
  /// </summary>
  internal sealed class FieldValueConverter {
    public delegate object FieldValueConvertHandler(object originalValue);
    public FieldValueConvertHandler Handler { get; private set; }
    public Type OutputType { get; private set; }

    public FieldValueConverter(FieldValueConvertHandler handler, Type outputType) {
      Handler = handler;
      OutputType = outputType;
    }

  }

  [Serializable]
  public abstract class DbConnectionDataProvider : IDataProvider, ICanHandleUsedIdentifiers, ISerializable, IDisposable, ISupportsLogger {
    bool disposed;
    [NonSerialized]
    DbCommandSetDataProvider _provider;
    [NonSerialized]
    IDbConnection _connection;
    [NonSerialized]
    bool _initialized;

    protected abstract void Init();

    public abstract bool SupportsAdvancedFiltering { get; set; }

    /// <summary>
    /// Version 2 adds ColumnCaching and DisableIdentifierValidation to the three flags written in
    /// version 1. The deserializing constructor reads the fields by that same version number.
    /// </summary>
    [SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter = true)]
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context) {
      info.AddValue("DbConnectionDataProvider.Version", 2);
      info.AddValue("SupportGetParentRow", SupportGetParentRow);
      info.AddValue("SupportSorting", SupportSorting);
      info.AddValue("MinimalSelect", MinimalSelect);
      info.AddValue("ColumnCaching", ColumnCaching);
      info.AddValue("DisableIdentifierValidation", DisableIdentifierValidation);
    }

    /// <summary>
    /// Stores each DefineTable answer by table name, so the event fires at most once per name.
    /// </summary>
    protected Dictionary<string, bool> PassedTables = new Dictionary<string, bool>();

    protected DbConnectionDataProvider() {
      // Reading Provider here creates the command set and wires its events during base
      // construction, before any subclass constructor body runs.
      Provider.GetNativeAggregateFunctionName += Provider_GetNativeAggregateFunctionName;
    }

    void Provider_GetNativeAggregateFunctionName(object sender, GetNativeAggregateFunctionNameEventArgs e) {
      e.PhysicalName = GetNativeAggregateFunctionName(e.AggregateFunction);
    }

    /// <summary>
    /// By default this returns the enum member name in upper case; a member named Count, for
    /// example, would give "COUNT".
    /// </summary>
    protected virtual string GetNativeAggregateFunctionName(NativeAggregateFunction functionInstance) {
      return functionInstance.ToString().ToUpperInvariant();
    }

    /// <summary>
    /// Chains to the parameterless constructor so the command set exists before the flags are
    /// written into it. Data at version 1 leaves ColumnCaching and DisableIdentifierValidation at
    /// the command set's defaults.
    /// </summary>
    protected DbConnectionDataProvider(SerializationInfo info, StreamingContext context) : this() {
      int serializedVersion = info.GetInt32("DbConnectionDataProvider.Version");
      if (serializedVersion >= 1) {
        SupportGetParentRow = info.GetBoolean("SupportGetParentRow");
        SupportSorting = info.GetBoolean("SupportSorting");
        MinimalSelect = info.GetBoolean("MinimalSelect");
      }
      if (serializedVersion >= 2) {
        ColumnCaching = info.GetBoolean("ColumnCaching");
        DisableIdentifierValidation = info.GetBoolean("DisableIdentifierValidation");
      }
    }

    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    ~DbConnectionDataProvider() {
      Dispose(false);
    }

    /// <summary>
    /// The connection and command set are released only when this is called from Dispose, not from
    /// the finalizer. The disposed flag turns later calls into no-ops.
    /// </summary>
    protected virtual void Dispose(bool disposing) {
      if (!disposed) {
        if (disposing) {
          if (Connection != null) {
            Connection.Dispose();
          }
          _provider.Dispose();
        }
        disposed = true;
      }
    }

    protected DbCommandSetDataProvider Provider {
      get {
        if (_provider == null) {
          _provider = new DbCommandSetDataProvider();
          // DisposeCommand is set on the command set, so it is responsible for disposing its
          // commands.
          _provider.DisposeCommand = true;
          // These handlers forward the command set's events through the overridable On methods to
          // this class's public events.
          _provider.TranslateFilterSyntax += OnTranslateFilterSyntax;
          _provider.ExecuteDbCommand += OnExecuteDbCommand;
        }
        return _provider;
      }
    }

    public bool Support1to1Sortings {
      get { return Provider.Support1to1Sortings; }
      set { Provider.Support1to1Sortings = value; }
    }

    protected ILlLogger Logger {
      get {
        return Provider.Logger;
      }
    }

    public void SetLogger(ILlLogger logger, bool overrideExisting) {
      Provider.SetLogger(logger, overrideExisting);
    }

    protected void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName, string parentTableSchema, string childTableSchema) {
      Provider.AddRelation(relationName, parentTableName, childTableName, parentColumnName, childColumnName, parentTableSchema, childTableSchema);
    }

    protected void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName) {
      AddRelation(relationName, parentTableName, childTableName, parentColumnName, childColumnName, null, null);
    }

    /// <summary>
    /// AddDbCommand fires before the command is registered with the command set.
    /// </summary>
    protected void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat, string parameterMarkerFormat) {
      OnAddDbCommand(this, new AddDbCommandEventArgs(command, tableName));
      Provider.AddCommand(command, tableName, identifierDelimiterFormat, parameterMarkerFormat);
    }

    protected void AddCommand(IDbCommand command, string tableName) {
      OnAddDbCommand(this, new AddDbCommandEventArgs(command, tableName));
      Provider.AddCommand(command, tableName);
    }

    /// <summary>
    /// Asks DefineTable handlers whether to leave a table out; with no handler, nothing is
    /// suppressed. When the command set prefixes names with their schema, the key and the name
    /// passed to handlers become "schema.table", so dbo and Orders give "dbo.Orders". The first
    /// answer for each key is stored and reused.
    /// </summary>
    protected bool SuppressAddTableOrRelation(string tableName, string schema = null) {
      bool suppress = false;
      if (DefineTable != null) {
        if (Provider.PrefixTableNameWithSchema && !string.IsNullOrEmpty(schema)) {
          tableName = schema + "." + tableName;
        }
        if (!PassedTables.TryGetValue(tableName, out suppress)) {
          DefineTableEventArgs e = new DefineTableEventArgs(tableName, schema);
          DefineTable(this, e);
          PassedTables.Add(tableName, e.Suppress);
          suppress = e.Suppress;
        }
      }
      return suppress;
    }

    public event EventHandler<DefineTableEventArgs> DefineTable;
    public event EventHandler<TranslateFilterSyntaxEventArgs> TranslateFilterSyntax;
    public event EventHandler<ExecuteDbCommandEventArgs> ExecuteDbCommand;
    public event EventHandler<AddDbCommandEventArgs> AddDbCommand;

    /// <summary>
    /// Handlers receive this provider as the sender, not the command set that raised the event.
    /// </summary>
    protected virtual void OnTranslateFilterSyntax(object sender, TranslateFilterSyntaxEventArgs e) {
      if (TranslateFilterSyntax != null) {
        TranslateFilterSyntax(this, e);
      }
    }

    /// <summary>
    /// Unlike filter translation, this passes the incoming sender on unchanged.
    /// </summary>
    protected virtual void OnAddDbCommand(object sender, AddDbCommandEventArgs e) {
      if (AddDbCommand != null) {
        AddDbCommand(sender, e);
      }
    }

    protected virtual void OnExecuteDbCommand(object sender, ExecuteDbCommandEventArgs e) {
      if (ExecuteDbCommand != null) {
        ExecuteDbCommand(sender, e);
      }
    }

    public event DbConnectionDataProviderInitializedHandler InitializationCompleted;

    protected virtual void OnDbConnectionDataProviderInitialized(DbConnectionDataProviderInitializedEventArgs e) {
      if (InitializationCompleted != null) {
        InitializationCompleted(this, e);
      }
    }

    protected IDbConnection Connection {
      get { return _connection; }
      set { _connection = value; }
    }

    /// <summary>
    /// Setting true raises InitializationCompleted every time, with the command set in the event
    /// args; setting false raises nothing.
    /// </summary>
    protected bool Initialized {
      get {
        return _initialized;
      }
      set {
        _initialized = value;
        if (value) {
          OnDbConnectionDataProviderInitialized(new DbConnectionDataProviderInitializedEventArgs(Provider));
        }
      }
    }

    public bool SupportGetParentRow {
      get { return Provider.SupportGetParentRow; }
      set { Provider.SupportGetParentRow = value; }
    }

    public bool SupportSorting {
      get { return Provider.SupportSorting; }
      set { Provider.SupportSorting = value; }
    }

    public bool MinimalSelect {
      get { return Provider.MinimalSelect; }
      set { Provider.MinimalSelect = value; }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool UseLegacyColumnNames {
      get { return Provider.UseLegacyColumnNames; }
      set { Provider.UseLegacyColumnNames = value; }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool ColumnCaching {
      get { return Provider.ColumnCaching; }
      set { Provider.ColumnCaching = value; }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool DisableIdentifierValidation {
      get { return Provider.DisableIdentifierValidation; }
      set { Provider.DisableIdentifierValidation = value; }
    }

    public bool CancelBeforeClose {
      get { return Provider.CancelBeforeClose; }
      set { Provider.CancelBeforeClose = value; }
    }

    /// <summary>
    /// This member and the four after it call Init first whenever Initialized is false, so the
    /// command set is filled before it is read.
    /// </summary>
    public bool SupportsAnyBaseTable {
      get {
        if (!Initialized) {
          Init();
        }
        return ((IDataProvider)Provider).SupportsAnyBaseTable;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public ReadOnlyCollection<ITable> Tables {
      get {
        if (!Initialized) {
          Init();
        }
        return ((IDataProvider)Provider).Tables;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public ReadOnlyCollection<ITableRelation> Relations {
      get {
        if (!Initialized) {
          Init();
        }
        return ((IDataProvider)Provider).Relations;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public ITable GetTable(string tableName) {
      if (!Initialized) {
        Init();
      }
      return ((IDataProvider)Provider).GetTable(tableName);
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public ITableRelation GetRelation(string relationName) {
      if (!Initialized) {
        Init();
      }
      return ((IDataProvider)Provider).GetRelation(relationName);
    }

    /// <summary>
    /// Unlike the table and relation members, this forwards directly without triggering Init.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers) {
      ((ICanHandleUsedIdentifiers)Provider).SetUsedIdentifiers(identifiers);
    }
  }
}
