/*
 * Copies tables from other data providers or from application tables into a fresh in-memory SQLite
 * database and exposes them through the SQLite connection base class. AddTable and AddRelation
 * only record tables, optional aliases and relation definitions. Init then opens the connection,
 * creates one SQLite table per recorded table from its first row or schema row, fills it with
 * parameterised inserts, registers a SELECT command for it and finally registers the recorded
 * relations. DateTime and bool values are written as text, and matching converters are registered
 * so values read back regain their .NET types.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// The InMemoryDataProvider allows to create an "in-memory" database to get access to newer features like a Window Functions or a WHERE-condition for a SubTable without using an external database. 
    /// </summary>
    [DataProviderThreadSafeness(DataProviderThreadSafeness = DataProviderThreadSafeness.None)]
    public sealed class InMemoryDataProvider : SQLiteConnectionDataProvider
    {
        /// <summary>
        /// Source tables in the order they were added; Init loads them in this order.
        /// </summary>
        List<ITable> _tables = new List<ITable>();
        /// <summary>
        /// Relation definitions kept until Init hands them to the base class.
        /// </summary>
        readonly List<InMemoryDataRelation> _relations = new List<InMemoryDataRelation>();

        /// <summary>
        /// Every relation name handed out so far, used by AddRelation to keep names unique.
        /// </summary>
        readonly HashSet<string> _passedRelationNames = new HashSet<string>();
        /// <summary>
        /// Maps a source table name to the alias it gets in the SQLite database; names without an
        /// entry keep their own name.
        /// </summary>
        readonly Dictionary<string, string> _tableDictionary = new Dictionary<string, string>();
        private string GetExternalTableName(string tableName)
        {
            return _tableDictionary.TryGetValue(tableName, out string alias) ? alias : tableName;
        }

        #region IDataProvider Implementation
        /// <summary>
        /// Returns at once while Initialized is true, so tables and relations added after a
        /// completed Init are not loaded.
        /// </summary>
        protected override void Init()
        {
            if (Initialized)
                return;

            // we need to specify so many options because we need to maximize speed (we just allways operate on a read-only data here)
            // hopefully it will be enough to pass as parameter to the SQLite-Provider (sqlite>3.8.1) when using the standard ADO.Net SQLite Provider
            var connectionString = "Data Source=:memory:;Version=3;New=True;Count Changes=off;Journal Mode=off;Synchronous=off;";

            // The connection type is looked up at run time and created with the connection string;
            // :memory: gives a database that lives only as long as this connection.
            var connection = Activator.CreateInstance(DataProviderHelper.GetSQLiteConnectionType(), connectionString) as IDbConnection;
            connection.Open();

            foreach (var table in _tables)
            {
                var tableName = GetExternalTableName(table.TableName);
                // Tables for which SuppressAddTableOrRelation returns true are neither created nor
                // registered.
                if (SuppressAddTableOrRelation(tableName))
                    continue;

                //First create the necessary table
                IDbCommand createTableCommand;
                // The enumerator is shared by schema detection and the insert loop: the first row
                // both defines the CREATE TABLE columns and is the first row inserted by the
                // do-while below.
                using (IEnumerator<ITableRow> enumerator = table.Rows.GetEnumerator())
                {
                    ITableRow row = null;
                    var isSchemaRow = false;
                    if (enumerator.MoveNext())
                    {
                        row = enumerator.Current;
                    }
                    else
                    {
                        // An empty table falls back to its SchemaRow; a table that throws
                        // NotImplementedException for it is treated like one without a schema row.
                        try
                        {
                            row = table.SchemaRow;
                        }
                        catch (System.NotImplementedException) { }

                        // With neither data nor schema the table is only recorded in PassedTables
                        // and gets no SQLite table and no command.
                        if (row == null)
                        {
                            Logger.Warn(LogCategory.DataProvider, "InMemoryDataProvider: the table contains no data and {0} was not registered", tableName);
                            PassedTables.Add(tableName, true);
                            continue;
                        }
                        // Schema-only tables are created without rows.
                        isSchemaRow = true;
                    }

                    // Table creation and all inserts for this table run in one transaction,
                    // committed after the last row is written.
                    var transaction = connection.BeginTransaction();

                    var command = connection.CreateCommand();
                    command.CommandText = GetCreateTableString(row);
                    command.ExecuteNonQuery();

                    if (!isSchemaRow)
                    {
                        var insertBuilder = new StringBuilder("INSERT INTO \"" + tableName.Replace("\"", "\"\"") + "\"(");
                        // Column count and names come from the first row and later rows are read
                        // by index, so every row is expected to have the same columns in the same
                        // order.
                        int columnCount = enumerator.Current.Columns.Count;
                        for (int i = 0; i < columnCount; i++)
                        {
                            insertBuilder.Append('"').Append(enumerator.Current.Columns[i].ColumnName.Replace("\"", "\"\"")).Append('"');
                            if (i != (columnCount - 1))
                                insertBuilder.Append(",");
                        }
                        insertBuilder.Append(") VALUES(");
                        // One parameter per column, named @p0, @p1 and so on; for columns A, B and
                        // C of table T the statement reads INSERT INTO "T"("A","B","C")
                        // VALUES(@p0,@p1,@p2).
                        var parameters = new IDbDataParameter[columnCount];
                        for (int i = 0; i < columnCount; i++)
                        {
                            insertBuilder.Append("@p" + i.ToString());
                            var parameter = command.CreateParameter();
                            parameter.ParameterName = "@p" + i;

                            // Parameters are added to the reused command once; only their values
                            // change from row to row.
                            command.Parameters.Add(parameter);
                            parameters[i] = parameter;

                            if (i != (columnCount - 1))
                                insertBuilder.Append(",");
                        }
                        insertBuilder.Append(")");
                        command.CommandText = insertBuilder.ToString();

                        // A do-while is used because the first row is already current from the
                        // schema step.
                        do
                        {   //loop all rows
                            for (int i = 0; i < columnCount; i++)
                                //loop all columns
                                parameters[i].Value = ConvertColumnValue(enumerator.Current.Columns[i]);

                            command.ExecuteNonQuery();
                        }
                        while (enumerator.MoveNext());
                    }
                    transaction.Commit();
                }
                //Now create the necessary statement to query the table
                var idCommand = connection.CreateCommand();
                // Names are wrapped in double quotes with inner quotes doubled, so a table named
                // a"b is queried as "a""b".
                idCommand.CommandText = $"SELECT * FROM \"{tableName.Replace("\"", "\"\"")}\"";
                // AddCommand receives the external table name and two format strings, one quoting
                // a name and one prefixing it with @.
                AddCommand(idCommand, tableName, "\"{0}\"", "@{0}");
            }

            // Relations are added after all tables and skipped when either side was suppressed;
            // their table names are passed unchanged, without alias lookup, so they have to match
            // the names used in the database.
            foreach (var rel in _relations)
            {
                if (SuppressAddTableOrRelation(rel.ParentTableName) || SuppressAddTableOrRelation(rel.ChildTableName))
                    continue;

                base.AddRelation(rel.RelationName, rel.ParentTableName, rel.ChildTableName, rel.ParentColumnName, rel.ChildColumnName);
            }

            Initialized = true;
        }

        /// <summary>
        /// Turns a cell into a value SQLite can store: null and DBNull pass through, DateTime
        /// becomes its round-trip "o" string, bool becomes "1" or "0", Guid becomes its string form
        /// and anything else is passed as it is.
        /// </summary>
        private object ConvertColumnValue(ITableColumn column)
        {
            if (column.Content == null)
            {
                return null;
            }

            if (System.Convert.IsDBNull(column.Content))
            {
                return System.DBNull.Value;
            }

            if (column.DataType == typeof(System.DateTime))
            {
                return ((System.DateTime)column.Content).ToString("o");
            }

            if (column.DataType == typeof(bool) || column.DataType == typeof(bool?))
            {
                return (bool)column.Content ? "1" : "0";
            }

            if (column.DataType == typeof(System.Guid))
            {
                return column.Content.ToString();
            }

            return column.Content;
        }

        /// <summary>
        /// typeToUse always equals the column's own type; the work done here is registering, under
        /// the table's external name and the column name, a converter for DateTime and bool columns
        /// that undoes the text conversion of ConvertColumnValue when values are read.
        /// </summary>
        private void CheckAndAdjustColumnType(ITableRow row, ITableColumn column, out System.Type typeToUse)
        {
            typeToUse = column.DataType;

            FieldValueConverter converter = null;
            if (column.DataType == typeof(System.DateTime))
            {
                // sqlite seems to treat DateTime objects as numbers.
                converter = new FieldValueConverter(new FieldValueConverter.FieldValueConvertHandler(RevertDateToStringConversion), typeof(System.DateTime));
            }
            else if (column.DataType == typeof(bool) || column.DataType == typeof(bool?))
            {
                // SQLite does not support boolean types. Use a string-based int instead.
                converter = new FieldValueConverter(new FieldValueConverter.FieldValueConvertHandler(RevertBoolToStringConversion), typeof(bool));
            }

            if (converter != null)
            {
                Provider.SetFieldValueConverter(GetExternalTableName(row.TableName), column.ColumnName, converter);
            }
        }

        /// <summary>
        /// Parses the "o" string written by ConvertColumnValue back into a DateTime, keeping its
        /// kind; null and DBNull pass through, and a non-string or unparsable value throws
        /// InvalidOperationException.
        /// </summary>
        static object RevertDateToStringConversion(object originalValue)
        {
            if (originalValue == null || System.Convert.IsDBNull(originalValue))
            {
                return originalValue;
            }
            var strValue = originalValue as string;
            if (strValue == null)
            {
                throw new System.InvalidOperationException("Tried to revert type conversion (string to date) for an non-string type.");
            }
            if (!System.DateTime.TryParseExact(strValue, "o", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.RoundtripKind, out System.DateTime result))
            {
                throw new System.InvalidOperationException("Tried to revert type conversion (string to date) for an invalid date string: " + strValue);
            }
            return result;
        }

        /// <summary>
        /// Only "1" and "0" are accepted, becoming true and false; null and DBNull pass through,
        /// other strings throw InvalidOperationException and a non-string value fails the cast.
        /// </summary>
        static object RevertBoolToStringConversion(object originalValue)
        {
            if (originalValue == null || System.Convert.IsDBNull(originalValue))
            {
                return originalValue;
            }
            var strValue = (string)originalValue;
            if (strValue != "0" && strValue != "1")
            {
                throw new System.InvalidOperationException("Tried to revert type conversion (string to boolean) for a non-boolean type.");
            }
            return strValue == "1";
        }

        /// <summary>
        /// Maps Int16, Int32 and Int64 to INTEGER, Single, Double and Decimal to REAL, byte[] to
        /// BLOB and every other type, nullable numbers, DateTime, bool and Guid included, to TEXT;
        /// a table T with an int Id and a string Name gives CREATE TABLE "T"("Id" INTEGER,"Name"
        /// TEXT).
        /// </summary>
        private string GetCreateTableString(ITableRow row)
        {
            StringBuilder createBuilder = new StringBuilder("CREATE TABLE \"" + GetExternalTableName(row.TableName).Replace("\"", "\"\"") + "\"(");
            for (int i = 0; i < row.Columns.Count; i++)
            {
                if (i > 0)
                {
                    createBuilder.Append(",");
                }
                createBuilder.Append("\"" + row.Columns[i].ColumnName.Replace("\"", "\"\"") + "\"");

                // Called per column so the DateTime and bool converters are registered while the
                // table is being defined.
                CheckAndAdjustColumnType(row, row.Columns[i], out System.Type columnDataType);

                if (columnDataType == typeof(System.Int32)
                    || columnDataType == typeof(System.Int64)
                    || columnDataType == typeof(System.Int16))
                {
                    createBuilder.Append(" INTEGER");
                }
                else if (columnDataType == typeof(System.Single)
                        || columnDataType == typeof(System.Double)
                        || columnDataType == typeof(System.Decimal))
                {
                    createBuilder.Append(" REAL");
                }
                else if (columnDataType == typeof(byte[]))
                {
                    createBuilder.Append(" BLOB");
                }
                else
                {
                    createBuilder.Append(" TEXT");
                }
            }
            createBuilder.Append(")");

            return createBuilder.ToString();
        }
        #endregion

        /// <summary>
        /// Adds database table from a given data provider by name
        /// </summary>
        /// <param name="provider">The origin data provider.</param>
        /// <param name="tableName">The name of the table in the origin data provider.</param>
        /// <param name="tableAlias">The name what the table will have in this data provider.</param>
        public void AddTable(IDataProvider provider, string tableName, string tableAlias)
        {
            if (provider == null)
                throw new ListLabelException("The provider can not be null");
            if (string.IsNullOrEmpty(tableName))
                throw new ListLabelException("The tableName can not be null or empty");

            // The source provider resolves the table at once; a null result means the name is
            // unknown there.
            var table = provider.GetTable(tableName);
            if (table == null)
                throw new ListLabelException("The table was not found in the original data source: " + tableName);

            // The alias is keyed by the source name; Dictionary.Add throws if that name already
            // has an alias.
            if (!string.IsNullOrEmpty(tableAlias))
                _tableDictionary.Add(tableName, tableAlias);
            _tables.Add(table);
        }


        /// <summary>
        /// Adds database table from a given data provider by name
        /// </summary>
        /// <param name="provider">The origin data provider.</param>
        /// <param name="tableName">The name of the table in the origin data provider.</param>
        public void AddTable(IDataProvider provider, string tableName)
        {
            AddTable(provider, tableName, null);
        }

        /// <summary>
        /// Adds database table from a given application-defined table
        /// </summary>
        /// <param name="table">An application-defined table.</param>
        public void AddTable(ITable table)
        {
            // Application tables keep their own TableName in the database.
            if (table == null)
                throw new System.ArgumentNullException(nameof(table));

            _tables.Add(table);
        }

        /// <summary>
        /// Adds a relation. (It is strongly recommended to specify a relation name)
        /// </summary>
        [System.Obsolete("This method will be removed in future versions. Please use the overload that passes the relationName as first parameter and use null for this parameter for compatibility.")]
        public void AddRelation(string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            // Passing null lets AddRelation generate the name and number it on a clash.
            AddRelation(null, parentTableName, childTableName, parentColumnName, childColumnName);
        }

        /// <summary>
        /// Adds a relation.
        /// </summary>
        /// <param name="relationName">Name of the relation (maximum of 80 characters).</param>
        /// <param name="parentTableName">Name of the parent table.</param>
        /// <param name="childTableName">Name of the child table.</param>
        /// <param name="parentColumnName">Name(s) of the parent column(s).</param>
        /// <param name="childColumnName">Name(s) of the child column(s).</param>
        public void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            // compatibility constructor:
            var name = string.IsNullOrEmpty(relationName) ? parentTableName + "2" + childTableName : relationName;

            // Without a name the relation is called parent + "2" + child, for example
            // Orders2Items; numbering for clashes starts at 1.
            var uniqueId = 1;

            var initialName = name;
            // Only a null relationName is numbered on a clash, giving Orders2Items1, then
            // Orders2Items2 and so on; any other name, including an empty one replaced by the
            // generated name, throws when already taken.
            while (_passedRelationNames.Contains(name))
            {
                if (relationName != null)
                    throw new LL_BadDatabaseStructure_Exception($"A relation with the name '{relationName}' has been defined already. Use a unique name for each relation.");

                name = initialName + uniqueId.ToString();
                uniqueId++;
            }
            _passedRelationNames.Add(name);

            _relations.Add(new InMemoryDataRelation(name, parentTableName, childTableName, parentColumnName, childColumnName));
        }
    }

    /// <summary>
    /// Plain holder for one recorded relation; the constructor takes the two table names before the
    /// two column names.
    /// </summary>
    struct InMemoryDataRelation
    {
        public string RelationName;
        public string ParentColumnName;
        public string ChildColumnName;
        public string ParentTableName;
        public string ChildTableName;

        public InMemoryDataRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            RelationName = relationName;
            ParentColumnName = parentColumnName;
            ChildColumnName = childColumnName;
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
        }
    }
}
