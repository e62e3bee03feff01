/*
 * Wraps one database command as a report table, keeping its SQL as a tokenized query whose
 * override properties are rewritten by SetUsedIdentifiers, ApplySort, ApplyFilter and
 * ApplyAdvancedFilter, each of which then regenerates Command.CommandText through ToSql. Rows
 * executes the command and streams DataReaderTableRow objects, while Count, SchemaRow and the
 * native aggregate path run on cloned commands or connections so the main command is left as it
 * is. State shared with other tables lives in the owning DbCommandSetDataProvider: parameter
 * formats, localized table names, the ColumnAliases map for 1:1 join columns, the schema row cache
 * and its lock, and the temp-table registry. TranslateFilterSyntax turns report expression parts
 * into SQL fragments and records the columns they reference, and ApplyAdvancedFilter later adds
 * those columns to its inner select, so translation has to come before ApplyAdvancedFilter.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using evrilix.Reporting.DataProviders.SqlTokenizer;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// This class wraps one IDbCommand and transforms it to an ITable.
    /// </summary>
    [TableSetUsedIdentifierDelayedMode]
    [SchemaRowUsageMode(SchemaRowUsageMode.Print)]
    [DebuggerDisplay("TableName: {TableName}; PhysicalTableName: {_physicalTableName}; TableSchema: {_tableSchema}; Count: {Count}, MasterInstance: {IsMasterInstance}")]
    internal class DbCommandWrapper : ITable, IAdvancedFiltering, IDisposable, ISupportNativeAggregateFunctions, ICanHandleUsedIdentifiers, ISupportTableOptions
    {
        #region member variables

        /// <summary>
        /// Backing field for SupportGetParentRow; its setter forces false whenever the command is a
        /// stored procedure.
        /// </summary>
        private bool _supportGetParentRow;
        /// <summary>
        /// Starts as true; only the SupportsSorting setter changes it, and that setter forces false
        /// for stored procedures.
        /// </summary>
        private bool _supportSorting = true;
        private bool _disposed;
        /// <summary>
        /// Starts as true, but the SupportsCount setter stores false unless MinimalSelect is on and
        /// the command is not a stored procedure.
        /// </summary>
        private bool _supportGetCount = true;
        /// <summary>
        /// Filled lazily by ConcatOperator the first time it is read and reused after that.
        /// </summary>
        private string _concatOperator;
        /// <summary>
        /// Physical table name (Value) and schema (Key) taken from LocalizedTableNames in the
        /// constructor; both stay null for stored procedures.
        /// </summary>
        private string _physicalTableName;
        /// <summary>
        /// Current ORDER BY list with ASC/DESC removed, set by ApplySort; ApplyAdvancedFilter adds
        /// these columns to its inner select so the outer query can still sort on them.
        /// </summary>
        private string _orderByFields = string.Empty;
        /// <summary>
        /// Identifiers for this table collected by SetUsedIdentifiers without duplicates;
        /// ApplyAdvancedFilter uses them as the outer select list.
        /// </summary>
        private List<string> _identifiersThisTable = new List<string>();
        private string _tableSchema;
        /// <summary>
        /// Parameter names for advanced filters, numbered from 1 (LLAdvancedFilterKeyVal1,
        /// LLAdvancedFilterKeyVal2, ...); TranslateFilterSyntax, ApplyAdvancedFilter and the native
        /// aggregate path all use it, so the names they produce match.
        /// </summary>
        private const string _advancedFilterParamFormat = "LLAdvancedFilterKeyVal{0}";
        /// <summary>
        /// Delimited column names that TranslateFilterSyntax emitted for Field parts;
        /// ApplyAdvancedFilter makes sure each one appears in the inner select.
        /// </summary>
        private List<string> _advancedFilterColumns = new List<string>();
        /// <summary>
        /// Built once by SortDescriptions and then returned from the cache on every later read.
        /// </summary>
        private List<string> _sortOrders;
        private DbCommandSetDataProvider _commandSet;
        /// <summary>
        /// Tokenized form of the command text; Clone and Rows allow it to be null, but most
        /// rewriting methods dereference it directly.
        /// </summary>
        private ITokenizedSqlQuery _sqlTokens;
        internal DbCommandType _dbCommandType;
        /// <summary>
        /// Schema cache key of the form "TableName|id1,id2", set by SetUsedIdentifiers when it gets
        /// a non-empty list; while null, SchemaRow uses "TableName|*".
        /// </summary>
        private string _joinedUsedIdentifiers;
        #endregion

        #region properties

        internal IDbCommand Command { get; private set; }
        internal string IdentifierDelimiterFormat { get; private set; }
        /// <summary>
        /// Maps user-facing column aliases to the names used in SQL; both
        /// TryReplaceUserDefinedAliases overloads read it when the table name is this wrapper's
        /// own.
        /// </summary>
        internal Dictionary<string, string> UserDefinedAliases { get; private set; }

        /// <summary>
        /// Gets the name of the table
        /// </summary>
        public string TableName { get; private set; }

        public bool SupportsAdvancedSorting { get; private set; }
        public bool SupportsFiltering { get; private set; }
        /// <summary>
        /// Turns on the select-list rewriting in SetUsedIdentifiers, and is required by
        /// SupportsCount, TranslateFilterSyntax, native aggregates and the QueryIsDistinct option.
        /// </summary>
        public bool MinimalSelect { get; set; }
        /// <summary>
        /// Shown by the DebuggerDisplay attribute; nothing else in this class reads it.
        /// </summary>
        internal bool IsMasterInstance { get; set; }
        #endregion

        /// <summary>
        /// Stored procedures skip the LocalizedTableNames lookup, so their physical name and schema
        /// stay null; every code path that needs them is either blocked for procedures or never
        /// reached by them.
        /// </summary>
        internal DbCommandWrapper(DbCommandSetDataProvider commandSet, IDbCommand command, ITokenizedSqlQuery tokenizedQuery, string tableName, string identifierDelimiterFormat, DbCommandType dbCommandType, Dictionary<string, string> userDefinedAliases)
        {
            this.Command = command;
            this.TableName = tableName;
            if (command.CommandType != CommandType.StoredProcedure)
            {
                _physicalTableName = commandSet.LocalizedTableNames[tableName].Value;
                _tableSchema = commandSet.LocalizedTableNames[tableName].Key;
            }
            _sqlTokens = tokenizedQuery;
            _commandSet = commandSet;
            IdentifierDelimiterFormat = identifierDelimiterFormat;
            _dbCommandType = dbCommandType;
            UserDefinedAliases = userDefinedAliases;
            // Advanced sorting and filtering are offered only for plain text or table commands,
            // because procedure results cannot be wrapped or given extra WHERE/ORDER BY clauses.
            SupportsAdvancedSorting = SupportsFiltering = !(Command.CommandType == CommandType.StoredProcedure);
        }

        /// <summary>
        /// Generates a full copy of this instance
        /// </summary>
        /// <returns></returns>
        public DbCommandWrapper Clone()
        {
            // The clone gets its own copy of the tokens, including any overrides already applied,
            // so later changes to either instance do not leak into the other.
            var tokenizedClone = _sqlTokens == null ? null : _sqlTokens.Clone();
            // The command is cloned from the command registered for TableName in CommandMap, not
            // from this instance's Command.
            var t = new DbCommandWrapper(_commandSet, _commandSet.CloneCommand(_commandSet.CommandMap[TableName]), tokenizedClone, TableName, this.IdentifierDelimiterFormat, _dbCommandType, UserDefinedAliases);
            // MinimalSelect has to be copied before SupportsCount, because the SupportsCount
            // setter reads MinimalSelect and would otherwise store false.
            t.MinimalSelect = MinimalSelect;
            t.SupportGetParentRow = this.SupportGetParentRow;
            t.SupportsCount = this.SupportsCount;
            t.SupportsSorting = this.SupportsSorting;
            // The clone is registered with the command set as a temp table; Dispose(true) removes
            // it again.
            _commandSet.AddTempTable(t);
            return t;
        }

        private ILlLogger Logger
        {
            get
            {
                return _commandSet.Logger;
            }
        }

        /// <summary>
        /// Rewrites the array in place, replacing each entry that has an alias; for example aliases
        /// {"Cust":"CustomerID"} turn ["Cust","Name"] into ["CustomerID","Name"]. Aliases of other
        /// tables are fetched from the command set.
        /// </summary>
        private void TryReplaceUserDefinedAliases(string[] aliasArray, string tableName)
        {
            var aliasMap = UserDefinedAliases;
            if (tableName != TableName)
                aliasMap = _commandSet.GetUserDefinedAliases(tableName);
            for (int i = 0; i < aliasArray.Length; i++)
            {
                string alias;
                if (aliasMap.TryGetValue(aliasArray[i], out alias))
                    aliasArray[i] = alias;
            }
        }

        /// <summary>
        /// Returns the mapped name when the alias map (own or another table's) has an entry, and
        /// the input unchanged when the map is null or has no entry.
        /// </summary>
        private string TryReplaceUserDefinedAliases(string alias, string tableName)
        {
            var aliasMap = UserDefinedAliases;
            if (tableName != TableName)
                aliasMap = _commandSet.GetUserDefinedAliases(tableName);
            string result;
            if (aliasMap != null && (aliasMap).TryGetValue(alias, out result))
                return result;
            return alias;
        }

        /// <summary>
        /// Builds the SQL string and updates the IDbCommand accordingly due to the passed Relation.
        /// </summary>
        /// <param name="relation">The table relation</param>
        /// <param name="targetParent">If true, then we are modifying the IDbCommand of the parent table, otherwise of the child.</param>
        /// <returns></returns>
        internal CachedRelationQuery BuildSql(ITableRelation relation, bool targetParent)
        {
            // A parameter placeholder format is needed for the connection type, otherwise the key
            // condition could not be parameterized.
            if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
            {
                throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used as subitem in a report container.");
            }
            Logger.Debug(LogCategory.DataProvider, "BuildSql({0},{1},{2},{3})", Command.CommandText, relation.RelationName, targetParent, this.IdentifierDelimiterFormat);

            if (Command.CommandType != CommandType.StoredProcedure)
            {
                // The format receives the parameter name as {0}; with a format of "@{0}", the
                // first key column gets the token "@LLKeyVal0".
                string paramFormat = _commandSet.ParameterFormatMap[Command.Connection.GetType()];
                string condition = String.Empty;
                // Composite keys are tab-separated, so "OrderID\tLineNo" gives the condition
                // "OrderID=@LLKeyVal0 AND LineNo=@LLKeyVal1" (delimiters aside); parameters are
                // numbered by column position from 0.
                var columns = targetParent ? relation.ParentColumnName.Split('\t') : relation.ChildColumnName.Split('\t');
                this.TryReplaceUserDefinedAliases(columns, targetParent ? relation.ParentTableName : relation.ChildTableName);
                int i = 0;
                foreach (string lhstable in columns)
                {
                    if (i > 0)
                        condition += " AND ";

                    string paramName = String.Format("LLKeyVal{0}", i);
                    string parameterToken = string.Format(paramFormat, paramName);
                    var schemaRelation = relation as ISchemaProvider;
                    // When the SQL was parsed and minimal select is on, the select may contain
                    // joins, so each key column is qualified with the relation's schema and
                    // physical table to avoid ambiguity; otherwise only the delimited column name
                    // is used.
                    if (_sqlTokens.SuccessfullyParsed && _commandSet.MinimalSelect)
                    {
                        if (targetParent)
                        {
                            condition += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, schemaRelation.ParentTableSchema, schemaRelation.PhysicalParentTableName, lhstable, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                        }
                        else
                        {
                            condition += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, schemaRelation.ChildTableSchema, schemaRelation.PhysicalChildTableName, lhstable, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                        }
                    }
                    else
                        condition += DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, lhstable, _commandSet.IdentifierModificator);
                    condition += string.Format("={0}", parameterToken);
                    ++i;
                }
                string commandText;
                // For parsed SQL the condition is stored in AndWhere and the text is regenerated;
                // the result is returned as a CachedRelationQuery, and Command.CommandText is not
                // assigned here.
                if (_sqlTokens.SuccessfullyParsed)
                {
                    _sqlTokens.AndWhere = condition;
                    commandText = _sqlTokens.ToSql(_dbCommandType);
                }
                else
                {
                    // SQL that could not be parsed is handled by text splicing through the regex
                    // tokenizer.
                    var regexTokenizer = _sqlTokens as RegexTokenizedSqlQuery;
                    // A new WHERE is inserted after QueryUntilWhere when there is no WHERE, or
                    // when a WHERE appears inside parentheses after a SELECT (a subquery); the
                    // rest of the original SQL is then appended. If QueryUntilWhere is the first
                    // 15 characters of "SELECT * FROM T ORDER BY X", the result is "SELECT * FROM
                    // T WHERE cond ORDER BY X".
                    if (string.IsNullOrEmpty(_sqlTokens.Where) || Regex.IsMatch(Command.CommandText, @"select.*?\(.*?where.*?\)", RegexOptions.IgnoreCase))
                    {
                        commandText = regexTokenizer.QueryUntilWhere;
                        commandText += " WHERE " + condition;
                        if (regexTokenizer.QueryUntilWhere.Length < _sqlTokens.OriginalSql.Length)
                            commandText += _sqlTokens.OriginalSql.Substring(regexTokenizer.QueryUntilWhere.Length);
                    }
                    else
                    {
                        // Otherwise the existing WHERE text gets the key condition appended;
                        // string.Replace affects every occurrence of that text in the command.
                        commandText = Command.CommandText.Replace(_sqlTokens.Where, _sqlTokens.Where + " AND (" + condition + ") ");
                    }
                }

                Logger.Debug(LogCategory.DataProvider, " ->{0}", commandText);

                return new CachedRelationQuery { TokenizedSql = _sqlTokens, CommandText = commandText };
            }
            // Only stored procedures reach this point, since every other command returns from
            // inside the branch above.
            Logger.Error(LogCategory.DataProvider, "relation used for stored procedure");
            throw new LL_BadDatabaseStructure_Exception("Stored procedures cannot be used with relations. Use a view instead where possible.");
        }
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            // The cache key is built before the MinimalSelect check, so SchemaRow caches per
            // identifier set even when the select list is not rewritten.
            if (identifiers.Count != 0)
            {
                _joinedUsedIdentifiers = this.TableName + "|" + string.Join(",", identifiers.ToArray());
            }

            // The three early returns leave the command text unchanged when minimal select is off,
            // for stored procedures, and for an empty identifier list.
            if (!MinimalSelect) return;

            if (Command.CommandType == CommandType.StoredProcedure) return;

            if (identifiers.Count == 0) return;

            // Plain identifiers are always collected; identifiers containing '@' (1:1 paths into
            // parent tables) are collected only when joins are used for parent rows.
            foreach (var identifier in identifiers)
            {
                if (!identifier.Contains("@") || _commandSet.UseJoinsForParentRow)
                {
                    if (!_identifiersThisTable.Contains(identifier))
                        _identifiersThisTable.Add(identifier);
                }
            }

            // This check only protects from manual user defined modifications)
            // The check that the identifiers match the tokenized query is in InitializeTokenizedSql.
            if (_sqlTokens.Distinct)
            {
                return;
            }

            // replaceStr builds the new select list and joins the LEFT JOIN clauses; i counts the
            // joins created, numbers the VL_TA aliases and sets the parenthesis count for Access
            // syntax. subChildAliases maps each path prefix to its join alias so later identifiers
            // can reuse a join.
            string replaceStr = string.Empty;
            string joins = string.Empty;
            int i = 0;
            string lastSubAlias = null;
            Dictionary<string, string> subChildAliases = new Dictionary<string, string>();

            for (int idx = 0; idx < identifiers.Count; idx++)
            {
                var identifier = identifiers[idx];

                bool isSchemaIdentifier = false;
                // debug spec identifiers like: "Rdn@Bestellung.Firma:Rdn" 
                if (identifier.Contains("@"))
                {
                    var rx = new Regex("^.+@.+\\..+:.+$", RegexOptions.CultureInvariant);
                    isSchemaIdentifier = rx.IsMatch(identifier);
                }
                if (!isSchemaIdentifier)
                {
                    // Every select entry after the first is preceded by a comma.
                    if (!string.IsNullOrEmpty(replaceStr))
                        replaceStr += ",";

                    bool handled = false;
                    string replaceIdentifier = this.TryReplaceUserDefinedAliases(identifier, this.TableName);
                    // With validation enabled, an identifier that does not match the table-name
                    // pattern (such as an expression) is emitted as written; otherwise it is
                    // qualified with schema and physical table.
                    if (!_commandSet.DisableIdentifierValidation && !_commandSet.RegExForTableNameInstance.IsMatch(replaceIdentifier))
                    {
                        replaceStr += replaceIdentifier;
                        handled = true;
                    }
                    if (!handled)
                    {
                        replaceStr += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, _tableSchema, _physicalTableName, replaceIdentifier, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                    }
                    // it could be that there is no cached pattern
                    if (Regex.IsMatch(identifier, DbCommandSetDataProvider.GetIdentifierPattern(IdentifierDelimiterFormat)))
                    {
                        replaceStr += " AS " + identifier;
                    }
                    else
                    {
                        replaceStr += " AS " + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, identifier, _commandSet.IdentifierModificator);
                    }
                }
                else if (_commandSet.UseJoinsForParentRow)
                {
                    const string aliasPrefix = "VL_TA";

                    var fullIdentifier = _physicalTableName + "." + identifier;

                    #region split path

                    var fragments = fullIdentifier.Split(':');
                    string renameField = fragments[fragments.Length - 1];


                    string subChildTableSchema = _tableSchema;
                    string subChildTable = _physicalTableName;   // wird immer wieder ueberschrieben

                    string subParentColumn;
                    string subChildColumn;

                    int curPos = 0;

                    // One loop pass per join step, which is every fragment except the last field.
                    for (int fragementIdx = 0; fragementIdx < fragments.Length - 1; fragementIdx++)
                    {
                        string subParentTableSchema;

                        var nextIdx = identifier.IndexOf(':', curPos);

                        var fullPrefix = identifier.Substring(0, nextIdx);
                        curPos = nextIdx + 1;

                        bool alreadyCreated = false;
                        for (int idxSearch = 0; idxSearch < idx; idxSearch++)
                        {
                            var searchIdentifier = identifiers[idxSearch];

                            var lastPos = searchIdentifier.LastIndexOf(':');
                            if (lastPos == -1) continue;
                            var searchPrefix = searchIdentifier.Substring(0, lastPos);


                            if (searchPrefix == fullPrefix)
                            {
                                alreadyCreated = true;
                                // If the matching prefix has no stored alias, lastSubAlias keeps
                                // its previous value and no join is built for this step.
                                if (!subChildAliases.ContainsKey(fullPrefix)) break;
                                lastSubAlias = subChildAliases[fullPrefix];
                                break;
                            }
                        }

                        if (!alreadyCreated)
                        {
                            // New join aliases are VL_TA1, VL_TA2 and so on, in the order the
                            // joins are created.
                            i++;
                            lastSubAlias = aliasPrefix + i.ToString();

                            // The fragment is split at '@' into the parent side (table.column or
                            // schema.table.column) and the joined side.
                            var fragmentedFragment = fragments[fragementIdx].Split('@');
                            var parentIdentifier = fragmentedFragment[0];
                            var parentIdentifierSplit = parentIdentifier.Split('.');
                            string parentTable;
                            // Two parts mean no schema was given: the schema is this table's own
                            // when PrefixTableNameWithSchema is set, otherwise it is looked up in
                            // TableSchemas by parent table name.
                            if (parentIdentifierSplit.Length == 2) // without schema
                            {
                                parentTable = parentIdentifierSplit[0];
                                subParentColumn = parentIdentifierSplit[1];
                                if (this._commandSet.PrefixTableNameWithSchema)
                                    subParentTableSchema = _tableSchema;
                                else
                                    this._commandSet.TableSchemas.TryGetValue(parentTable, out subParentTableSchema);
                            }
                            else
                            {
                                // Three parts are read as schema, table and column in that order.
                                subParentTableSchema = parentIdentifierSplit[0];
                                parentTable = parentIdentifierSplit[1];
                                subParentColumn = parentIdentifierSplit[2];
                            }
                            // The parent column is resolved against this wrapper's own aliases.
                            subParentColumn = this.TryReplaceUserDefinedAliases(subParentColumn, this.TableName);

                            var p2 = fragmentedFragment[1].Split('.');

                            // For table.column on the joined side, the logical table name is
                            // mapped to its physical name and schema; the field and join column
                            // are resolved against that table's aliases, and an unknown table
                            // becomes a ListLabelException naming it.
                            if (p2.Length == 2)
                            {
                                try
                                {
                                    renameField = TryReplaceUserDefinedAliases(renameField, p2[0]);
                                    subChildTable = _commandSet.LocalizedTableNames[p2[0]].Value;
                                    subChildTableSchema = _commandSet.LocalizedTableNames[p2[0]].Key;
                                    subChildColumn = p2[1];
                                    subChildColumn = TryReplaceUserDefinedAliases(subChildColumn, p2[0]);
                                }
                                catch (KeyNotFoundException keyE)
                                {
                                    throw new ListLabelException("The table '" + p2[0] + "' could not be found. Please check the data source.", keyE);
                                }
                            }
                            else
                            {
                                // With three parts, schema, table and column are used literally,
                                // and aliases are looked up under the table name.
                                renameField = TryReplaceUserDefinedAliases(renameField, p2[1]);
                                subChildTableSchema = p2[0];
                                subChildTable = p2[1];
                                subChildColumn = p2[2];
                                subChildColumn = TryReplaceUserDefinedAliases(subChildColumn, p2[1]);
                            }






                            string joinTable = DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, subChildTableSchema, subChildTable, null, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                            string parentRef = DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, subParentTableSchema, parentTable, null, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);

                            // The alias is stored before the join is built so that deeper steps of
                            // the same path can find it as their left side.
                            subChildAliases[fullPrefix] = lastSubAlias;
                            string leftTable = null;
                            // From the second step on, the left side of ON is the alias of the
                            // previous step's join instead of the parent table.
                            if (fragementIdx > 0)
                            {
                                var myParent = fullPrefix.Substring(0, fullPrefix.LastIndexOf(':'));
                                if (subChildAliases.ContainsKey(myParent))
                                    leftTable = subChildAliases[myParent];
                            }

                            // Gives roughly "LEFT JOIN schema.Customers VL_TA1 ON (Orders.CustID =
                            // VL_TA1.ID) ", each part delimited by the identifier format.
                            string join = "\nLEFT JOIN " + joinTable + " " + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, lastSubAlias, _commandSet.IdentifierModificator) + " ON (";

                            if (leftTable == null)
                                join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, subParentTableSchema, parentTable, subParentColumn, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                            else
                                join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, leftTable, subParentColumn, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);

                            join += " = ";
                            join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, lastSubAlias, subChildColumn, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                            join += ") ";

                            // Access syntax needs nested parentheses around joins; each join
                            // closes one here, and the FromOverride below opens i of them.
                            if (_commandSet.UseMsAccessSqlSyntax)
                                join += ")";

                            // An underscore may mark a composite key whose tab-separated columns
                            // were joined with '_'; a relation whose parent columns match
                            // subChildColumn and whose child columns match subParentColumn is
                            // searched for.
                            if (subParentColumn.Contains("_"))
                            {
                                ITableRelation retrieved = null;
                                foreach (var rel in ((IDataProvider)this._commandSet).Relations)
                                {
                                    if (rel.ParentColumnName.Contains("\t") && rel.ParentColumnName.Replace("\t", "_") == subChildColumn && rel.ChildColumnName.Replace("\t", "_") == subParentColumn)
                                    {
                                        retrieved = rel;
                                        break;
                                    }
                                }
                                // When such a relation is found, the join is rebuilt with one
                                // equality per column pair; child "A\tB" and parent "X\tY" give ON
                                // (parent.A = VL_TA1.X AND parent.B = VL_TA1.Y).
                                if (retrieved != null)
                                {
                                    var splitChildColumn = retrieved.ChildColumnName.Split('\t');
                                    var splitParentColumn = retrieved.ParentColumnName.Split('\t');
                                    join = "\nLEFT JOIN " + joinTable + " " + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, lastSubAlias, _commandSet.IdentifierModificator) + " ON (";
                                    for (int h = 0; h < splitChildColumn.Length; h++)
                                    {
                                        if (h > 0)
                                            join += " AND ";
                                        if (leftTable == null)
                                            join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, subParentTableSchema, parentTable, splitChildColumn[h], null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                                        else
                                            join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, leftTable, splitChildColumn[h], null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);

                                        join += " = ";
                                        join += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, lastSubAlias, splitParentColumn[h], null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);
                                    }
                                    join += ") ";

                                    if (_commandSet.UseMsAccessSqlSyntax)
                                        join += ")";
                                }
                            }
                            // Only newly created joins are appended; reused prefixes add nothing.
                            joins += join;
                        }
                    }



                    #endregion

                    if (!string.IsNullOrEmpty(replaceStr))
                        replaceStr += ",";
                    // Candidate column alias: "VL__" followed by the first 15 hex digits of a new
                    // GUID in upper case.
                    string alias = "VL__" + Guid.NewGuid().ToString("N").Substring(0, 15).ToUpperInvariant();
                    // ColumnAliases is shared across the command set, so an identifier that
                    // already has an alias keeps it, which lets Rows, ApplySort and
                    // TranslateFilterSyntax map between alias and path; if several keys match, the
                    // last one wins.
                    if (_commandSet.ColumnAliases.ContainsValue(identifier))
                    {
                        foreach (var de in _commandSet.ColumnAliases)
                        {
                            if (de.Value == identifier)
                                alias = de.Key;
                        }
                    }
                    else
                        _commandSet.ColumnAliases.Add(alias, identifier);

                    // Selects the final field from the last join alias under the generated alias.
                    replaceStr += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, lastSubAlias, renameField, alias, _commandSet.CaseSensitive, _commandSet.IdentifierModificator);

                    // Parent values now arrive as columns of this query, so parent row lookup is
                    // turned off for this instance.
                    SupportGetParentRow = false;

                }
            }
            // The select list, joins and FROM are written as overrides and the command text is
            // regenerated in one step at the end.
            _sqlTokens.SelectOverride = replaceStr;
            _sqlTokens.JoinOverride = joins;
            if (_commandSet.UseMsAccessSqlSyntax)
            {
                // For Access, one '(' per created join is put in front of FROM to balance the ')'
                // added after each join; two joins give "((" followed by the original FROM.
                _sqlTokens.FromOverride = new string('(', i) + _sqlTokens.From;
            }
            else
            {
                _sqlTokens.FromOverride = _sqlTokens.From;
            }
            Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
        }

        /// <summary>
        /// Execution hook first, which may replace cmd through the ref parameter and receives the
        /// row limit from LimitOverride; then the command is logged.
        /// </summary>
        private IDataReader GetDataReader(IDbCommand cmd)
        {
            _commandSet.OnExecuteDbCommand(ref cmd, TableName, _sqlTokens?.LimitOverride);
            _commandSet.LogExecutedCommand(cmd);
            bool isInMem = _commandSet.IsInMemoryDatabase(cmd.Connection);
            // Only a closed connection or an in-memory database is handled; a connection that is
            // already open and not in memory ends in the exception below.
            if (cmd.Connection.State == ConnectionState.Closed || isInMem)
            {
                DbCommandSetDataProviderHelper.SafeOpen(cmd.Connection);
                try
                {
                    if (isInMem)
                    {
                        // In-memory databases run a cloned command without CloseConnection so the
                        // shared connection stays open.
                        using (var clonedCommand = _commandSet.CloneCommand(cmd))
                        {
                            return clonedCommand.ExecuteReader();
                        }
                    }
                    // CloseConnection makes closing the reader also close the connection opened
                    // just above.
                    return cmd.ExecuteReader(CommandBehavior.CloseConnection);
                }
                catch (Exception e)
                {
                    LoggingHelper.LogExceptionDetails(e, Logger);
                    throw;
                }
            }
            throw new ListLabelException("Can't create DataReader");
        }

        internal bool SupportGetParentRow
        {
            get { return _supportGetParentRow; }
            // Stored procedures cannot supply parent rows, so any value stored for them becomes
            // false.
            set { _supportGetParentRow = Command.CommandType == CommandType.StoredProcedure ? false : value; }
        }

        public bool SupportsCount
        {
            get { return _supportGetCount; }
            // Count runs a rewritten COUNT query, which needs both minimal select and a
            // non-procedure command; without them false is stored whatever is passed.
            set { _supportGetCount = Command.CommandType == CommandType.StoredProcedure || !this.MinimalSelect ? false : value; }
        }

        public bool SupportsSorting
        {
            get { return _supportSorting; }
            set { _supportSorting = Command.CommandType == CommandType.StoredProcedure ? false : value; }
        }

        /// <summary>
        /// sortDescription holds tab-separated entries, each optionally ending in " ASC" or "
        /// DESC"; an empty value leaves the current order unchanged.
        /// </summary>
        public void ApplySort(string sortDescription)
        {
            if (string.IsNullOrEmpty(sortDescription))
                return;

            string[] sortableColumns = sortDescription.Split('\t');
            bool supported1to1Sorting = false;
            if (_sqlTokens.SuccessfullyParsed)
            {
                for (int i = 0; i < sortableColumns.Length; i++)
                {
                    string sortDir = string.Empty;
                    string col = sortableColumns[i];
                    // The first " ASC"/" DESC" found is kept, with its leading space, and removed
                    // from the column name, so "[Name] DESC" gives col "[Name]" and sortDir "
                    // DESC".
                    var regexMatch = Regex.Match(col, " ASC| DESC", RegexOptions.IgnoreCase);
                    if (regexMatch.Success)
                    {
                        sortDir = regexMatch.Value;
                        col = col.Replace(sortDir, string.Empty).Trim();
                    }

                    // A 1:1 path column is replaced by its generated VL__ alias; if
                    // SetUsedIdentifiers never assigned one, sorting on it is rejected with an
                    // exception.
                    if (_commandSet.UseJoinsForParentRow && col.Contains("@"))
                    {
                        foreach (var de in _commandSet.ColumnAliases)
                        {
                            if (de.Value == col)
                            {
                                sortableColumns[i] = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, de.Key, _commandSet.IdentifierModificator) + sortDir;
                                supported1to1Sorting = true;
                                break;
                            }
                        }
                        if (!supported1to1Sorting)
                        {
                            throw new LL_BadDatabaseStructure_Exception("The passed 1:1 sort order could not be parsed. Either there is no JOIN support for 1:1 fields or the field could not be parsed correctly.");
                        }
                    }

                    // A user-defined alias matches only when col equals the delimited form of the
                    // alias key, and is then replaced by the aliased SQL name plus the direction.
                    foreach (KeyValuePair<string, string> alias in this.UserDefinedAliases)
                    {
                        if (DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, alias.Key, _commandSet.IdentifierModificator) == col)
                        {
                            sortableColumns[i] = alias.Value + sortDir;
                            break;
                        }
                    }
                }
            }

            // With minimal select, every entry is qualified with the delimited table and then the
            // schema, so "[Name] DESC" becomes "[dbo].[Orders].[Name] DESC" with bracket
            // delimiters; a single matched 1:1 column in the list turns off this prefixing for all
            // entries.
            if (MinimalSelect && !supported1to1Sorting)
            {
                for (int i = 0; i < sortableColumns.Length; i++)
                {
                    sortableColumns[i] = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, _physicalTableName, _commandSet.IdentifierModificator) + "." + sortableColumns[i];
                    if (!String.IsNullOrEmpty(this._tableSchema))
                    {
                        sortableColumns[i] = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, _tableSchema, _commandSet.IdentifierModificator) + "." + sortableColumns[i];
                    }
                }
            }

            sortDescription = String.Join(",", sortableColumns);
            // The stored field list drops directions, so "[Orders].[Name] DESC,[Orders].[ID]"
            // becomes "[Orders].[Name],[Orders].[ID]" for later use by ApplyAdvancedFilter.
            _orderByFields = Regex.Replace(sortDescription, " ASC| DESC", string.Empty, RegexOptions.IgnoreCase);
            _sqlTokens.OrderByOverride = sortDescription;
            Command.CommandText = _sqlTokens.ToSql(this._dbCommandType);
        }

        /// <summary>
        /// The filter has the form "keys=values", each side tab-separated;
        /// "OrderID\tLineNo=10248\t1" binds the strings "10248" and "1" to LLDrillDownVal0 and
        /// LLDrillDownVal1.
        /// </summary>
        public void ApplyFilter(string filter)
        {
            if (string.IsNullOrEmpty(filter))
                return;

            int i = 0;
            string[] filterPair = filter.Split('=');
            string[] values = filterPair[1].Split('\t');
            if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
            {
                throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used for drilldown reports.");
            }
            string paramFormat = _commandSet.ParameterFormatMap[Command.Connection.GetType()];
            string condition = string.Empty;

            var keys = filterPair[0].Split('\t');
            // Key names go through the user-defined aliases of this table before they are
            // qualified.
            this.TryReplaceUserDefinedAliases(keys, this.TableName);

            foreach (string key in keys)
            {
                if (i > 0)
                    condition += " AND ";

                string paramName = string.Format("LLDrillDownVal{0}", i);
                string parameterToken = string.Format(paramFormat, paramName);
                condition += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, _tableSchema, _physicalTableName, key, null, _commandSet.CaseSensitive, _commandSet.IdentifierModificator) + string.Format("={0}", parameterToken);
                ++i;
            }

            // A second filter is added with AND in parentheses to the existing condition rather
            // than replacing it.
            if (string.IsNullOrEmpty(_sqlTokens.AndWhere))
                _sqlTokens.AndWhere = condition;
            else
                _sqlTokens.AndWhere = _sqlTokens.AndWhere + " AND (" + condition + ")";

            i = 0;
            foreach (string currentValue in values)
            {
                string paramName = string.Format("LLDrillDownVal{0}", i);
                // Parameters are looked up by name, so repeated calls update values instead of
                // adding duplicates.
                if (!this.Command.Parameters.Contains(paramName))
                {
                    var param = Command.CreateParameter();
                    param.ParameterName = paramName;
                    var type = DbCommandSetDataProvider.GetCommandType(this.Command);
                    // For the ODBC, OleDb and Access command types the DbType is set explicitly
                    // from the value's type, which here is always string.
                    if (type == DbCommandType.OdbcCommand || type == DbCommandType.OleDbCommand || type == DbCommandType.AccessCommand)
                    {
                        param.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(currentValue.GetType());
                    }
                    param.Value = currentValue;
                    Command.Parameters.Add(param);
                }
                else
                {
                    (Command.Parameters[paramName] as IDbDataParameter).Value = currentValue;
                }
                ++i;
            }
            Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
        }

        /// <summary>
        /// Runs on a clone of the command, so the main command's text and parameters stay
        /// unchanged.
        /// </summary>
        public int Count
        {
            get
            {
                int count;
                var countCommand = _commandSet.CloneCommand(this.Command);
                // For DISTINCT queries the whole statement is wrapped as a derived table, because
                // replacing the select list with COUNT(*) would count duplicate rows too.
                if (this._sqlTokens.Distinct)
                {
                    countCommand.CommandText = string.Format("SELECT COUNT(1) FROM ({0}) t", this._sqlTokens.ToSql(this._dbCommandType));
                }
                else
                {
                    // Otherwise a token clone has its select list replaced with COUNT(*) and its
                    // ORDER BY cleared.
                    var countTokens = _sqlTokens.Clone();
                    countTokens.SelectOverride = "COUNT(*)";
                    countTokens.OrderByOverride = "";
                    countCommand.CommandText = countTokens.ToSql(this._dbCommandType);
                }
                DbCommandSetDataProviderHelper.SafeOpen(countCommand.Connection);
                _commandSet.LogExecutedCommand(countCommand);

                bool isInMemory = _commandSet.IsInMemoryDatabase(countCommand.Connection);
                IDataReader reader = null;
                try
                {
                    // In-memory databases keep their connection open; other connections close when
                    // the reader closes.
                    reader = countCommand.ExecuteReader(isInMemory ? CommandBehavior.Default : CommandBehavior.CloseConnection);
                    // A result without any row is reported as an error that includes the query
                    // text.
                    if (reader.Read())
                        count = Convert.ToInt32(reader[0]);
                    else
                        throw new ListLabelException(String.Format("Count failed. Attempted query: {0}", countCommand.CommandText));
                    return count;
                }
                catch (Exception generalExc)
                {
                    LoggingHelper.LogExceptionDetails(generalExc, Logger);
                    throw;
                }
                finally
                {
                    // Clean-up order: optional cancel, then reader close, then disposal of the
                    // cloned command.
                    if (_commandSet.CancelBeforeClose)
                        DataProviderExtensionFunctions.SafeCancel(countCommand);
                    if (reader != null)
                        reader.Close();
                    countCommand.Dispose();
                }



            }
        }

        /// <summary>
        /// An iterator: the query runs when enumeration starts, and every new enumeration executes
        /// it again.
        /// </summary>
        public IEnumerable<ITableRow> Rows
        {
            get
            {
                if (_sqlTokens != null && _sqlTokens.SuccessfullyParsed)
                {
                    // The text is regenerated from the tokens first so that all overrides applied
                    // so far are part of the executed SQL.
                    Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
                }

                using (IDataReader reader = this.GetDataReader(Command))
                {
                    try
                    {
                        List<ITableColumn> columns = null;
                        while (reader.Read())
                        {
                            // The column list is built on the first row, or on every row when
                            // ColumnCaching is off; with caching on, every yielded row shares one
                            // list whose contents are overwritten on the next Read, so each row
                            // has to be consumed before moving on.
                            if (columns == null || !_commandSet.ColumnCaching)
                            {
                                columns = new List<ITableColumn>();
                                string columnName = "<error>";
                                for (int i = 0; i < reader.FieldCount; i++)
                                {
                                    var rawColumnName = reader.GetName(i);
                                    columnName = FormatColumnName(rawColumnName);
                                    Type fieldType = reader.GetFieldType(i);
                                    object fieldValue = ReadFieldValue(reader, i, columnName, ref fieldType);
                                    string aliasName;
                                    // Generated VL__ aliases are mapped back to their 1:1 path
                                    // identifiers, so consumers see the path as the column name.
                                    if (_commandSet.ColumnAliases.TryGetValue(columnName, out aliasName))
                                    {
                                        columns.Add(new DataColumnWrapper(aliasName, fieldType, fieldValue));
                                    }
                                    else
                                    {
                                        columns.Add(new DataColumnWrapper(columnName, fieldType, fieldValue));
                                    }
                                }
                            }
                            else
                            {
                                for (int i = 0; i < reader.FieldCount; i++)
                                {
                                    // In the cached path fieldType starts as null, so a read error
                                    // gives null content, and a converter's output type is not
                                    // stored.
                                    Type fieldType = null;
                                    ((columns[i]) as DataColumnWrapper).Content = ReadFieldValue(reader, i, columns[i].ColumnName, ref fieldType);
                                }
                            }

                            yield return new DataReaderTableRow(_commandSet, TableName, columns, SupportGetParentRow);
                        }
                    }
                    finally
                    {
                        // Runs when enumeration finishes or the enumerator is disposed early,
                        // closing the reader and through it the connection.
                        if (_commandSet.CancelBeforeClose)
                            DataProviderExtensionFunctions.SafeCancel(Command);
                        reader.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Maps a physical result column name to the name exposed to reports.
        /// </summary>
        private string FormatColumnName(string physicalColumnName)
        {
            string columnName;
            if (_dbCommandType == DbCommandType.AdomdCommand)
            {
                // [Measures].[SalesAmount] => SalesAmount
                columnName = physicalColumnName.Replace("[", String.Empty).Replace("]", String.Empty).Replace(".MEMBER_CAPTION", String.Empty);
            }
            else if (_commandSet.UseLegacyColumnNames)
            {
                // Legacy naming keeps only the part after the last dot: "Orders.Name" becomes
                // "Name", and a name without a dot stays whole.
                columnName = (physicalColumnName.Substring(physicalColumnName.LastIndexOf('.') + 1));
            }
            else
            {
                columnName = physicalColumnName;
            }
            return columnName;
        }

        /// <summary>
        /// Reads one field, turning an InvalidOperationException into a logged placeholder;
        /// "&lt;error&gt;" for string columns and null otherwise.
        /// </summary>
        private object ReadFieldValue(IDataReader reader, int i, string fieldName, ref Type concreteFieldType)
        {
            object fieldValue = null;
            try
            {
                fieldValue = reader[i];
            }
            catch (InvalidOperationException oex)
            {
                Logger.Warn(LogCategory.DataProvider, "Field '{0}' raised exception: {1}.", fieldName, oex.ToString());
                LoggingHelper.LogExceptionDetails(oex, Logger);
                if (concreteFieldType == typeof(string))
                    fieldValue = "<error>";
                else
                    fieldValue = null;
            }
            catch (Exception ex)
            {
                // For OracleCommand, cast and overflow errors are retried with a special reader;
                // any other exception is rethrown.
                if (_dbCommandType == DbCommandType.OracleCommand && (ex is InvalidCastException || ex is OverflowException))
                {
                    fieldValue = OracleConnectionDataProvider.ReadSpecialValueFromRow(reader, i, TableName, Logger);
                }
                else
                {
                    throw;
                }
            }
            // Converter
            var conv = _commandSet.GetFieldValueConverter(this.TableName, fieldName);
            if (conv != null)
            {
                fieldValue = conv.Handler(fieldValue);
                concreteFieldType = conv.OutputType;
            }
            return fieldValue;
        }

        internal ITokenizedSqlQuery SqlTokens
        {
            get
            {
                return _sqlTokens;
            }
            set
            {
                _sqlTokens = value;
            }
        }

        /// <summary>
        /// Entries have the shape "display|sql|key"; column Name of table Orders gives "Name
        /// [+]|[Name] ASC|Orders.Name" and the matching [-]/DESC entry. The list is built once and
        /// needs the schema row.
        /// </summary>
        public ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                if (_sortOrders == null)
                {
                    _sortOrders = new List<string>();
                    foreach (var col in this.SchemaRow.Columns)
                    {
                        _sortOrders.Add(col.ColumnName + " [+]|" + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, col.ColumnName, _commandSet.IdentifierModificator) + " ASC|" + string.Format("{0}.{1}", this.TableName, col.ColumnName));
                        _sortOrders.Add(col.ColumnName + " [-]|" + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, col.ColumnName, _commandSet.IdentifierModificator) + " DESC|" + string.Format("{0}.{1}", this.TableName, col.ColumnName));
                    }
                    // 1:1 sortings are offered only when joins are used for parent rows; otherwise
                    // only a warning is logged.
                    if (this._commandSet.Support1to1Sortings)
                    {
                        if (!_commandSet.UseJoinsForParentRow)
                            Logger.Warn(LogCategory.DataProvider, "Cannot add 1:1 sortings as UseJoinsForParentRow is false.");
                        else
                        {
                            // Collects relations in which this table is the child and groups them
                            // by parent table.
                            var rels = from r in ((IDataProvider)_commandSet).Relations
                                       select r;
                            rels = from r in rels
                                   where r.ChildTableName == TableName
                                   select r;

                            var parentTableNames =
                                from r in rels
                                group r by r.ParentTableName;

                            foreach (var parentTableName in parentTableNames)
                            {
                                foreach (var rel in parentTableName)
                                {
                                    try
                                    {
                                        var schema = ((IDataProvider)_commandSet).GetTable(rel.ParentTableName).SchemaRow;
                                        string replacedForeignKey = rel.ChildColumnName.Replace('\t', '_') + "@" + rel.ParentTableName + "." + rel.ParentColumnName.Replace('\t', '_') + ":";

                                        // When there is exactly one relation to that parent, the
                                        // display name is the short "Customers.Name"; with
                                        // several, the full path is shown so the entries stay
                                        // distinct.
                                        bool after1to1TableName = parentTableName.Count() == 1; // 1:1 relations to this table foreach filter word
                                        foreach (var col in schema.Columns)
                                        {
                                            var childTableUniqueName = after1to1TableName ? rel.ParentTableName + "." + col.ColumnName : replacedForeignKey + col.ColumnName;
                                            _sortOrders.Add(childTableUniqueName + " [+]|" + replacedForeignKey + col.ColumnName + " ASC|" + this.TableName + "." + replacedForeignKey + col.ColumnName);
                                            _sortOrders.Add(childTableUniqueName + " [-]|" + replacedForeignKey + col.ColumnName + " DESC|" + this.TableName + "." + replacedForeignKey + col.ColumnName);
                                        }

                                    }
                                    catch (Exception e)
                                    {
                                        // A failing relation is logged and skipped, and the
                                        // remaining relations are still added.
                                        Logger.Warn(LogCategory.DataProvider, "Could not add 1:1 sort order for table {0}, an exception occured:", this.TableName);
                                        LoggingHelper.LogExceptionDetails(e);
                                    }

                                }
                            }
                        }
                    }
                }
                return _sortOrders.AsReadOnly();
            }
        }
        #region Reflection

        /// <summary>
        /// Cached per identifier set; the lock guards only the lookup and the store, so two threads
        /// can both build the schema, and the later store replaces the earlier one.
        /// </summary>
        public ITableRow SchemaRow
        {
            get
            {
                ITableRow result;
                lock (_commandSet.SchemaRowCacheLock)
                {
                    if (_joinedUsedIdentifiers == null)
                    {
                        var key = TableName + "|*";
                        if (_commandSet.SchemaRowCache.TryGetValue(key, out result))
                        {
                            return result;
                        }
                    }
                    else
                    {
                        if (_commandSet.SchemaRowCache.TryGetValue(_joinedUsedIdentifiers, out result))
                        {
                            return result;
                        }
                    }
                }
                var schemaCommand = _commandSet.CloneCommand(this.Command);
                // For the PostgresSQLCommand type the query is wrapped with WHERE 1=0, so it
                // returns column metadata without rows.
                if (DbCommandSetDataProvider.GetCommandType(schemaCommand) == DbCommandType.PostgresSQLCommand)
                {
                    // see https://github.com/npgsql/npgsql/issues/2852#issuecomment-1094273063
                    var newSchemaCommandText = schemaCommand.CommandText;
                    newSchemaCommandText = "SELECT * FROM (" + newSchemaCommandText + ") AS selratecTempSchemaTable WHERE 1=0";
                    schemaCommand.CommandText = newSchemaCommandText;
                }

                DbCommandSetDataProviderHelper.SafeOpen(schemaCommand.Connection);
                // Parameter values from the data source are bound to the clone before it executes.
                _commandSet.BuildDatasourceParametersForCommandParameters(schemaCommand);
                IDataReader reader = null;
                try
                {
                    var failure = false;
                    DataTable schemaReader = null;
                    Exception exception = null;
                    try
                    {
                        Logger.Debug(LogCategory.DataProvider, "Query SchemaRow for table '{0}'.", TableName);
                        // Asks only for metadata first; a null schema table or a DbException
                        // switches to the slower single-row read below.
                        reader = schemaCommand.ExecuteReader(CommandBehavior.SchemaOnly);
                        schemaReader = reader.GetSchemaTable();
                        failure = schemaReader == null;
                    }
                    catch (DbException e)
                    {
                        // Some odbc drivers throw when trying to retrieve SchemaOnly
                        failure = true;
                        exception = e;
                    }
                    if (failure)
                    {
                        // fallback
                        Logger.Warn(LogCategory.DataProvider, "Query SchemaRow for table '" + this.TableName + "' failed (details below) - Fallback to query SingleRow");
                        if (exception != null)
                            LoggingHelper.LogExceptionDetails(exception, Logger);
                        Logger.Debug(LogCategory.DataProvider, "Fallback: Query SingleRow for table '" + this.TableName + "'");
                        // this one is much slower but seems to work better on MySQL compared to SequentialRead
                        reader = schemaCommand.ExecuteReader(CommandBehavior.SingleRow);
                        schemaReader = reader.GetSchemaTable();
                    }


                    List<ITableColumn> columns = new List<ITableColumn>();
                    List<string> columnNames = new List<string>();
                    List<string> doublettes = new List<string>();
                    // Column names that appear more than once are removed completely, first
                    // occurrence included; two "ID" columns give no ID column at all.
                    foreach (DataRow row in schemaReader.Rows)
                    {
                        var myColumnName = row["ColumnName"].ToString();
                        if (columnNames.Contains(myColumnName))
                        {
                            // Fired with Pervasive: Datatables with rows with the same name
                            doublettes.Add(myColumnName);
                        }
                        else
                        {
                            columnNames.Add(myColumnName);
                        }
                    }
                    foreach (var dbl in doublettes)
                    {
                        columnNames.Remove(dbl);
                    }

                    foreach (DataRow row in schemaReader.Rows)
                    {
                        var physicalFieldName = row["ColumnName"].ToString();
                        if (columnNames.Contains(physicalFieldName))
                        {
                            // A missing DataType is logged, but the column is still added with a
                            // null type unless a converter supplies one.
                            var type = row["DataType"] as Type;
                            if (type == null)
                                Logger.Warn(LogCategory.DataProvider, "Field type of '{0}.{1}' is null!", this.TableName, physicalFieldName);


                            var conv = _commandSet.GetFieldValueConverter(this.TableName, physicalFieldName);
                            if (conv != null)
                            {
                                type = conv.OutputType;
                            }
                            // DataTypeName is used only when the provider's schema table has that
                            // column, otherwise empty.
                            var myDataTypeName = row.Table.Columns.Contains("DataTypeName") ? row["DataTypeName"].ToString() : string.Empty;
                            columns.Add(new DataReaderTableColumn(FormatColumnName(physicalFieldName), type, DBNull.Value, myDataTypeName));
                        }
                    }
                    // Parent row support is offered only for the schema of the full select; a
                    // rewritten select list turns it off.
                    result = new DataReaderTableRow(_commandSet, TableName, columns, this._joinedUsedIdentifiers == null ? _commandSet.SupportGetParentRow : false);
                    lock (_commandSet.SchemaRowCacheLock)
                        _commandSet.SchemaRowCache[_joinedUsedIdentifiers == null ? TableName + "|*" : _joinedUsedIdentifiers] = result;
                    return result;
                }
                catch (IndexOutOfRangeException)
                {
                    // An IndexOutOfRangeException during schema reading is reported with a message
                    // about the Oracle driver and new columns.
                    throw new LL_BadDatabaseStructure_Exception("The Oracle driver threw a IndexOutOfRangeException. This is a known bug when new columns are added to a table and may be solved by restarting the application.");
                }
                catch (Exception generalSQLExc)
                {
                    LoggingHelper.LogExceptionDetails(generalSQLExc, Logger);
                    throw;
                }
                finally
                {
                    Logger.Debug(LogCategory.DataProvider, "Closing SchemaRow query.");
                    if (_commandSet.CancelBeforeClose)
                        DataProviderExtensionFunctions.SafeCancel(schemaCommand);
                    if (reader != null)
                        reader.Close();
                    // In-memory connections stay open because they are shared; all others are
                    // closed here.
                    if (!_commandSet.IsInMemoryDatabase(schemaCommand.Connection))
                        schemaCommand.Connection.Close();
                    schemaCommand.Dispose();
                }
            }
        }
        #endregion
        #region IAdvancedFiltering Member
        /// <summary>
        /// Applies the filter to the command
        /// The filter string must follow a SQL filter word, 
        /// for example: LEN(column1)
        /// </summary>
        /// <param name="filter">The filter</param>
        /// <param name="parameters">The filter parameters</param>
        public void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            if (string.IsNullOrEmpty(filter))
                return;

            // Only outer parentheses are stripped, to compare the filter against the strings
            // TranslateFilterSyntax produces for false and true.
            var openingBrace = filter.TrimStart(new char[] { '(' }).TrimEnd(new char[] { ')' });
            object outputName = null;
            object[] argumentList = new object[] { false, null, null, null };
            var negatedFilter = this.TranslateFilterSyntax(LlExpressionPart.Boolean, ref outputName, 0, argumentList).ToString();
            // A filter that is just the false literal becomes "(1=0)" and the true literal
            // "(1=1)", so the WHERE is a valid predicate and not a bare constant.
            if (openingBrace == negatedFilter)
                filter = "(1=0)";

            argumentList = new object[] { true, null, null, null };
            var nonNegatedFilter = this.TranslateFilterSyntax(LlExpressionPart.Boolean, ref outputName, 0, argumentList).ToString();
            if (openingBrace == nonNegatedFilter)
                filter = "(1=1)";

            if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
            {
                throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used for drilldown reports.");
            }
            string paramFormat = _commandSet.ParameterFormatMap[Command.Connection.GetType()];
            // The inner select is the current select plus any column used by the filter and,
            // unless it is "*", the sort columns, so the outer query over the derived table can
            // refer to them; the presence check is a substring test.
            string selectOverride = _sqlTokens.SelectOverride ?? _sqlTokens.Select;
            foreach (var col in _advancedFilterColumns)
            {
                if (!selectOverride.Contains(col))
                    selectOverride += ", " + col;
            }
            if (selectOverride != "*")
                foreach (string orderByFragment in this._orderByFields.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (!selectOverride.Contains(orderByFragment))
                        selectOverride += ", " + orderByFragment;
                }

            // The outer select lists this table's identifiers, with 1:1 paths replaced by their
            // VL__ aliases and every name delimited; with no identifiers it becomes "*".
            string[] newIdentifier = new string[_identifiersThisTable.Count];
            _identifiersThisTable.CopyTo(newIdentifier, 0);
            for (int i = 0; i < newIdentifier.Length; i++)
            {
                if (newIdentifier[i].Contains("@"))
                {
                    foreach (var de in _commandSet.ColumnAliases)
                    {
                        if (de.Value == newIdentifier[i])
                            newIdentifier[i] = de.Key;
                    }
                }
                newIdentifier[i] = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, newIdentifier[i], _commandSet.IdentifierModificator);
            }
            var filterTokens = _sqlTokens.Clone();
            filterTokens.SelectOverride = selectOverride;
            filterTokens.OrderByOverride = "";
            var newTokens = _sqlTokens.Clone();
            #region set only id column
            newTokens.SelectOverride = (newIdentifier.Length == 0) ? "*" : (string.Join(",", newIdentifier));
            // The current query becomes the derived table __t; AndWhere and joins are cleared
            // because they already live inside it, and the filter becomes the outer WHERE.
            newTokens.FromOverride = "(" + filterTokens.ToSql(_dbCommandType) + ") " + DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, "__t", _commandSet.IdentifierModificator);
            newTokens.AndWhere = null;
            newTokens.JoinOverride = null;
            newTokens.WhereOverride = filter;
            #endregion

            var orderBy = _sqlTokens.OrderByOverride ?? _sqlTokens.OrderBy;
            if (!string.IsNullOrEmpty(orderBy))
            {
                var orderByParts = orderBy.Split(',');
                for (int i = 0; i < orderByParts.Length; i++)
                {
                    // Qualifiers are removed because the outer query only sees __t's columns:
                    // "[dbo].[Orders].[Name] DESC" becomes "[Name] DESC".
                    orderByParts[i] = orderByParts[i].Substring(orderByParts[i].LastIndexOf('.') + 1);
                }
                newTokens.OrderByOverride = string.Join(", ", orderByParts);
            }

            // Counting stays available only when no generated column aliases exist; the setter
            // also still requires MinimalSelect.
            SupportsCount = _commandSet.ColumnAliases.Count == 0;

            if (parameters != null)
            {
                // Parameters are numbered from 1 to match the names TranslateFilterSyntax built
                // for Text and Date parts; existing ones get their value updated.
                int i = 1;
                foreach (var currentParam in parameters)
                {
                    string paramName = string.Format(_advancedFilterParamFormat, i);
                    if (!this.Command.Parameters.Contains(paramName))
                    {
                        var param = Command.CreateParameter();
                        param.ParameterName = paramName;
                        var type = DbCommandSetDataProvider.GetCommandType(this.Command);
                        if (type == DbCommandType.OdbcCommand || type == DbCommandType.OleDbCommand || type == DbCommandType.AccessCommand)
                        {
                            param.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(currentParam.GetType());
                        }
                        param.Value = currentParam;
                        Command.Parameters.Add(param);
                    }
                    else
                    {
                        (Command.Parameters[paramName] as IDbDataParameter).Value = currentParam;
                    }
                    ++i;
                }
            }

            this.Command.CommandText = newTokens.ToSql(this._dbCommandType);
            // The wrapping tokens replace the stored ones, so a later ApplyAdvancedFilter nests
            // around this query again.
            _sqlTokens = newTokens;
        }
        /// <summary>
        /// Null or empty input becomes the SQL literal NULL; any other value is returned unchanged.
        /// </summary>
        private static object NullSafeSqlValue(object input)
        {
            if (input == null || string.IsNullOrEmpty(input.ToString()))
                return "NULL";
            return input;
        }

        #region ISQLAdvancedFiltering Member

        /// <summary>
        /// String concatenation operator per command type: "+" for SqlCommand, "&amp;" for
        /// AccessCommand, "||" for everything else; the choice is cached after the first read.
        /// </summary>
        private string ConcatOperator
        {
            get
            {
                if (!string.IsNullOrEmpty(_concatOperator))
                    return _concatOperator;
                switch (_dbCommandType)
                {
                    case DbCommandType.SqlCommand:
                        _concatOperator = "+";
                        break;
                    case DbCommandType.AccessCommand:
                        _concatOperator = "&";
                        break;
                    case DbCommandType.AdomdCommand: // supports II like SQL
                    default:
                        _concatOperator = "||";
                        break;
                }
                return _concatOperator;
            }
        }
        /// <summary>
        /// Translates a predicted LL Expression Syntax Part into ANSI SQL syntax
        /// </summary>
        /// <param name="part">The detected syntax part</param>
        /// <param name="argumentCount">
        /// The count of arguments (for function call: overload count).
        /// </param>
        /// <param name="name">
        /// In: Is null for constant expression syntax parts. With all other syntax parts, the value of name is the function name respectively the field 
        /// name that has been passed: For example 'User!F100' is passed as name == 'User>F100'.
        /// For LLExpressionPartsUnaryOperator and LLExpressionPartsBinaryOperator, the respective operator.
        /// Out: If the method call uses parameter binding, you may override this value and return an ANSI SQL compliant syntax element.
        /// </param>
        /// <param name="arguments">
        /// The parameters of functions respectively operator arguments. 
        /// If part is LLExpressionPartsDateTimeConstant or LLExpressionPartsNumberConstant or LLExpressionPartsStringConstant,
        /// and the driver supports binding of the express value, return a parameterized ANSI SQL statement like 'MyBillingDate BETWEEN @LL_ARG0 AND @LL_ARG1'.
        /// Doing so, you also need to set name to an ANSI SQL compliant syntax element like '@LL_ARG0//1'. You must pass the values via a command parameter.
        /// When using parameter binding, you need to set bindValue to false to signalize command execution that this value must not be used.
        /// </param>
        /// <returns>LL SQL Expression result</returns>
        /// <remarks>
        /// For the given string comparison, all visible characters are treated as string delimiters to identify logical words. Control characters and others are ignored.
        ///     '[A-Za-z]+\(' for example is used to identify a function call.
        ///     '(::)\{\F[0-9]+\}' identifies a property call.
        /// </remarks>
        public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            object result = null;
            // A null result means the part cannot be translated; that is always the case without
            // minimal select or without tokens.
            if (!this.MinimalSelect || _sqlTokens == null)
                return result;
            // The command set's hook can supply its own translation, which is then returned
            // without further processing.
            if (_commandSet.OnTranslateFilterSyntax(TableName, part, argumentCount, ref name, arguments, ref result))
                return result;


            switch (part)
            {
                case LlExpressionPart.Unknown:
                    return null;
                case LlExpressionPart.Boolean:
                    // Booleans become "1" or "0", and a null argument becomes NULL.
                    if (arguments[0] != null)
                    {
                        if (!((bool)arguments[0]))
                            return "0";
                        else
                            return "1";
                    }
                    else
                        return "NULL";
                case LlExpressionPart.Text:
                    if (arguments[0] != null)
                    {
                        // Text and date constants are bound as parameters: name comes in as a
                        // number, so 2 becomes "LLAdvancedFilterKeyVal2" in the connection's
                        // placeholder format, and the raw value is returned for binding.
                        name = String.Format(_commandSet.ParameterFormatMap[Command.Connection.GetType()],
                            String.Format(_advancedFilterParamFormat, Convert.ToInt32(name)));
                        return arguments[0];
                    }
                    else
                        return "NULL";
                case LlExpressionPart.Number:
                    if (arguments[0] != null)
                        return ((IConvertible)arguments[0]).ToString(System.Globalization.CultureInfo.InvariantCulture);
                    else
                        return "NULL";
                case LlExpressionPart.Date:
                    if (arguments[0] != null)
                    {
                        name = String.Format(_commandSet.ParameterFormatMap[Command.Connection.GetType()],
                            String.Format(_advancedFilterParamFormat, Convert.ToInt32(name)));
                        return arguments[0];
                    }
                    else
                        return "NULL";

                case LlExpressionPart.UnaryOperatorTrue:
                    return String.Format("({0}=1)", arguments[0]);
                case LlExpressionPart.UnaryOperatorTrueAsArgument: // usage is enough
                    return String.Format("({0}=1)", arguments[0]);
                case LlExpressionPart.UnaryOperatorFalseAsArgument:
                    return String.Format("({0}=0)", arguments[0]);
                case LlExpressionPart.UnaryOperatorSign:
                    return String.Format("(-({0}))", arguments[0]);
                case LlExpressionPart.UnaryOperatorNegation:
                    return String.Format("(NOT ({0}))", arguments[0]);
                case LlExpressionPart.BinaryOperatorAdd:
                    return String.Format("({0}+{1})", arguments[0], arguments[1]);
                case LlExpressionPart.BinaryOperatorAppend:
                    return String.Format("({0}" + ConcatOperator + "{1})", arguments[0], arguments[1]);
                case LlExpressionPart.BinaryOperatorAddDateTime: // SQL checks usually are DATEADD(date, x, 'month')
                    return null;
                case LlExpressionPart.BinaryOperatorSubtract:
                    return String.Format("({0}-{1})", arguments[0], arguments[1]);
                case LlExpressionPart.BinaryOperatorMultiply:
                    return String.Format("({0}*{1})", arguments[0], arguments[1]);
                case LlExpressionPart.BinaryOperatorDivide:
                    return String.Format("({0}/{1})", arguments[0], arguments[1]);
                case LlExpressionPart.BinaryOperatorModulo:
                    return String.Format("({0}%{1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationXor:
                    // XOR is expanded into AND/OR/NOT, since not every SQL dialect has an XOR
                    // operator.
                    return String.Format("(({0} AND NOT {1}) OR (NOT {0} AND {1}))", arguments[0], arguments[1]);
                case LlExpressionPart.RelationOr:
                    return String.Format("({0} OR {1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationAnd:
                    return String.Format("({0} AND {1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationEqual:
                    // For multi-value arguments arguments[1] is an IN-list string; an empty list
                    // gives "(1=0)", which matches no rows, and the not-equal form below gives
                    // "(1=1)", which matches all.
                    if (!name.ToString().Equals("@ARG:MULTIVALUE"))
                        return String.Format("({0}={1})", arguments[0], NullSafeSqlValue(arguments[1]));
                    else
                        if (!string.IsNullOrEmpty(((string)arguments[1])))
                        return String.Format("({0} IN ({1}))", arguments[0], NullSafeSqlValue(arguments[1]));
                    else
                        return "(1=0)";
                case LlExpressionPart.RelationNotEqual:
                    if (!name.ToString().Equals("@ARG:MULTIVALUE"))
                        return String.Format("({0}!={1})", arguments[0], NullSafeSqlValue(arguments[1]));
                    else
                        if (!string.IsNullOrEmpty(((string)arguments[1])))
                        return String.Format("(NOT ({0} IN ({1})))", arguments[0], NullSafeSqlValue(arguments[1]));
                    else
                        return "(1=1)";
                case LlExpressionPart.RelationGreaterThan:
                    return String.Format("({0}>{1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationGreaterThanOrEqual:
                    return String.Format("({0}>={1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationLessThan:
                    return String.Format("({0}<{1})", arguments[0], arguments[1]);
                case LlExpressionPart.RelationLessThanOrEqual:
                    return String.Format("({0}<={1})", arguments[0], arguments[1]);
                case LlExpressionPart.Function:
                    // Function names are compared in upper case, so "StartsWith" and "STARTSWITH"
                    // give the same result.
                    string uName = name.ToString().ToUpper();
                    switch (uName)
                    {
                        case "":
                            return String.Format("({0})", arguments[0]);
                        case "ISNULL":
                            return String.Format("({0} IS NULL)", arguments[0]);
                        case "ISNULLOREMPTY":
                            return String.Format("(({0} IS NULL) OR (LEN({0}) = 0))", arguments[0]);
                        case "STARTSWITH":
                            // LIKE patterns are concatenated with the operator of the command
                            // type; STARTSWITH(col, p) becomes "(col LIKE p+'%')" for SqlCommand.
                            return String.Format("({0} LIKE {1}" + ConcatOperator + "'%')", arguments[0], arguments[1]);
                        case "ENDSWITH":
                            return String.Format("({0} LIKE '%'" + ConcatOperator + "{1})", arguments[0], arguments[1]);
                        case "CONTAINS":
                            return String.Format("({0} LIKE '%'" + ConcatOperator + "{1}" + ConcatOperator + "'%')", arguments[0], arguments[1]);
                        case "YEAR":
                            return String.Format("(YEAR({0}))", arguments[0]);
                        case "MONTH":
                            return String.Format("(MONTH({0}))", arguments[0]);
                        case "DAY":
                            return String.Format("(DAY({0}))", arguments[0]);
                        case "UPPER$":
                            return String.Format("(UPPER({0}))", arguments[0]);
                        case "LOWER$":
                            return String.Format("(LOWER({0}))", arguments[0]);
                        case "MID$":
                            if (argumentCount == 2)
                            {
                                // THIS WORKS ONLY FOR ACCESS!
                                // see http://forums.asp.net/t/987720.aspx
                                return String.Format("(SUBSTRING({0},{1}))", arguments[0], arguments[1].ToString() + "+1");
                            }
                            else
                            {
                                // The start offset gets "+1" added, so MID$(s,2,3) becomes
                                // "(SUBSTRING(s,2+1,3))", moving a zero-based position to SQL's
                                // one-based one.
                                return String.Format("(SUBSTRING({0},{1},{2}))", arguments[0], arguments[1].ToString() + "+1", arguments[2]);
                            }
                        case "LEFT$":
                            return String.Format("(SUBSTRING({0},1,{1}))", arguments[0], arguments[1]);
                        case "RIGHT$":
                            return String.Format("(RIGHT({0},{1}))", arguments[0], arguments[1]);
                        case "LEN":
                            return String.Format("(LEN({0}))", arguments[0]);
                        case "EMPTY":
                            if (argumentCount == 1)
                            {
                                return String.Format("(LEN({0}) = 0)", arguments[0]);
                            }
                            else
                            {
                                // With a second argument of true, EMPTY trims both sides before
                                // measuring the length.
                                if ((bool)arguments[1])
                                {
                                    return String.Format("(LEN(LTRIM(RTRIM({0}))) = 0)", arguments[0]);
                                }
                                else
                                {
                                    return String.Format("(LEN({0}) = 0)", arguments[0]);
                                }
                            }
                        case "ROUND":
                            // ROUND without a digit count rounds to 0 decimals.
                            return String.Format("(ROUND({0},{1}))", arguments[0], argumentCount == 2 ? arguments[1] : "0");
                        case "DATEINRANGE":
                            return String.Format("(({0}>={1}) AND ({0}<={2}))", arguments[0], arguments[1], arguments[2]);
                        case "NUMINRANGE":
                            return String.Format("(({0}>={1}) AND ({0}<={2}))", arguments[0], arguments[1], arguments[2]);
                        case "ATRIM$":
                            return String.Format("(LTRIM(RTRIM({0})))", arguments[0]);
                        case "LTRIM$":
                            return String.Format("(LTRIM({0}))", arguments[0]);
                        case "RTRIM$":
                            return String.Format("(RTRIM({0}))", arguments[0]);
                        case "ADDDAYS":
                            // Date arithmetic is translated only for SqlCommand; ADDDAYS(d,5)
                            // becomes "(DATEADD(d,5,d))", and null is returned for other types.
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(d,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDMONTHS":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(m,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDYEARS":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(yy,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDHOURS":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(hh,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDMINUTES":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(mi,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDSECONDS":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(s,{1},{0}))", arguments[0], arguments[1]);
                        case "ADDWEEKS":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEADD(wk,{1},{0}))", arguments[0], arguments[1]);
                        case "DATEDIFF":
                            if (_dbCommandType != DbCommandType.SqlCommand) // for non sql the semantic is not defined
                                return null;
                            return String.Format("(DATEDIFF(d,{0},{1}))", arguments[0], arguments[1]);
                        default:
                            // Unknown functions return null and are left to be evaluated outside
                            // SQL.
                            return null; // might have been a datasource (like lookup function or custom)
                    }
                case LlExpressionPart.Field:
                    if (arguments[0] == null)
                        return null;
                    var field = arguments[0].ToString();

                    // Only fields of this table, written as "TableName.column", are translated;
                    // "Orders.Name" on Orders becomes the delimited "Name" and is recorded for
                    // ApplyAdvancedFilter.
                    if (!field.StartsWith(this.TableName) || field[this.TableName.Length] != '.')
                        return null; // SPECIAL FIELDS !!
                    field = field.Substring(this.TableName.Length + 1);

                    // 1:1 path fields are translated to their VL__ alias, which exists only after
                    // SetUsedIdentifiers; with no aliases at all and no "@TableName" in the field,
                    // an exception is thrown.
                    if (_commandSet.UseJoinsForParentRow && field.Contains("@"))
                    {
                        if (_commandSet.ColumnAliases.Count > 0 || field.Contains("@" + this.TableName))
                        {
                            foreach (var de in _commandSet.ColumnAliases)
                            {
                                if (de.Value == field)
                                {
                                    field = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, de.Key, _commandSet.IdentifierModificator);
                                    if (!_advancedFilterColumns.Contains(field))
                                        _advancedFilterColumns.Add(field);
                                    return field;
                                }
                            }
                            return null; // no error when table is not a real table but something else like a report parameter lookup
                        }
                        else
                        {
                            throw new InvalidOperationException("The 1:1 field '" + field + "' cannot be translated to the filter SQL syntax, because there is no alias available for that field (SetUsedIdentifiers() must be called first).");
                        }
                    }
                    // Other '@' fields return null without an error.
                    if (field.Contains("@"))
                        return null; // do not show an error

                    field = DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, field, _commandSet.IdentifierModificator);
                    if (!_advancedFilterColumns.Contains(field))
                        _advancedFilterColumns.Add(field);
                    return field;
                default:
                    return null;
            }
        }
        #endregion
        #endregion

        #region IDisposable Members

        /// <summary>
        /// Standard dispose pattern; the finalizer is suppressed after managed clean-up.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
        #region ISupportNativeAggregateFunctions Member

        /// <summary>
        /// Builds "SELECT f(DISTINCT expr) FROM table WHERE filter" on a cloned connection; the
        /// table name comes from args, and filter parameters are numbered from 1 to match the
        /// advanced filter names.
        /// </summary>
        object ISupportNativeAggregateFunctions.ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args)
        {
            string function = _commandSet.GetSqlAggregateFunctionName(args.Function);
            if (string.IsNullOrEmpty(function))
                return null;
            var inMem = _commandSet.IsInMemoryDatabase(Command.Connection);
            var connection = _commandSet.CloneConnection(Command.Connection);
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    string distinct = args.Distinct ? "DISTINCT" : String.Empty;
                    string where = String.IsNullOrEmpty(args.Filter) ? String.Empty : "WHERE " + args.Filter;

                    command.CommandText = String.Format(@"SELECT {0}({1} {2}) FROM {3} {4}",
                        function, distinct, args.Expression, DbCommandSetDataProviderHelper.GetDelimitedIdentifier(IdentifierDelimiterFormat, args.TableName, _commandSet.IdentifierModificator), where);
                    if (args.FilterParameters != null)
                    {
                        int i = 1;
                        foreach (object currentParam in args.FilterParameters)
                        {
                            var param = command.CreateParameter();
                            param.ParameterName = string.Format(_advancedFilterParamFormat, i);
                            param.Value = currentParam;
                            command.Parameters.Add(param);
                            ++i;
                        }
                    }
                    // The clone is opened only if it is not already open.
                    if (command.Connection.State != ConnectionState.Open)
                    {
                        command.Connection.Open();
                    }
                    _commandSet.LogExecutedCommand(command);
                    return command.ExecuteScalar();
                }
            }
            finally
            {
                // In-memory connections are not disposed here.
                if (!inMem)
                    connection.Dispose();
            }
        }

        public bool SupportsNativeAggregateFunction(NativeAggregateFunction functionInstance)
        {
            // Native aggregates require minimal select and a SQL name for the function.
            return this.MinimalSelect && _commandSet.GetSqlAggregateFunctionName(functionInstance) != null;
        }

        public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args)
        {
            // Every syntax is accepted here; problems surface when the function is executed.
            return true; // will throw an error when a function is actually called
        }
        #endregion

        ~DbCommandWrapper()
        {
            // The finalizer path only marks the instance as disposed, because other managed
            // objects may already be finalized.
            Dispose(false);
        }
        /// <summary>
        /// Guarded by _disposed so repeated calls do nothing; only the disposing path unregisters
        /// the temp table and disposes the command.
        /// </summary>
        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this._disposed)
            {
                // If disposing equals true, dispose all managed 
                // and unmanaged resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    _commandSet.RemoveTempTable(this);
                    // Note disposing has been done.
                    Command.Dispose();
                }
                _disposed = true;
            }
        }

        public bool SetOption(TableOption option, object value)
        {
            switch (option)
            {
                // DISTINCT is applied only with minimal select and tokens, yet true is returned in
                // every case; value has to be a bool, or the cast throws.
                case TableOption.QueryIsDistinct:
                    if (this.MinimalSelect && this._sqlTokens != null)
                        this._sqlTokens.DistinctOverride = (bool)value;
                    return true;
                // The limit is stored in LimitOverride, which GetDataReader passes to the
                // execution hook; value has to be an int.
                case TableOption.MaximumRecordCount:
                    if (this._sqlTokens != null)
                        this._sqlTokens.LimitOverride = (int)value;
                    return true;
            }
            // Any other option reports false, meaning not handled.
            return false;
        }

        public bool GetOption(TableOption option, ref object value)
        {
            // No option can be read back; every request returns false and leaves value unchanged.
            return false;
        }
    }
}
