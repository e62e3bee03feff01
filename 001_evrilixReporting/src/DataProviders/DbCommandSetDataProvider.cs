/*
 * Collects database commands as named tables, records relations between them, and hands the
 * reporting engine a fresh copy of a table each time it asks for one. AddCommand trims the SQL and
 * tokenizes it, with the grammar parser first and the regex tokenizer as fallback. It derives the
 * physical schema and table name from the FROM part and records them in the name maps. It then
 * stores a master DbCommandWrapper and a second command clone used for parameter binding, each on
 * its own cloned connection. AddRelation resolves physical names only for commands already added,
 * so relations declared earlier keep the names they were given. GetTable binds command parameters
 * once per table, and Dispose releases the stored commands, the master wrappers and any temporary
 * wrappers still registered.
 */
using evrilix.Reporting.DataProviders.SqlTokenizer;
using Irony;
using Irony.Parsing;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Data provider implementation for a set of DbCommands. This legacy data provider will be replaced with <see cref="SqlProvider"/>.</summary>
    /// <example>
    /// <code language="C#"><![CDATA[
    /// DbCommandSetDataProvider commandSetDataProvider = new DbCommandSetDataProvider();
    /// commandSetDataProvider.AddCommand(new OleDbCommand("SELECT * FROM Customers"), "Customers");
    /// commandSetDataProvider.AddCommand(new OleDbCommand("SELECT * FROM Orders"), "Orders");
    /// commandSetDataProvider.AddRelation("Customer_Orders", "Customers", "Orders", "CustomerID", "CustomerID");
    /// 
    /// LL.LlDefineDatasource(commandSetDataProvider);
    /// LL.LlPrint();
    /// ]]></code>
    /// <code language="VB.NET"><![CDATA[
    /// Dim commandSetDataProvider As New DbCommandSetDataProvider()
    /// commandSetDataProvider.AddCommand(New OleDbCommand("SELECT * FROM Customers"), "Customers")
    /// commandSetDataProvider.AddCommand(New OleDbCommand("SELECT * FROM Orders"), "Orders")
    /// commandSetDataProvider.AddRelation("Customer_Orders", "Customers", "Orders", "CustomerID", "CustomerID")
    /// 
    /// LL.LlDefineDatasource(commandSetDataProvider)
    /// LL.LlPrint()
    /// ]]></code>
    /// </example>
    [DataProviderThreadSafeness(DataProviderThreadSafeness = DataProviderThreadSafeness.Full)]
    public sealed class DbCommandSetDataProvider : IDataProvider, ICanHandleUsedIdentifiers, IDisposable, ISupportsLogger, ISupportsParameters
    {
        /// <summary>
        /// Set once by Dispose(bool), so a second Dispose call or a later finalizer run returns at
        /// once.
        /// </summary>
        private bool            _disposed;
        /// <summary>
        /// Backing field for MinimalSelect: the provider-wide default, which each table may
        /// override in AddCommand.
        /// </summary>
        private bool            _minimalSelect;
        /// <summary>
        /// Relations in insertion order; AddRelation keeps RelationName unique with an ordinal
        /// string comparison.
        /// </summary>
        private List<ITableRelation> _relations = new List<ITableRelation>();
        /// <summary>
        /// Holds only the master DbCommandWrapper instances created in AddCommand; GetTable hands
        /// out clones of them, never these objects.
        /// </summary>
        private List<ITable>    _tables = new List<ITable>();
        /// <summary>
        /// Wrappers registered through AddTempTable; every access goes through _tempTableLocker
        /// because they may be added and removed from several threads.
        /// </summary>
        private List<DbCommandWrapper> _tempTables = new List<DbCommandWrapper>();
        private object          _tempTableLocker = new object();
        private ILlLogger       _logger;

        /// <summary>
        /// Turns each command parameter into a bindable datasource parameter; created in the
        /// constructor and never replaced, so the ISupportsParameters members can rely on it.
        /// </summary>
        private readonly DefaultParameterBinder _parameterBinder;

        /// <summary>
        /// Physical table name mapped to its schema, filled only when PrefixTableNameWithSchema is
        /// off, so that two commands reading the same unqualified table name from different schemas
        /// are rejected.
        /// </summary>
        internal Dictionary<string, string> TableSchemas = new Dictionary<string, string>();
        /// <summary>
        /// Logical table name mapped to (schema, physical name), for example "Customers" to ("dbo",
        /// "Cust"); AddRelation reads it to find physical names and AddCommand uses it to reject a
        /// second command with the same logical name.
        /// </summary>
        internal Dictionary<string, KeyValuePair<string, string>> LocalizedTableNames = new Dictionary<string, KeyValuePair<string, string>>();
        internal Dictionary<string, string> ColumnAliases = new Dictionary<string, string>();
        internal Dictionary<string, FieldValueConverter> FieldValueConverters;
        /// <summary>
        /// Cached relation queries keyed by relation, one map per direction; SetUsedIdentifiers
        /// empties both so they are built again for the next run.
        /// </summary>
        internal Dictionary<ITableRelation, CachedRelationQuery> SqlChildQueryMap = new Dictionary<ITableRelation, CachedRelationQuery>();
        internal Dictionary<ITableRelation, CachedRelationQuery> SqlParentQueryMap = new Dictionary<ITableRelation, CachedRelationQuery>();
        /// <summary>
        /// Logical table name mapped to a command clone that is separate from the one inside the
        /// wrapper; parameter binding reads it, and Dispose disposes every entry.
        /// </summary>
        internal Dictionary<string, IDbCommand> CommandMap = new Dictionary<string, IDbCommand>();
        /// <summary>
        /// Connection type mapped to its parameter marker format, such as "@{0}"; the first command
        /// added for a connection type decides the entry.
        /// </summary>
        internal Dictionary<Type, string> ParameterFormatMap = new Dictionary<Type, string>();

        internal Dictionary<string, ITableRow> SchemaRowCache = new Dictionary<string, ITableRow>();
        internal readonly object SchemaRowCacheLock = new object();
        /// <summary>
        /// Logical table names whose command parameters were already handed to the binder, so
        /// binding happens at most once per table.
        /// </summary>
        private HashSet<string> _tablesWithResolvedParameters = new HashSet<string>();

        #region Constructor

        /// <summary>Initializes a new instance of the <see cref="DbCommandSetDataProvider"/> class.</summary>
        public DbCommandSetDataProvider()
        {
            // Defaults for the public switches; they are read when AddCommand creates a wrapper,
            // so changing them affects only commands added later.
            UseLegacyColumnNames = false;
            UseJoinsForParentRow = true;
            Support1to1Sortings = true;
            CaseSensitive = true;
            CancelBeforeClose = true;
            SupportGetCount = true;
            SupportSorting = true;
            // Goes through the MinimalSelect setter, which only stores the value here because
            // _tables is still empty.
            MinimalSelect = true;
            ColumnCaching = true;
            SupportGetParentRow = true;

            // The binder receives this provider, and the handler added next turns string values
            // into typed values before they reach a parameter.
            _parameterBinder = new DefaultParameterBinder(this);
            _parameterBinder.BeforeUpdateDatasourceParameter += BeforeParameterBinderUpdatesParameter;
            // Default pattern: the whole name must be one or more characters from
            // _validIdentifierPattern, so "Order Details" passes while "[Orders]" or a name with a
            // quote fails.
            RegExForTableName = "^" + _validIdentifierPattern + "+$"; // default: no special characters
        }

        #endregion Constructor

        #region Enums and helper structs

        /// <summary>Enables the fast SQL query method using a minimal SQL parser.</summary>
        /// <remarks>If the query cannot be parsed, the default, maximal SQL query method is used.</remarks>
        public bool MinimalSelect
        {
            get => _minimalSelect;
            set
            {
                // The new value is also pushed to every master wrapper, so setting it after
                // AddCommand overwrites the per-table choice made there, including tables where it
                // was forced to false.
                _minimalSelect = value;
                foreach (var table in _tables)
                {
                    (table as DbCommandWrapper).MinimalSelect = value;
                }
            }
        }

        #endregion Enums and helper structs

        #region ISupportsParameters implementation

        IParameterBinder ISupportsParameters.ParameterBinder => _parameterBinder;

        /// <summary>
        /// True only when the binder reports at least one binding, which
        /// BuildDatasourceParametersForCommandParameters creates for tables whose commands have
        /// parameters.
        /// </summary>
        bool ISupportsParameters.IsParametrized => _parameterBinder != null && _parameterBinder.HasBindings;

        /// <summary>
        /// Goes through the same once-per-table bookkeeping as GetTable, so a table whose
        /// parameters were already bound, or a name without a stored command, causes no work.
        /// </summary>
        void ISupportsParameters.RefreshParametersForTable(string tableName)
        {
            if (tableName == null)
            {
                throw new ArgumentNullException(nameof(tableName));
            }
            BuildDatasourceParametersForCommandParameters(tableName);
        }

        /// <summary>
        /// Raised by the binder before it writes a value to a target; only string values headed for
        /// an IDbDataParameter are converted, using the parameter's DbType, so a string can be
        /// typed for a parameter of DbType Int32 before the command runs. Any other combination
        /// passes through unchanged.
        /// </summary>
        private void BeforeParameterBinderUpdatesParameter(object sender, UpdateDatasourceParameterEventArgs e)
        {
            if (e.TargetObject is IDbDataParameter parameter && e.Value is string stringValue)
            {
                e.Value = DbCommandSetDataProviderHelper.TypedValueFromDbType(parameter.DbType, stringValue);
            }
        }

        #endregion ISupportsParameters implementation

        #region IDisposable implementation

        /// <summary>Releases all commands and tables held by the provider.</summary>
        public void Dispose()
        {
            // Standard dispose pattern: releases managed resources, then suppresses the finalizer
            // because nothing is left for it to do.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~DbCommandSetDataProvider()
        {
            // The finalizer path passes false, so no commands or wrappers are touched here; it
            // only marks the instance as disposed.
            Dispose(false);
        }

        private void Dispose(bool disposing)
        {
            if (_disposed)
            {
                return;
            }

            if (disposing)
            {
                // Disposes the parameter-binding clones first, then the master wrappers, which own
                // the other command clones.
                foreach (IDbCommand command in CommandMap.Values)
                {
                    command.Dispose();
                }

                foreach (ITable table in _tables)
                {
                    ((DbCommandWrapper)table).Dispose();
                }

                // Holding the lock also covers a wrapper that removes itself through
                // RemoveTempTable while being disposed, because Monitor locks can be re-entered on
                // the same thread.
                lock (_tempTableLocker)
                {
                    // Always disposes the first entry, so the loop ends only when each temporary
                    // wrapper's Dispose takes it out of _tempTables.
                    while (_tempTables.Count > 0)
                    {
                        _tempTables[0].Dispose();
                    }
                }
            }

            _disposed = true;
        }

        #endregion IDisposable implementation

        #region Properties

        /// <summary>If set to <c>true</c>, the legacy regular expression based SQL tokenizer is used.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool UseLegacyRegexSqlTokenizer { get; set; }

        /// <summary>Modifies the column names via a callback method.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public Func<string, string> IdentifierModificator { get; set; }

        /// <summary>Regular expression for table names pattern.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public string RegExForTableName
        {
            get => _regExForTableName;
            set
            {
                // The compiled Regex is dropped only when the pattern really changes, so assigning
                // the same string again keeps the cached instance.
                if (_regExForTableName != value)
                {
                    _regExForTableName = value;
                    _regExInstanceForTableName = null;
                }
            }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal Regex RegExForTableNameInstance
        {
            get
            {
                // Built lazily from the current pattern on first use after a change;
                // RegexOptions.Compiled makes that first build more costly, which is why the
                // instance is cached.
                if (_regExInstanceForTableName == null)
                {
                    _regExInstanceForTableName = new Regex(RegExForTableName, RegexOptions.Compiled | RegexOptions.CultureInvariant);
                }
                return _regExInstanceForTableName;
            }
        }


        /// <summary>If set to <c>true</c>, full support for legacy column name format is provided.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool UseLegacyColumnNames { get; set; }
        /// <summary>When set to true, GetParentRow is supported and the related row is available in the designer.</summary>
        public bool SupportGetParentRow { get; set; }
        /// <summary>When set to true, Sorting is supported and changeable in the designer.</summary>
        public bool SupportSorting { get; set; }
        /// <summary>When set to true, GetCount is supported and the record count available in the designer.</summary>
        public bool SupportGetCount { get; set; }
        /// <summary>When set to true, table and column names are case-sensitive.</summary>
        public bool CaseSensitive { get; set; }
        /// <summary>When set to true, the provider accesses the database via joined commands to avoid open/close of commands.</summary>
        public bool UseJoinsForParentRow { get; set; }
        /// <summary>When set to true, 1:1 sortings are possible in the designer.</summary>
        public bool Support1to1Sortings { get; set; }
        /// <summary>When set to true, the provider adds a table with arbitrary name to the connection. Always returns true.</summary>
        public bool SupportsAnyBaseTable => true;
        /// <summary>Adds the schema name to the table name in SQL statements.</summary>
        public bool PrefixTableNameWithSchema { get; set; }
        /// <summary>
        /// Internal switch with no public setter; it is not read within this class.
        /// </summary>
        internal bool UseMsAccessSqlSyntax { get; set; }
        /// <summary>If set to <c>true</c>, a double connection must not be used and the cancel command is called before the connection is closed.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool CancelBeforeClose { get; set; }
        /// <summary>If set to <c>true</c>, the passed command is disposed after it has been added.</summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool DisposeCommand { get; set; }

        /// <summary>Setting this to false disables column caching.</summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ColumnCaching { get; set; }

        #endregion Properties

        #region IDataProvider implementations

        /// <summary>
        /// AsReadOnly returns a wrapper over the live list, so tables added later also show up
        /// through a collection obtained earlier.
        /// </summary>
        ReadOnlyCollection<ITable> IDataProvider.Tables => _tables.AsReadOnly();

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations => _relations.AsReadOnly();

        /// <summary>
        /// When set to true, disables the identifier validation support.
        /// <para>This may be a security risk, table and field names are inserted into the query without sanitizing.</para>
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool DisableIdentifierValidation { get; set; }

        #endregion IDataProvider implementations

        internal ILlLogger Logger
        {
            get
            {
                // Falls back to a shared default logger when SetLogger was never called, so
                // callers can always log without a null check.
                return _logger ?? LoggingHelper.LlCoreDebugOutputLogger;
            }
        }

        /// <summary>
        /// Must not be called using reflection.
        /// </summary>
        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            // The first logger set stays unless the caller asks to override it, so a later caller
            // passing overrideExisting false cannot replace a logger already in place.
            if (_logger == null || overrideExisting)
            {
                _logger = logger;
            }
        }

        /// <summary>Retrieves the command type from a database command.</summary>
        /// <param name="command">The command.</param>
        /// <returns>The command type.</returns>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal static DbCommandType GetCommandType(IDbCommand command)
        {
            // Dereferences command.Connection and its connection string, so the command must
            // already have a connection. The checks run in order and the first match wins, so a
            // command on a SQL Server native client connection string counts as SqlCommand even if
            // it is an OleDbCommand.
            DbCommandType result = DbCommandType.Generic;
            Type commandType = command.GetType();
            string connectionString = command.Connection.ConnectionString.ToUpperInvariant();
            // Spaces are stripped before the second provider test, so "Provider = SQLNCLI11" in
            // the connection string is also recognised.
            if (commandType.FullName == "System.Data.SqlClient.SqlCommand" || connectionString.Contains("SQL SERVER NATIVE CLIENT") || connectionString.Replace(" ", string.Empty).Contains("PROVIDER=SQLNCLI"))
            {
                result = DbCommandType.SqlCommand;
            }
            else if (command.Connection.GetType().FullName.Equals("MySql.Data.MySqlClient.MySqlConnection", StringComparison.Ordinal))
            {
                result = DbCommandType.MySqlCommand;
            }
            else if (connectionString.Contains("MICROSOFT.JET.OLEDB") || connectionString.Contains("MICROSOFT.ACE.OLEDB"))
            {
                result = DbCommandType.AccessCommand;
            }
            else if (commandType.Name == "AdomdCommand")
            {
                // The next three checks compare only the short type name, so a command type of
                // that name is recognised whatever namespace it lives in.
                result = DbCommandType.AdomdCommand;
            }
            else if (commandType.Name == "NpgsqlCommand")
            {
                result = DbCommandType.PostgresSQLCommand;
            }
            else if (commandType.Name == "OracleCommand")
            {
                result = DbCommandType.OracleCommand;
            }
            else if (commandType.FullName.Equals("System.Data.OleDb.OleDbCommand", StringComparison.Ordinal))
            {
                result = DbCommandType.OleDbCommand;
            }
            else if (commandType.FullName.Equals("System.Data.Odbc.OdbcCommand", StringComparison.Ordinal))
            {
                result = DbCommandType.OdbcCommand;
            }
            // Generic is returned when nothing matched, for example for a command type that none
            // of the checks above names.
            return result;
        }

        #region Event definitions

        /// <summary>
        /// The event is fired when a database command gets executed.
        /// The command can be changed in this event.
        /// </summary>
        public event EventHandler<ExecuteDbCommandEventArgs> ExecuteDbCommand;

        /// <summary>
        /// The event is fired when a filter expression should be translated for use by the database provider.
        /// </summary>
        public event EventHandler<TranslateFilterSyntaxEventArgs> TranslateFilterSyntax;

        internal event EventHandler<GetNativeAggregateFunctionNameEventArgs> GetNativeAggregateFunctionName;

        #endregion Event definitions

        #region Legacy event invokers

        /// <summary>
        /// Returns the name of of the provider-specific aggregate function. If no mapping path was registered
        /// for the passed aggregate function, the upper case value of the NativeAggregateFunction enum is returned.
        /// </summary>
        /// <param name="function">The aggregate function.</param>
        /// <returns>The SQL name of the aggregate function.</returns>
        internal string GetSqlAggregateFunctionName(NativeAggregateFunction function)
        {
            // Copying the delegate to a local first keeps the null check and the call on the same
            // delegate even if handlers are detached in between.
            EventHandler<GetNativeAggregateFunctionNameEventArgs> handler = GetNativeAggregateFunctionName;
            if (handler == null)
            {
                // Without a handler, the enum member's name upper-cased with the invariant culture
                // is used as the SQL function name.
                return function.ToString().ToUpperInvariant();
            }
            // All handlers share one args object, so the PhysicalName set by the last handler in
            // the chain is the one returned.
            GetNativeAggregateFunctionNameEventArgs args = new GetNativeAggregateFunctionNameEventArgs(function);
            handler(this, args);
            return args.PhysicalName;
        }

        /// <summary>
        /// The command is passed by reference so a handler can swap in a different command object;
        /// the caller then runs whatever args.Command holds.
        /// </summary>
        internal void OnExecuteDbCommand(ref IDbCommand command, string tableName, int? recordLimit)
        {
            EventHandler<ExecuteDbCommandEventArgs> handler = ExecuteDbCommand;
            if (handler != null)
            {
                ExecuteDbCommandEventArgs args = new ExecuteDbCommandEventArgs(command, tableName, recordLimit);
                handler(this, args);
                command = args.Command;
            }
        }


        /// <summary>
        /// Name and result are written back only when a handler exists; the return value tells the
        /// caller whether a handler translated the expression part, and false means the default
        /// translation applies.
        /// </summary>
        internal bool OnTranslateFilterSyntax(string tableName, LlExpressionPart part, int argumentCount, ref object name, object[] arguments, ref object result)
        {
            EventHandler<TranslateFilterSyntaxEventArgs> handler = TranslateFilterSyntax;
            if (handler != null)
            {
                TranslateFilterSyntaxEventArgs args = new TranslateFilterSyntaxEventArgs(tableName, part, argumentCount, name, arguments, result);
                handler(this, args);
                name = args.Name;
                result = args.Result;
                return args.Handled;
            }
            return false;
        }

        #endregion Legacy event invokers

        /// <summary>Sets the used identifiers for this process.</summary>
        /// <param name="identifiers">The identifiers sent by LL.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            // The identifiers themselves are not used; the call only clears both relation query
            // caches so that queries are built again for the new set of fields.
            SqlChildQueryMap.Clear();
            SqlParentQueryMap.Clear();
        }

        /// <summary>Gets the identifier pattern.</summary>
        /// <param name="identifierDelimiterFormat">The identifier delimiter format.</param>
        /// <returns>The Identifier Pattern</returns>
        internal static string GetIdentifierPattern(string identifierDelimiterFormat)
        {
            string identifierPattern;
            // A missing or bare "{0}" format means names are not delimited, so an identifier is
            // any run of characters other than a dot: "sales.Orders" yields the two matches
            // "sales" and "Orders".
            if (identifierDelimiterFormat == null || identifierDelimiterFormat == "{0}")
            {
                identifierPattern = "([^.]+)";
            }
            else
            {
                // The placeholder is swapped for a marker word before escaping, because
                // Regex.Escape would otherwise escape the braces of "{0}" and the later replace
                // would not find it.
                identifierPattern = identifierDelimiterFormat.Replace("{0}", "pLaceHoldeR");

                identifierPattern = Regex.Escape(identifierPattern);
                // Example: "[{0}]" becomes "[pLaceHoldeR]", then "\[pLaceHoldeR]" after escaping,
                // then "\[(.+?)]". The lazy group makes "[dbo].[Orders]" give two matches rather
                // than one match spanning both names.
                identifierPattern = identifierPattern.Replace("pLaceHoldeR", "(.+?)");
            }
            return identifierPattern;
        }


        /// <summary>Adds a database command to the set by passing a custom identifier delimiter format.</summary>
        /// <param name="command">The IDbCommand object.</param>
        /// <param name="tableName">The name of the database command used in List &amp; Label.</param>
        /// <param name="identifierDelimiterFormat">A string defining how identifiers should be delimited. {0} is the placeholder for the identifier name.<example>{0} for raw identifier names, [{0}] for names like [Identifier (With Space)]</example></param>
        /// <param name="parameterMarkerFormat">Use for databases that are not in NetFx45Compatibility mode, like PostgreSql. If you add a command with param placeholders like [Param], provide [{0}] as the parameter marker format.</param>
        /// <remarks>If the query is too complex so that <see cref="MinimalSelect"/> fails to parse it, try setting <see cref="DbCommandSetDataProvider.MinimalSelect"/> to false.</remarks>
        public void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat, string parameterMarkerFormat)
        {
            // Logged before any checks, so this log line names the SQL template even for calls
            // that are rejected below.
            Logger.Info(LogCategory.DataProvider, "AddCommand(Name: '{1}'), MinimalSelect={2}\r\n   --> SQL Template: {0}", command.CommandText, tableName, MinimalSelect);

            if (command.Connection == null)
            {
                throw new ArgumentException("The passed IDbCommand cannot be used without a valid IDbConnection assigned.");
            }

            if (string.IsNullOrEmpty(tableName))
            {
                throw new ArgumentNullException(nameof(tableName), "Please provide a valid table name.");
            }

            // Trailing semicolons are removed so the statement can be tokenized and later extended
            // with clauses without a separator ending up in the middle.
            command.CommandText = command.CommandText.TrimEnd(';');

            bool useMinimalSelect = MinimalSelect;

            if (GetCommandType(command) == DbCommandType.AdomdCommand)
            {
                // Adomd commands never use the minimal select path, whatever the provider-wide
                // setting is.
                useMinimalSelect = false;
                Logger.Warn(LogCategory.DataProvider, "Overriding MinimalSelect to false for this table, AdomdCommands cannot be parsed.");
            }

            Dictionary<string, string> userDefinedAliases = new Dictionary<string, string>();

            ITokenizedSqlQuery tokenizedSql = null;
            // Stored procedures are not tokenized, so they get no schema bookkeeping and no
            // user-defined aliases, and tokenizedSql stays null for the wrapper.
            if (command.CommandType != CommandType.StoredProcedure)
            {
                // Start from the logical name, so if the FROM part cannot be split into schema and
                // name, the physical name stays equal to the table name the caller passed.
                string physicalTableName = tableName;
                string physicalSchema = null;

                string identifierPattern = GetIdentifierPattern(identifierDelimiterFormat);
                tokenizedSql = TokenizeSql(command.CommandText, identifierPattern, tableName);

                if (tokenizedSql.SuccessfullyParsed)
                {
                    if (useMinimalSelect)
                    {
                        // Only the minimal select path needs the physical name; with it off, the
                        // physical name stays the logical one and the schema stays null.
                        ExtractSchemaAndName(tokenizedSql.From, identifierPattern, ref physicalTableName, ref physicalSchema);
                    }
                }
                else
                {
                    // A partial parse from the regex tokenizer is still kept in tokenizedSql, but
                    // this table then uses the full query method.
                    useMinimalSelect = false;
                    Logger.Warn(LogCategory.DataProvider, "Overriding MinimalSelect to false, SQL cannot be parsed: \n{0}", command.CommandText);
                }

                if (string.IsNullOrEmpty(identifierDelimiterFormat))
                {
                    // The delimiter format is only normalized for the wrapper; the identifier
                    // pattern above was built from the caller's original value.
                    identifierDelimiterFormat = "{0}";
                }

                if (PrefixTableNameWithSchema && !string.IsNullOrEmpty(physicalSchema))
                {
                    // Example: logical name "Orders" with schema "sales" found in FROM becomes
                    // "sales.Orders", and that prefixed name is the key used by every map below
                    // and by the wrapper.
                    tableName = physicalSchema + "." + tableName;
                }
                if (!PrefixTableNameWithSchema)
                {
                    // Without the schema prefix, two commands reading the same physical table are
                    // allowed only if they also share its schema: "sales.Orders" then "hr.Orders"
                    // throws, while two commands over "dbo.Orders" are accepted.
                    if (TableSchemas.TryGetValue(physicalTableName, out var scheme))
                    {
                        if (scheme != physicalSchema)
                        {
                            throw new ListLabelIdenticalTableNamesException(physicalTableName);
                        }
                    }
                    else
                    {
                        TableSchemas.Add(physicalTableName, physicalSchema);
                    }
                }

                // Each logical table name may be registered once; a second AddCommand with the
                // same name throws before anything is added to _tables.
                if (LocalizedTableNames.ContainsKey(tableName))
                {
                    throw new ListLabelIdenticalTableNamesException(tableName);
                }

                // Stores (schema, physical name) under the logical name so AddRelation can
                // translate relation table names later.
                LocalizedTableNames.Add(tableName, new KeyValuePair<string, string>(physicalSchema, physicalTableName));

                try
                {
                    // Alias extraction is optional: a failure is logged and the command is still
                    // added with whatever aliases were collected.
                    tokenizedSql.ExtractUserDefinedAliasesTo(userDefinedAliases);
                }
                catch (ListLabelException le)
                {
                    Logger.Warn(LogCategory.DataProvider, "Extracting user defined aliases failed, check the query syntax for command {0}. Message: {1}", command.CommandText, le.Message);
                }
            }

            // The wrapper and CommandMap each get their own clone, each on its own connection
            // where cloning allows, so the caller's command is never executed or disposed by the
            // provider. GetCommandType is called on the original, whose connection the checks
            // above required.
            DbCommandWrapper wrapper = new DbCommandWrapper(this, CloneCommand(command), tokenizedSql, tableName, identifierDelimiterFormat, GetCommandType(command), userDefinedAliases)
            {
                MinimalSelect = useMinimalSelect,
                SupportGetParentRow = SupportGetParentRow,
                SupportsSorting = SupportSorting,
                SupportsCount = SupportGetCount,
                IsMasterInstance = true
            };

            _tables.Add(wrapper);
            // Dictionary.Add throws on a duplicate key, which is how a repeated name for a stored
            // procedure command, skipped by the check above, is detected.
            CommandMap.Add(tableName, CloneCommand(command));

            // Runs on the original command; for a new connection type without an explicit format
            // it may open and close the caller's connection to read the marker format.
            PopulateParameterFormatMap(command, parameterMarkerFormat);

            if (DisposeCommand)
            {
                // The original can be disposed safely here because everything kept by the provider
                // works on clones.
                command.Dispose();
            }
        }

        /// <summary>
        /// Adds a database command to the set.
        /// </summary>
        /// <param name="command">The IDbCommand object.</param>
        /// <param name="tableName">The name of the database command used in List &amp; Label.</param>
        public void AddCommand(IDbCommand command, string tableName)
        {
            // Chooses the delimiter format from the command type: OLE DB and Access commands use
            // square brackets, every other type uses double quotes. Unquoted names in FROM still
            // work because they fall back to the dot split in ExtractSchemaAndName.
            DbCommandType dbType = GetCommandType(command);
            if (dbType == DbCommandType.OleDbCommand || dbType == DbCommandType.AccessCommand)
            {
                AddCommand(command, tableName, "[{0}]", null);
            }
            else
            {
                AddCommand(command, tableName, "\"{0}\"", null);
            }
        }

        /// <summary>Adds a relation between two commands.</summary>
        /// <param name="relationName">The name of the relation to be used in List &amp; Label.</param>
        /// <param name="parentTableName">The name of the command that should be the parent command.</param>
        /// <param name="childTableName">The name of the command that should be the child command.</param>
        /// <param name="parentColumnName">The name of the parent command's column.</param>
        /// <param name="childColumnName">The name of the child command's column.</param>
        public void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            AddRelation(relationName, parentTableName, childTableName, parentColumnName, childColumnName, null, null);
        }

        /// <summary>Adds a relation between two commands.</summary>
        /// <param name="relationName">The name of the relation to be used in List &amp; Label.</param>
        /// <param name="parentTableName">The name of the command that should be the parent command.</param>
        /// <param name="childTableName">The name of the command that should be the child command.</param>
        /// <param name="parentColumnName">The name of the parent command's column.</param>
        /// <param name="childColumnName">The name of the child command's column.</param>
        /// <param name="parentTableSchema">The schema of the parent table.</param>
        /// <param name="childTableSchema">The schema of the child table.</param>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName, string parentTableSchema, string childTableSchema)
        {
            Logger.Info(LogCategory.DataProvider, "AddRelation('{0}': [{1}].{2}.{3} <-> [{4}].{5}.{6})", relationName, parentTableSchema, parentTableName, parentColumnName, childTableSchema, childTableName, childColumnName);
            // Regex only for identifier pattern (which requires a raw name), because for "standard" identifier pattern it is not working becaus of the delimiters.
            if (!DisableIdentifierValidation)
            {
                Regex regex = RegExForTableNameInstance;
                if (!regex.IsMatch(parentTableName) || !regex.IsMatch(childTableName) || !regex.IsMatch(parentColumnName) || !regex.IsMatch(childColumnName) || (parentTableSchema != null && !regex.IsMatch(parentTableSchema)) || (childTableSchema != null && !regex.IsMatch(childTableSchema)))
                {
                    throw new LL_BadDatabaseStructure_Exception("Table, column and schema names must not contain special characters or quotes.");
                }
            }

            // Relation names are compared ordinally and must be unique, because GetRelation
            // returns the first relation with a matching name.
            if (_relations.FindIndex(rel => rel.RelationName == relationName) != -1)
            {
                throw new LL_BadDatabaseStructure_Exception("A relation with the name '" + relationName + "' has been defined already. Use a unique name for each relation.");
            }

            DbCommandTableRelation newRelation = new DbCommandTableRelation(relationName, parentTableName, childTableName, parentColumnName, childColumnName)
            {
                ParentTableSchema = parentTableSchema,
                ChildTableSchema = childTableSchema,
                PhysicalChildTableName = childTableName,
                PhysicalParentTableName = parentTableName
            };

            // When the child is a logical name registered by AddCommand, its recorded schema and
            // physical name replace the ones passed in. Example: "Orders" added over
            // "sales.OrderData" gives schema "sales" and physical name "OrderData".
            if (LocalizedTableNames.TryGetValue(childTableName, out var pair))
            {
                newRelation.ChildTableSchema = pair.Key;
                newRelation.PhysicalChildTableName = pair.Value;
            }
            else
            {
                newRelation.PhysicalChildTableName = childTableName;
            }

            // Same lookup for the parent; a name not registered through AddCommand is used as both
            // logical and physical name, and the passed schema remains.
            if (LocalizedTableNames.TryGetValue(parentTableName, out var parentPair))
            {
                newRelation.ParentTableSchema = parentPair.Key;
                newRelation.PhysicalParentTableName = parentPair.Value;
            }
            else
            {
                newRelation.PhysicalParentTableName = parentTableName;
            }

            if (PrefixTableNameWithSchema)
            {
                // With prefixing on, a schema must come either from the call or from the table's
                // registration. Only a schema passed in the call is prefixed here: "dbo" and
                // "Customers" give "dbo.Customers".
                if (string.IsNullOrEmpty(parentTableSchema) && string.IsNullOrEmpty(newRelation.ParentTableSchema))
                {
                    throw new ListLabelException("Parent table schema must be neither null nor empty");
                }

                newRelation.ParentTableName = string.IsNullOrEmpty(parentTableSchema) ? parentTableName : parentTableSchema + "." + parentTableName;

                // Same rule for the child: at least one source of schema must be non-empty, else
                // the relation is rejected before it is stored.
                if (string.IsNullOrEmpty(childTableSchema) && string.IsNullOrEmpty(newRelation.ChildTableSchema))
                {
                    throw new ListLabelException("Child table schema must be neither null nor empty");
                }

                newRelation.ChildTableName = string.IsNullOrEmpty(childTableSchema) ? childTableName : childTableSchema + "." + childTableName;
            }

            _relations.Add(newRelation);
        }

        /// <summary>Gets a table by name.</summary>
        /// <param name="tableName">The name.</param>
        /// <returns>The IDataProvider object.</returns>
        ITable IDataProvider.GetTable(string tableName)
        {
            // Linear search with an ordinal name comparison; only the first wrapper with the name
            // counts, and null is returned when none matches.
            foreach (DbCommandWrapper tableTemplate in _tables)
            {
                if (tableTemplate.TableName == tableName)
                {
                    // Parameters are turned into datasource parameters before the first copy is
                    // handed out, so the binder knows them by the time the table is used.
                    BuildDatasourceParametersForCommandParameters(tableName);
                    // A clone is returned so that each caller works on its own wrapper and the
                    // master in _tables keeps no per-use state.
                    return tableTemplate.Clone();
                }
            }
            return null;
        }

        private void BuildDatasourceParametersForCommandParameters(string tableName)
        {
            // Returns early for tables already handled and for names without a stored command, so
            // repeated GetTable calls bind each parameter only once.
            if (_tablesWithResolvedParameters.Contains(tableName) || !CommandMap.ContainsKey(tableName))
            {
                return;
            }
            // Works on the CommandMap clone, not on the wrapper's command, so the bindings point
            // at that clone's parameters.
            BuildDatasourceParametersForCommandParameters(CommandMap[tableName]);
            _tablesWithResolvedParameters.Add(tableName);
        }

        internal void BuildDatasourceParametersForCommandParameters(IDbCommand command)
        {
            if (command.Parameters.Count <= 0)
            {
                return;
            }

            foreach (IDbDataParameter parameter in command.Parameters)
            {
                // Binds the Value property of each parameter, which is later updated through the
                // binder and converted by BeforeParameterBinderUpdatesParameter.
                _parameterBinder.BindProperty(null, parameter, "Value", null);
            }
        }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            foreach (ITableRelation relation in _relations)
            {
                if (relation.RelationName == relationName)
                {
                    return relation;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the live alias dictionary of the master wrapper, so changes to it affect all
        /// later clones of that table; null means no table has that name.
        /// </summary>
        internal Dictionary<string, string> GetUserDefinedAliases(string tableName)
        {
            foreach (DbCommandWrapper wrapper in _tables)
            {
                if (wrapper.TableName == tableName)
                {
                    return wrapper.UserDefinedAliases;
                }
            }
            return null;
        }

        /// <summary>
        /// Temporary wrappers are kept only so that Dispose can release those still open; the lock
        /// guards against concurrent add and remove.
        /// </summary>
        internal void AddTempTable(DbCommandWrapper table)
        {
            lock (_tempTableLocker)
            {
                _tempTables.Add(table);
            }
        }

        internal void RemoveTempTable(DbCommandWrapper table)
        {
            lock (_tempTableLocker)
            {
                _tempTables.Remove(table);
            }
        }

        internal void LogExecutedCommand(IDbCommand command)
        {
            // Checks the log level first so that command text and parameter values are only
            // formatted when debug output is wanted.
            if (Logger.WantOutput(LogLevels.Debug, LogCategory.DataProvider))
            {
                Logger.Debug(LogCategory.DataProvider, "Executing database command {0}", command.CommandText);
                if (command.Parameters.Count > 0)
                {
                    Logger.Debug(LogCategory.DataProvider, "Parameters:");
                    foreach (DbParameter param in command.Parameters)
                    {
                        // Parameter values print with ToString; a null value prints as "(null)".
                        Logger.Debug(LogCategory.DataProvider, "{0} -> {1}", param.ParameterName, param.Value != null ? param.Value.ToString() : "(null)");
                    }
                    Logger.Debug(LogCategory.DataProvider, "-----------");
                }
            }
        }

        /// <summary>
        /// Recursive: an alias or a derived table is stripped first and the remaining text is
        /// parsed again. physicalTableName and physicalSchema are changed only when a split
        /// succeeds, so the caller's starting values survive any fallback.
        /// </summary>
        private void ExtractSchemaAndName(string fromToken, string identifierPattern, ref string physicalTableName, ref string physicalSchema)
        {
            // Despite its name, this flag decides whether the extracted names are validated at the
            // end; disabling identifier validation or taking a fallback branch turns it off.
            bool writeLog = !DisableIdentifierValidation;

            fromToken = fromToken.Trim();

            // The last " AS " wins, so "dbo.Orders AS o" is parsed again as just "o", and "o"
            // becomes the physical table name.
            int index = fromToken.LastIndexOf(" AS ", StringComparison.OrdinalIgnoreCase);
            // Matches a parenthesised subquery followed by an alias made of identifier characters:
            // "(SELECT * FROM t) sub" captures " sub", which the recursion trims to "sub".
            Regex derivedTableRegEx = new Regex(@"^\(.*\)([\p{L}\p{N} \.\-_\$%&#/\t]*)$");

            if (index != -1)
            {
                ExtractSchemaAndName(fromToken.Substring(index + " AS ".Length), identifierPattern, ref physicalTableName, ref physicalSchema);
            }
            else if (fromToken.TrimStart().StartsWith("(") && derivedTableRegEx.IsMatch(fromToken))
            {
                Match derivedTableMatch = derivedTableRegEx.Match(fromToken);
                ExtractSchemaAndName(derivedTableMatch.Groups[1].ToString(), identifierPattern, ref physicalTableName, ref physicalSchema);
            }
            else
            {
                // The identifier pattern finds delimited names. With "\"(.+?)\"", the text
                // "\"dbo\".\"Orders\"" gives two matches, while unquoted "dbo.Orders" gives none
                // and goes to the dot split below.
                MatchCollection matches = Regex.Matches(fromToken, identifierPattern);
                if (matches.Count == 0)
                {
                    // Fallback for undelimited names: "Orders" yields only a table name,
                    // "dbo.Orders" yields schema "dbo" and table "Orders", and three or more parts
                    // only log a warning.
                    string[] parts = fromToken.Split('.');

                    if (parts.Length == 1)
                    {
                        physicalTableName = parts[0];
                    }
                    else if (parts.Length == 2)
                    {
                        physicalSchema = parts[0];
                        physicalTableName = parts[1];
                    }
                    else
                    {
                        // On this path the names keep their starting values, normally the logical
                        // table name and a null schema, and validation is skipped.
                        Logger.Warn(LogCategory.DataProvider, "Could not extract schema and name from the query's FROM clause. Try setting MinimalSelect to false when using user-defined SQL queries.");
                        Logger.Warn(LogCategory.DataProvider, "     FROM was: " + fromToken);

                        writeLog = false; // fallback handled
                    }
                }
                else if (matches.Count == 1)
                {
                    // Result("$1") returns the first capture group, the name without its
                    // delimiters, so "[Orders]" yields "Orders".
                    physicalTableName = matches[0].Result("$1");
                }
                else if (matches.Count == 2)
                {
                    // Two delimited names are read as schema followed by table; a third part, such
                    // as a database or server qualifier, ends up in the branch below.
                    physicalSchema = matches[0].Result("$1");
                    physicalTableName = matches[1].Result("$1");
                }
                else
                {
                    Logger.Warn(LogCategory.DataProvider, "Could not extract schema and name from the query's FROM clause. Try setting MinimalSelect to false when using user-defined SQL queries.");
                    Logger.Warn(LogCategory.DataProvider, "     FROM was: " + fromToken);
                    writeLog = false; // fallback handled
                }
            }

            if (writeLog)
            {
                Regex regex = RegExForTableNameInstance;
                // Names that fail the table name pattern throw. Example: FROM "[Orders]" with the
                // double-quote pattern falls to the dot split, gives "[Orders]", and the brackets
                // fail the default pattern. Empty or null parts are not checked.
                if ((!string.IsNullOrEmpty(physicalTableName) && !regex.IsMatch(physicalTableName)) || (!string.IsNullOrEmpty(physicalSchema) && !regex.IsMatch(physicalSchema)))
                {
                    Logger.Error(LogCategory.DataProvider, "Could not extract table schema/name. FROM clause was: {0}", fromToken);
                    Logger.Error(LogCategory.DataProvider, "PhysicalTableName: {0}", physicalTableName);
                    Logger.Error(LogCategory.DataProvider, "PhysicalSchema: {0}", physicalSchema);
                    throw new LL_BadDatabaseStructure_Exception(string.Format("The table or schema name could not be extracted. This can be caused by unknown formats of table names, e.g. when using [Table] or `Table`({0}). Use the identifierDelimiterFormat parameter to specify the name format.", physicalTableName));
                }
            }
        }

        private ITokenizedSqlQuery TokenizeSql(string query, string identifierPattern, string tableName)
        {
            try
            {
                ITokenizedSqlQuery tokenizedSql = null;
                // The grammar parser runs first unless the legacy switch is set; the regex
                // tokenizer is the fallback and is the only one that uses the identifier pattern.
                if (!UseLegacyRegexSqlTokenizer)
                {
                    Logger.Debug(LogCategory.DataProvider, "Parsing SQL for '{0}' by grammar", tableName);
                    SqlGrammarTokenizer tokenizer = new SqlGrammarTokenizer(query, _cachedSqlLanguage.Value);
                    tokenizedSql = tokenizer.GetTokenizedQuery();
                    // A null result means the grammar parse failed; its errors are logged with
                    // their locations before falling back.
                    if (tokenizedSql != null)
                    {
                        return tokenizedSql;
                    }

                    Logger.Warn(LogCategory.DataProvider, "Fallback to SqlRegexTokenizer because of parser errors:");
                    foreach (LogMessage logMessage in tokenizer.ParseErrors)
                    {
                        Logger.Warn(LogCategory.DataProvider, "   -> " + logMessage.Message + " (" + logMessage.Location.ToUiString() + ")");
                    }
                }

                Logger.Debug(LogCategory.DataProvider, "Parsing SQL for '{1}' by regex (identifier patter: {0})", identifierPattern, tableName);
                SqlRegexTokenizer legacyTokenizer = new SqlRegexTokenizer(query, identifierPattern);
                tokenizedSql = legacyTokenizer.GetTokenizedQuery();
                if (tokenizedSql != null)
                {
                    // A partial regex parse is still returned; AddCommand then sees
                    // SuccessfullyParsed false and turns off minimal select for this table.
                    if (!tokenizedSql.SuccessfullyParsed)
                    {
                        Logger.Warn(LogCategory.DataProvider, "SqlRegexTokenizer cannot parse the query, now using partial results.");
                    }
                    return tokenizedSql;
                }

                string error = "SQL parsing (RegexTokenizer) failed with errors: ";
                foreach (string errorDetail in legacyTokenizer.ParseErrors)
                {
                    error = error + errorDetail + ". ";
                }
                // Only when the regex tokenizer returns nothing at all does adding the command
                // fail, with all of its error details joined into one message.
                throw new LL_BadDatabaseStructure_Exception(error);
            }
            catch (ListLabelException)
            {
                // Exceptions of the library's own type pass through unchanged, so the message
                // built above reaches the caller as it is.
                throw;
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.DataProvider, "Error while parsing the query:" + ex.ToString());
                // Any other exception is logged with its full text and wrapped, so callers of
                // AddCommand only need to handle ListLabelException.
                throw new ListLabelException("Error while parsing the query: " + ex.Message, ex);
            }
        }

        private void PopulateParameterFormatMap(IDbCommand command, string parameterMarkerFormat)
        {
            // Keyed by connection type, so the first command added for a given type decides the
            // marker format for all later commands using it.
            if (!ParameterFormatMap.ContainsKey(command.Connection.GetType()))
            {
                if (string.IsNullOrEmpty(parameterMarkerFormat))
                {
                    if (GetCommandType(command) == DbCommandType.SqlCommand)
                    {
                        // SqlCommand-type connections use "@{0}" without asking the database.
                        ParameterFormatMap.Add(command.Connection.GetType(), "@{0}");
                    }
                    else if (command.Connection is DbConnection dbConnection)
                    {
                        // For other connection types the format is read from the
                        // "DataSourceInformation" schema table, which needs an open connection.
                        DbCommandSetDataProviderHelper.SafeOpen(dbConnection);
                        DataTable schemaDataTable = dbConnection.GetSchema("DataSourceInformation");
                        DataProviderHelper.LogDataTableStructure(Logger, schemaDataTable);
                        // An in-memory database's connection stays open, because closing it would
                        // throw away the data held in memory.
                        if (!IsInMemoryDatabase(dbConnection))
                        {
                            dbConnection.Close();
                        }
                        // The first row's ParameterMarkerFormat column holds the format string the
                        // provider reports for parameter markers.
                        string parameterMarkerFormatFromSchema = schemaDataTable.Rows[0]["ParameterMarkerFormat"].ToString();
                        ParameterFormatMap.Add(command.Connection.GetType(), parameterMarkerFormatFromSchema);
                    }
                }
                else
                {
                    // An explicit marker format from the caller wins, as long as no format is
                    // stored yet for this connection type.
                    ParameterFormatMap.Add(command.Connection.GetType(), parameterMarkerFormat);
                }
            }
        }

        internal IDbCommand CloneCommand(IDbCommand command)
        {
            IDbCommand result = null;
            // Preferred path: the command type's own Clone. If the clone still shares the caller's
            // connection object, it gets a connection of its own, so the provider never uses the
            // caller's connection to run queries.
            if (command is ICloneable cloneableCommand)
            {
                result = cloneableCommand.Clone() as IDbCommand;
                if (command.Connection == result.Connection)
                {
                    result.Connection = CloneConnection(command.Connection);
                }
                return result;
            }

            Logger.Debug(LogCategory.DataProvider, "Command does not implement ICloneable, try my best to clone it myself.");
            // Manual copy for commands without ICloneable: text, timeout, command type and, for
            // each parameter, only its name and value are carried over to a command created from
            // the same connection.
            result = command.Connection.CreateCommand();
            result.CommandText = command.CommandText;
            foreach (IDbDataParameter param in command.Parameters)
            {
                IDbDataParameter newParam = result.CreateParameter();
                newParam.ParameterName = param.ParameterName;
                newParam.Value = param.Value;
                result.Parameters.Add(newParam);
            }
            result.CommandTimeout = command.CommandTimeout;
            result.CommandType = command.CommandType;
            // The copy is then moved to a cloned connection so it does not share the caller's
            // connection.
            result.Connection = CloneConnection(command.Connection);
            return result;
        }

        internal IDbConnection CloneConnection(IDbConnection connection)
        {
            // An in-memory database must be reached through the very same connection, since a new
            // connection would open a separate, empty database.
            if (IsInMemoryDatabase(connection))
            {
                return connection;
            }
            if (connection is ICloneable cloneableConnection)
            {
                IDbConnection newConnection = cloneableConnection.Clone() as IDbConnection;
                // A cloned connection may come back already open; it is closed so the provider
                // opens it when it needs it.
                if (newConnection.State != ConnectionState.Closed)
                {
                    newConnection.Close();
                }
                return newConnection;
            }
            // Connections without ICloneable are rebuilt from their connection string.
            return CreateConnectionFromConnectionString(connection.ConnectionString, connection);
        }

        private IDbConnection CreateConnectionFromConnectionString(string connectionString, IDbConnection connection)
        {
            // A "provider" keyword in the connection string, as used by OLE DB, is tried first
            // through the registered ADO.NET provider factories; a name that is not registered
            // leads on to the next attempt.
            if (connectionString.ToUpperInvariant().Contains("PROVIDER"))
            {
                DbConnectionStringBuilder helper = new DbConnectionStringBuilder
                {
                    ConnectionString = connectionString
                };
                if (helper.ContainsKey("provider"))
                {
                    IDbConnection result = CreateConnectionByProviderFactory(helper["provider"].ToString(), connectionString);
                    if (result != null)
                    {
                        return result;
                    }
                }
            }
            try
            {
                // Next attempt: create the same connection type through its parameterless
                // constructor and assign the connection string; a failure is only logged.
                IDbConnection result = (IDbConnection)Activator.CreateInstance(connection.GetType());
                result.ConnectionString = connectionString;
                return result;
            }
            catch (Exception ex)
            {
                Logger.Warn(LogCategory.DataProvider, "Could not clone the connection by activating a new type instance: {0} ({1})", ex.Message, ex.GetType().Name);
            }
            if (connection.GetType().FullName == "Npgsql.NpgsqlConnection")
            {
                // Npgsql connections get one more try through the factory registered under the
                // invariant name "Npgsql".
                IDbConnection result = CreateConnectionByProviderFactory("Npgsql", connectionString);
                if (result != null)
                {
                    return result;
                }
            }
            foreach (System.Configuration.ConnectionStringSettings setting in System.Configuration.ConfigurationManager.ConnectionStrings)
            {
                // Last resort: a connection string entry in the application configuration whose
                // text is exactly the same as this one supplies the provider name for the factory.
                // The first such entry whose provider is unknown ends the search.
                if (setting.ConnectionString != connectionString)
                {
                    continue;
                }
                IDbConnection result = CreateConnectionByProviderFactory(setting.ProviderName, connectionString);
                if (result == null)
                {
                    break;
                }
                return result;
            }
            // Reached only when every attempt above produced no connection.
            throw new ListLabelException("Provider type does not support cloning connections and the connection is not available via the DbProviderFactories. The associated IDbConnection type must implement ICloneable or the provider must be properly registered with ADO.NET.");
        }

        private IDbConnection CreateConnectionByProviderFactory(string providerName, string connectionString)
        {
            try
            {
                // DbProviderFactories.GetFactory throws ArgumentException for an unregistered
                // provider name; that case returns null so the caller can try the next option.
                DbConnection result = DbProviderFactories.GetFactory(providerName).CreateConnection();
                result.ConnectionString = connectionString;
                return result;
            }
            catch (ArgumentException)
            {
                return null;
            }
        }

        /// <summary>
        /// Static lock and cache shared by all provider instances in the process.
        /// </summary>
        private static readonly object _lockObject = new object();
        private static Dictionary<string, bool> _inMemoryDatabaseCache = new Dictionary<string, bool>();

        /// <summary>
        /// The answer is cached per connection string for the lifetime of the process, so the first
        /// connection seen with a given string decides the result for every later connection with
        /// the same string.
        /// </summary>
        internal bool IsInMemoryDatabase(IDbConnection connection)
        {
            string connectionString = connection.ConnectionString;
            bool isInMemoryDatabase;
            lock (_lockObject)
            {
                if (!_inMemoryDatabaseCache.TryGetValue(connectionString, out isInMemoryDatabase))
                {
                    // Connection types whose full name contains this marker are treated as
                    // in-memory, so their connections are shared and kept open as above.
                    if (connection.GetType().FullName.Contains("RSSBus"))
                    {
                        // https://www.cdata.com/drivers/salesforce/dotnet/help/DataReader/ExecuteReader.htm
                        isInMemoryDatabase = true;
                    }
                    else
                    {
                        // for compatibility reasons
                        isInMemoryDatabase = connectionString.StartsWith(@"Data Source=:memory:");
                    }
                    // Everything runs under the lock, so concurrent first calls with the same
                    // string cannot both try to add it, which would throw.
                    _inMemoryDatabaseCache.Add(connectionString, isInMemoryDatabase);
                }
            }
            return isInMemoryDatabase;
        }

        internal void SetFieldValueConverter(string tableName, string columnName, FieldValueConverter converter)
        {
            // Created on first use, so GetFieldValueConverter must treat a null map as having no
            // converters.
            if (FieldValueConverters == null)
            {
                FieldValueConverters = new Dictionary<string, FieldValueConverter>();
            }
            // Key format is "table.column"; the first converter registered for a key is kept and
            // later ones are ignored.
            string key = tableName + "." + columnName;
            if (!FieldValueConverters.ContainsKey(key))
            {
                FieldValueConverters.Add(key, converter);
            }
        }

        internal FieldValueConverter GetFieldValueConverter(string tableName, string fieldName)
        {
            // Null means no converter was ever registered, which callers handle the same way as no
            // converter for this field.
            if (FieldValueConverters == null)
            {
                return null;
            }
            string key = tableName + "." + fieldName;
            if (FieldValueConverters.TryGetValue(key, out var valueConverger))
            {
                return valueConverger;
            }
            return null;
        }

        /// <summary>
        /// Characters allowed in table, column and schema names: letters, digits, space, dot,
        /// hyphen, underscore, $, %, &amp;, #, slash and tab. The constructor wraps it into a
        /// whole-string pattern.
        /// </summary>
        private const string _validIdentifierPattern = @"[\p{L}\p{N} \.\-_\$%&#/\t]";

        private string _regExForTableName;
        private Regex _regExInstanceForTableName;
        /// <summary>
        /// Irony's LanguageData for the SQL grammar is built only once and shared by every
        /// instance; ExecutionAndPublication makes concurrent first uses wait for a single build
        /// instead of each building their own.
        /// </summary>
        private static Lazy<LanguageData> _cachedSqlLanguage = new Lazy<LanguageData>(() => new LanguageData(new SqlGrammar()), System.Threading.LazyThreadSafetyMode.ExecutionAndPublication);
    }
}
