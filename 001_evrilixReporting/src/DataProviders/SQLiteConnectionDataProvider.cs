/*
 * Adapts SQLite databases to the database data provider base. The connection is either taken as
 * given or built by reflection from a connection string. Init reads the table list from the
 * connection's schema, registers a SELECT * command for each table that is not suppressed, and
 * then parses the CREATE TABLE text in sqlite_master to register foreign-key relations. In-memory
 * databases are detected from the connection string and use the one shared connection without
 * opening or closing it, while file databases open and close around each schema step and give each
 * table command a cloned connection. Report filter functions are translated into SQLite SQL,
 * aggregates map to SQLite function names, and serialization stores the connection string and the
 * advanced filtering flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text;
using System.Data.Common;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;


namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Database data provider for SQLite connections.
    /// </summary>
    [Serializable]
    public class SQLiteConnectionDataProvider : DbConnectionDataProvider
    {
        /// <summary>
        /// Cached tri-state for IsInMemoryDatabase: -1 means not yet checked, 0 means a file
        /// database and 1 means an in-memory database.
        /// </summary>
        private int _isInMemoryDatabase = -1;
        /// <summary>
        /// Defaults to true. A serialized stream of version 1 keeps this default, because the
        /// deserializing constructor only reads the flag from version 2 on.
        /// </summary>
        private bool _supportsAdvancedFiltering = true;

        /// <summary>
        /// Initializes a SQLite data provider from an existing connection object.
        /// </summary>
        /// <param name="connection">IDbConnection object that handles the access to the SQLite database.</param>
        public SQLiteConnectionDataProvider(IDbConnection connection)
        {
            // The connection is accepted only when the full name of its runtime type matches by
            // ordinal comparison, so a derived connection class with a different name is rejected.
            if (!connection.GetType().FullName.Equals("System.Data.SQLite.SQLiteConnection", StringComparison.Ordinal))
                throw new ListLabelException("The connection object must be of type System.Data.SQLite.SQLiteConnection");

            this.Connection = connection;
        }

        /// <summary>
        /// Initializes a SQLite data provider from a defined connection string.
        /// </summary>
        /// <param name="connectionString">Connection string for the connection to the SQLite database.</param>
        public SQLiteConnectionDataProvider(string connectionString)
        {
            Connection = CreateConnection(connectionString);
        }

        /// <summary>
        /// Restores the provider from the versioned values that GetObjectData writes. The
        /// connection is rebuilt from the stored connection string rather than deserialized.
        /// </summary>
        protected SQLiteConnectionDataProvider(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            int version = info.GetInt32("SQLiteConnectionDataProvider.Version");
            if (version >= 1)
            {
                // re-create connection object
                this.Connection = CreateConnection(info.GetString("ConnectionString"));
            }
            if (version >= 2)
                _supportsAdvancedFiltering = info.GetBoolean("SupportsAdvancedFiltering");
        }

        /// <summary>
        /// Leaves Connection unset, so it must be assigned before Init or IsInMemoryDatabase is
        /// used, since both dereference it.
        /// </summary>
        internal SQLiteConnectionDataProvider()
        {
        }

        private IDbConnection CreateConnection(string connectionString)
        {
            // The SQLite connection type comes from DataProviderHelper and is constructed with the
            // connection string as its only argument. The as cast yields null if the created
            // object is not an IDbConnection.
            return Activator.CreateInstance(DataProviderHelper.GetSQLiteConnectionType(), connectionString) as IDbConnection;
        }

        private bool IsInMemoryDatabase
        {
            get
            {
                // Computed once on first use as a prefix test on the connection string, e.g. "Data
                // Source=:memory:;Version=3" yields 1. Later reads return the cached result.
                if (_isInMemoryDatabase == -1)
                    _isInMemoryDatabase = Connection.ConnectionString.StartsWith("Data Source=:memory:") ? 1 : 0;

                return _isInMemoryDatabase == 1;
            }
        }

        /// <inheritdoc />
        public override bool SupportsAdvancedFiltering
        {
            get
            {
                return _supportsAdvancedFiltering;
            }
            set
            {
                _supportsAdvancedFiltering = value;
            }
        }

        /// <inheritdoc />
        protected override void Init()
        {
            // do nothing if provider was initialized before
            if (Initialized)
                return;

            HashSet<string> relationNames = new HashSet<string>();
            // An in-memory SQLite database exists only while its connection stays open, so Open
            // and Close are skipped for it here and throughout Init. The connection is used in
            // whatever state it is already in.
            if (!IsInMemoryDatabase)
                Connection.Open();
            try
            {
                // get tables
                IDbCommand cmd;
                // GetSchema needs a DbConnection, so the IDbConnection is cast. Each row's
                // TABLE_NAME becomes one table of the provider.
                DataTable schemaTable = (Connection as System.Data.Common.DbConnection).GetSchema("Tables");
                DataProviderHelper.LogDataTableStructure(Logger, schemaTable);

                if (!IsInMemoryDatabase)
                    Connection.Close();

                foreach (DataRow tableSchemeRow in schemaTable.Rows)
                {
                    string tableName = tableSchemeRow["TABLE_NAME"].ToString();

                    // A table rejected by SuppressAddTableOrRelation gets no command, and the
                    // relation loop below also skips any foreign key that names it.
                    if (SuppressAddTableOrRelation(tableName, null))
                        continue;

                    // create command and update schema information
                    if (IsInMemoryDatabase)
                        cmd = Connection.CreateCommand();
                    else
                        cmd = (((ICloneable)Connection).Clone() as IDbConnection).CreateCommand();
                    // Embedded double quotes are doubled before the name is quoted, e.g. a table
                    // named A"B yields SELECT * FROM "A""B".
                    cmd.CommandText = string.Format(CultureInfo.InvariantCulture, "SELECT * FROM \"{0}\"", tableName.Replace("\"", "\"\""));
                    // Registers the command under the table name, together with the double-quote
                    // identifier pattern and the @name parameter pattern for this table's SQL.
                    AddCommand(cmd, tableName, "\"{0}\"", "@{0}");
                }

                // create relations
                string relationsSql = "SELECT sql FROM sqlite_master WHERE type='table'";

                if (!IsInMemoryDatabase)
                    Connection.Open();
                using (cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = relationsSql;
                    IDataReader reader;
                    if (IsInMemoryDatabase)
                        reader = cmd.ExecuteReader();
                    else
                        reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);
                    while (reader.Read())
                    {
                        // Only table definitions that contain REFERENCES, tested after
                        // upper-casing, are parsed for foreign keys.
                        if (reader.GetString(0).ToUpper(CultureInfo.InvariantCulture).Contains("REFERENCES"))
                        {
                            // Group 1 captures the columns inside FOREIGN KEY(...), group 2 the
                            // referenced table and group 3 the referenced columns, each with
                            // optional square brackets outside the capture. parentRegex captures
                            // the name of the table being created.
                            var fKeyRegex = new Regex(@"(?:.*)FOREIGN\s+KEY\s+\(\[?(.*?)\]?\)\s+REFERENCES\s+\[?(.*?)\]?\s?\(\[?(.*?)\]?\)", RegexOptions.IgnoreCase);
                            var parentRegex = new Regex(@"CREATE\s+TABLE\s+\[?(.*?)\]?\s*\(");
                            var fKeyMatches = fKeyRegex.Matches(reader.GetString(0));
                            var parentMatches = parentRegex.Match(reader.GetString(0));


                            // A table can point to mulitple tables or reference a key multiple times. Loop trough all matches.
                            foreach (Match fKeyMatch in fKeyMatches)
                            {
                                // The referenced table is treated as the child and the table that
                                // declares the FOREIGN KEY as the parent. Multi-column keys become
                                // tab-joined lists with brackets removed, e.g. ([A], B) gives A
                                // and B separated by a tab.
                                string childTable = fKeyMatch.Groups[2].ToString();
                                string[] childFields = fKeyMatch.Groups[3].ToString().Split(',').Select(field => field.Trim().Replace("[", "").Replace("]", "")).ToArray();
                                var childFieldString = string.Join("\t", childFields);
                                string parentTable = parentMatches.Groups[1].ToString();
                                string[] parentFields = fKeyMatch.Groups[1].ToString().Split(',').Select(field => field.Trim().Replace("[", "").Replace("]", "")).ToArray();
                                var parentFieldString = string.Join("\t", parentFields);

                                // ignore relations that we suppress
                                if (SuppressAddTableOrRelation(childTable, null) || SuppressAddTableOrRelation(parentTable, null))
                                    continue;

                                // A relation name is the child name, then "2", then the parent
                                // name, kept unique within this Init. For example, a second
                                // Orders2Items becomes Orders2Items1 and a third becomes
                                // Orders2Items2.
                                string relationName = childTable + "2" + parentTable;
                                int i = 1;
                                string relationNameFormat = relationName + "{0}";
                                while (relationNames.Contains(relationName))
                                {
                                    relationName = string.Format(CultureInfo.InvariantCulture, relationNameFormat, i);
                                    i++;
                                }
                                relationNames.Add(relationName);

                                AddRelation(relationName, childTable, parentTable, childFieldString, parentFieldString);
                            }
                        }
                    }
                    reader.Close();
                }
            }
            finally
            {
                // Initialized is set even when an exception leaves the try block, so later calls
                // return at the top of Init without running it again.
                if (!IsInMemoryDatabase)
                    Connection.Close();
                Initialized = true;
            }
        }

        /// <inheritdoc />
        protected override void OnTranslateFilterSyntax(object sender, TranslateFilterSyntaxEventArgs e)
        {
            // Only function parts are translated, and their names are upper-cased with the current
            // culture before matching. Any name not listed leaves Handled false.
            if (e.Part == LlExpressionPart.Function)
            {
                switch (e.Name.ToString().ToUpper())
                {
                    case "ABS":
                        e.Result = string.Format("(ABS({0}))", e.Arguments[0].ToString());
                        e.Handled = true;
                        break;

                    case "YEAR":
                        // strftime returns text, so the cast makes YEAR, MONTH and DAY yield
                        // integers, e.g. MONTH of '2020-03-05' gives 3.
                        e.Result = string.Format("(cast(strftime('%Y',{0}) as integer))", e.Arguments[0].ToString());
                        e.Handled = true;
                        break;

                    case "MONTH":
                        e.Result = string.Format("(cast(strftime('%m',{0}) as integer))", e.Arguments[0].ToString());
                        e.Handled = true;
                        break;

                    case "DAY":
                        e.Result = string.Format("(cast(strftime('%d',{0}) as integer))", e.Arguments[0].ToString());
                        e.Handled = true;
                        break;

                    case "STARTSWITH":
                        // Patterns are built with SQLite's || concatenation, so the second
                        // argument can be any SQL expression, e.g. STARTSWITH(Name, 'Ab') becomes
                        // (Name LIKE 'Ab'||'%').
                        e.Result = string.Format("({0} LIKE {1}||'%')", e.Arguments[0], e.Arguments[1]);
                        e.Handled = true;
                        break;
                    case "ENDSWITH":
                        e.Result = string.Format("({0} LIKE '%'||{1})", e.Arguments[0], e.Arguments[1]);
                        e.Handled = true;
                        break;
                    case "CONTAINS":
                        e.Result = string.Format("({0} LIKE '%'||{1}||'%')", e.Arguments[0], e.Arguments[1]);
                        e.Handled = true;
                        break;

                    case "ISNULLOREMPTY":
                        e.Result = string.Format("(({0} IS NULL) OR (LENGTH({0}) = 0))", e.Arguments[0]);
                        e.Handled = true;
                        break;

                    case "MID$":
                        // The start argument gets +1 appended before it reaches SUBSTR, whose
                        // positions start at 1, e.g. MID$(s, 2, 3) becomes SUBSTR(s,2+1,3). With
                        // two arguments, SUBSTR reads to the end of the string.
                        if (e.ArgumentCount == 2)
                            e.Result = string.Format("(SUBSTR({0},{1}))", e.Arguments[0].ToString(), e.Arguments[1].ToString() + "+1");
                        else
                            e.Result = string.Format("(SUBSTR({0},{1},{2}))", e.Arguments[0].ToString(), e.Arguments[1].ToString() + "+1", e.Arguments[2].ToString());
                        e.Handled = true;
                        break;

                    case "LEFT$":
                        e.Result = string.Format("(SUBSTR({0},1,{1}))", e.Arguments[0].ToString(), e.Arguments[1].ToString());
                        e.Handled = true;
                        break;

                    case "RIGHT$":
                        // A negative SUBSTR start counts back from the end, so RIGHT$(s, 3)
                        // becomes SUBSTR(s,-3,3), which is the last three characters.
                        e.Result = string.Format("(SUBSTR({0},-{1},{1}))", e.Arguments[0].ToString(), e.Arguments[1].ToString());
                        e.Handled = true;
                        break;

                    case "LEN":
                        e.Result = string.Format("(LENGTH({0}))", e.Arguments[0].ToString());
                        e.Handled = true;
                        break;

                    case "EMPTY":
                        // With one argument, or with a false second argument, the raw length is
                        // tested. A true second argument trims both sides first.
                        if (e.ArgumentCount == 1)
                            e.Result = string.Format("(LENGTH({0}) = 0)", e.Arguments[0]);
                        else if ((bool)e.Arguments[1])
                            e.Result = string.Format("(LENGTH(LTRIM(RTRIM({0}))) = 0)", e.Arguments[0]);
                        else
                            e.Result = string.Format("(LENGTH({0}) = 0)", e.Arguments[0]);
                        e.Handled = true;
                        break;
                }
            }
        }

        /// <inheritdoc />
        protected override string GetNativeAggregateFunctionName(NativeAggregateFunction functionInstance)
        {
            // Sum maps to TOTAL, while Min, Max, Count and Avg use their enum name upper-cased,
            // e.g. Avg becomes AVG. Every other function returns null.
            switch (functionInstance)
            {
                case NativeAggregateFunction.Sum:
                    return "TOTAL"; // This works more like Access' SUM(), while SUM in SQLite behaves like sp_SUM in TSQL

                case NativeAggregateFunction.Min:
                case NativeAggregateFunction.Max:
                case NativeAggregateFunction.Count:
                case NativeAggregateFunction.Avg:
                    return functionInstance.ToString().ToUpperInvariant();

                default:
                    return null;
            }
        }

        /// <inheritdoc />
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Version 2 adds SupportsAdvancedFiltering. The deserializing constructor reads each
            // value only when the stored version is high enough.
            info.AddValue("SQLiteConnectionDataProvider.Version", 2);

            // write connection parameters
            info.AddValue("ConnectionString", Connection.ConnectionString);
            info.AddValue("SupportsAdvancedFiltering", SupportsAdvancedFiltering);
        }
    }
}
