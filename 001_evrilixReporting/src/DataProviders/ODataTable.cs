/*
 * Reads one OData entity set over HTTP for a report engine, turning JSON responses into ITableRow
 * objects and translating the engine's sort and filter expressions into OData query options.
 * Setters such as SetUsedIdentifiers, ApplySort, ApplyAdvancedFilter, ApplyFilter, SetTablePath
 * and SetOption only store state in fields. The Rows property then builds a URL from that state,
 * pages through next links, flattens each JSON entity through FillValuesR and FillStreamColumns,
 * and stores results in the provider's QueryCache or RelationalCache. For a child table read under
 * a parent relation, one prefetch query fetches the parent set with the children expanded, and the
 * child rows of every parent in the response are cached, so sibling reads need no new request. The
 * setters must run before Rows is read, and every read that gets past the local-row check ends by
 * resetting the table path, so a relation applies to a single read.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Collections.ObjectModel;
using System.Net;
using System.Text;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Diagnostics;
using evrilix.Reporting.DataProviders;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Provides support for nested <see cref="BaseDataProvider">Data Providers</see> and interactive <see cref="SchemaRelations">relational reports</see> with OData.</summary>
    [TableSetUsedIdentifierDelayedMode]
    [SchemaRowUsageMode(SchemaRowUsageMode.Design | SchemaRowUsageMode.Print)]
    [DebuggerDisplay("TableName: {" + nameof(TableName) + "}; Count: {" + nameof(Count) + "}")]
    internal class ODataTable : ITable, ICanHandleUsedIdentifiers, IAdvancedFiltering, ISupportTableOptions, IDisposable
    {
        /// <summary>
        /// Removes an outer "[{" and "}]" from JSON text: for [{"A":1},{"A":2}] the lazy group
        /// still runs to the final "}]", so Replace with "$1" yields "A":1},{"A":2. Text that does
        /// not start with "[{" and end with "}]", such as a lone object, does not match, and
        /// Replace returns it unchanged.
        /// </summary>
        readonly Regex _jsonComplexDataExtractor = new Regex(@"^\[\{(.+?)\}\]$");

        /// <summary>
        /// Set to true by ApplyFilter when a non-empty filter arrives, and back to false when the
        /// filter is cleared; while true, GetRows skips its local-row shortcut and goes on to the
        /// query path.
        /// </summary>
        bool _ignoreTablesWithParentCheck;

        /// <summary>
        /// Set through SetOption(QueryIsDistinct) and cleared by ResetTableParams; BuildQueryString
        /// turns it into $apply=groupby over the used identifiers unless the provider options hold
        /// NoApply.
        /// </summary>
        bool _queryIsDistinct;

        /// <summary>
        /// OData $orderby text produced by ApplySort, or null for no sort; also part of
        /// CacheChecksum.
        /// </summary>
        string _sortOrderDescription;
        /// <summary>
        /// Comma-separated $select list built by SetUsedIdentifiers; null until identifiers are
        /// set, and again after ResetUsedIdentifiers.
        /// </summary>
        string _selectIdentifiers;
        /// <summary>
        /// Resource path appended to the provider URL in BuildQueryString: TableName by default, or
        /// a key-addressed navigation path such as Orders(5)/Details written by ApplyFilter.
        /// SetTablePath(null, null) restores TableName.
        /// </summary>
        string _tablePath;
        /// <summary>
        /// $filter text stored by ApplyAdvancedFilter and used as is in every query builder.
        /// </summary>
        string _whereFilterAdvanced;
        /// <summary>
        /// $expand value built by SetUsedIdentifiers; below version 4 it is a list of slash paths,
        /// and from version 4 it is the string form of a SelectExpandNode.
        /// </summary>
        string _toExpand;

        /// <summary>
        /// Parent key values of the current relation joined with tabs, e.g. "1\t7" for a two-column
        /// key; FillCacheForRelation stores the child rows of that parent under a key in the same
        /// form.
        /// </summary>
        string _entityValue;
        string _cacheChecksum;
        /// <summary>
        /// Comma-joined identifiers last handled by SetUsedIdentifiers, compared on the next call
        /// to skip rebuilding the same select and expand lists.
        /// </summary>
        string _rawUsedIdentifiers;

        ODataDataProvider _provider;
        TypeDescription _typeDescription;
        /// <summary>
        /// Parent-to-child relation set by SetTablePath; when non-null, the next read fetches this
        /// table's rows as children of _entityValue rather than the plain entity set.
        /// </summary>
        ITableRelation _usedRelation;
        /// <summary>
        /// Requested identifiers minus relation names; null until SetUsedIdentifiers runs with a
        /// non-empty list. GetTableColumns and the distinct groupby both read it.
        /// </summary>
        List<string> _usedIdentifiers;
        /// <summary>
        /// One client reused for every request of this table, stream downloads included; GetRows
        /// rebuilds its headers before each request, and Dispose releases it.
        /// </summary>
        TimeoutWebClient _webClient;
        /// <summary>
        /// TableName plus "|" plus the comma-joined identifiers, used as a SchemaRowCache key so
        /// that schema rows for different column sets are kept apart.
        /// </summary>
        private string _joinedUsedIdentifiers;

        bool disposedValue; // To detect redundant calls

        /// <summary>
        /// Key for this table's entry in the provider's RelationalCache: relation name, "|", then
        /// filter, sort and select text run together, with null parts adding nothing. For relation
        /// R, no filter, sort "Name asc" and select "Id,Name" it is "R|Name ascId,Name". It is
        /// computed once and kept until ResetCacheChecksum, so later filter or sort changes only
        /// reach the key after a reset. Reading it needs _usedRelation to be set.
        /// BuildPathForVirtualTable reads the relation name back as the text before the first "|".
        /// </summary>
        string CacheChecksum
        {
            get
            {
                if (_cacheChecksum == null)
                {
                    _cacheChecksum = _usedRelation.RelationName + "|" + _whereFilterAdvanced + _sortOrderDescription + _selectIdentifiers;
                }
                return _cacheChecksum;
            }
        }

        /// <summary>
        /// These four capability flags are constant true, so the engine hands counting, sorting and
        /// filtering to this table.
        /// </summary>
        public bool SupportsCount => true;

        public bool SupportsSorting => true;

        public bool SupportsAdvancedSorting => true;

        public bool SupportsFiltering => true; // can we filter at all?

        public string TableName { get; }

        /// <summary>
        /// Returns a row describing the table's columns. It looks first under "TableName|*", then
        /// under _joinedUsedIdentifiers. On a miss it fetches the first record from the server when
        /// the provider retrieves real designer values and the table has no parent, and otherwise
        /// builds an empty ODataTableRow. The row is then stored under _joinedUsedIdentifiers when
        /// that is set, else under "TableName|*".
        /// </summary>
        public ITableRow SchemaRow
        {
            get
            {
                ITableRow result;
                var cacheName = TableName + "|*";
                if (_provider.SchemaRowCache.TryGetValue(cacheName, out result))
                {
                    return result;
                }

                if (_joinedUsedIdentifiers != null)
                {
                    if (_provider.SchemaRowCache.TryGetValue(_joinedUsedIdentifiers, out result))
                    {
                        return result;
                    }
                }

                // GetRows(true) adds $top=1, skips the local-row check, and calls
                // SetTablePath(null, null) in its finally block, so reading SchemaRow here clears
                // any relation set earlier for this table. An empty result falls back to an empty
                // row.
                if (_provider.RetrieveRealValuesForDesigner && !_provider.IsTableWithParent(TableName))
                {
                    result = GetRows(true).FirstOrDefault() ?? new ODataTableRow(TableName, _provider);
                }
                else
                {
                    result = new ODataTableRow(TableName, _provider);
                }
                // Once a row is stored under "TableName|*", the first lookup above returns it for
                // every later identifier set.
                _provider.SchemaRowCache.Add(_joinedUsedIdentifiers ?? cacheName, result);
                return result;
            }
        }

        /// <summary>
        /// Starts at -2, meaning nothing has been read yet. The first parsed response sets it to 0,
        /// and AddRow adds one per row built, including child rows built for the relational cache.
        /// </summary>
        public int Count { get; private set; }

        ILlLogger Logger => _provider.Logger;

        /// <summary>
        /// Prepares the shared web client with the provider's headers, a gzip Accept-Encoding and
        /// the provider's credentials. It then resolves the type description, points the path at
        /// the plain entity set and marks Count as unread.
        /// </summary>
        public ODataTable(string tableName, ODataDataProvider provider, TypeDescription typeDescription)
        {
            _provider = provider;
            TableName = tableName;

            _webClient = new TimeoutWebClient(_provider.ConnectionTimeout);
            if (_provider.Headers != null)
            {
                foreach (var item in _provider.Headers.AllKeys)
                {
                    _webClient.Headers.Add(item, _provider.Headers[item]);
                }
            }

            // Set after the provider headers, so it replaces any Accept-Encoding value copied from
            // them.
            _webClient.Headers[HttpRequestHeader.AcceptEncoding] = "gzip";
            _webClient.Credentials = _provider.NetworkCredential;

            _typeDescription = typeDescription ?? _provider.GetTypeDescription(TableName); // NEVER NULL!

            // Sets _tablePath to TableName and clears any relation, so a new table reads its whole
            // entity set.
            SetTablePath(null, null);
            Count = -2;

            Logger.Debug(LogCategory.DataProvider, "TableName: {0}", TableName);
        }

        /// <summary>
        /// With a relation, stores the relation and the parent key values joined with tabs, so
        /// ["1", "7"] becomes "1\t7"; entityValues must then be non-null. _tablePath is left alone
        /// because GetRows builds the relational query from the parent table instead. With a null
        /// relation it resets to the plain entity set and returns before logging.
        /// </summary>
        public void SetTablePath(ITableRelation entityRelation, string[] entityValues)
        {
            if (entityRelation != null)
            {
                _entityValue = String.Join("\t", entityValues);
                _usedRelation = entityRelation;
            }
            else
            {
                _tablePath = TableName;
                _usedRelation = null;
                _entityValue = null;
                return;
            }
            Logger.Debug(LogCategory.DataProvider, "TablePath: {0}", _tablePath);
        }

        /// <summary>
        /// Forces CacheChecksum to be rebuilt from the current filter, sort and select on its next
        /// read.
        /// </summary>
        public void ResetCacheChecksum()
        {
            _cacheChecksum = null;
        }

        /// <summary>
        /// Clears sort, advanced filter and distinct mode; select, expand, table path and the
        /// computed checksum stay as they are.
        /// </summary>
        public void ResetTableParams()
        {
            _sortOrderDescription = null;
            _whereFilterAdvanced = null;
            _queryIsDistinct = false;
        }

        /// <summary>
        /// Converts the engine's sort text to $orderby syntax: direction words go to lower case,
        /// tabs between keys become commas, and dots in member paths become slashes. "Customer.Name
        /// DESC\tId ASC" becomes "Customer/Name desc,Id asc"; null or empty clears the sort.
        /// </summary>
        public void ApplySort(string sortDescription)
        {
            Logger.Debug(LogCategory.DataProvider, "ApplySort in: {0}", sortDescription);
            if (string.IsNullOrEmpty(sortDescription))
            {
                _sortOrderDescription = null;
            }
            else
            {
                _sortOrderDescription = sortDescription
                    .Replace(" DESC", " desc")
                    .Replace(" ASC", " asc")
                    .Replace("\t", ",")
                    .Replace('.', '/');
            }
            Logger.Debug(LogCategory.DataProvider, "ApplySort out: {0}", _sortOrderDescription);
        }

        /// <summary>
        /// Handles a relational filter of the form "ChildColumn=value" or "ChildColumn=v1\tv2" by
        /// writing a key-addressed path into _tablePath, and each call first clears the provider's
        /// RelationalCache. With relation parent Orders, child Details and child column OrderId,
        /// "OrderId=5" gives Orders(5)/Details when the key has one column and the type adjustment
        /// leaves 5 unchanged. The filter must contain '=' and name a child column of a relation
        /// whose child table is this table.
        /// </summary>
        public void ApplyFilter(string filter)
        {
            Logger.Debug(LogCategory.DataProvider, "ApplyFilter in: {0}", filter);
            _provider.RelationalCache.Clear();

            if (string.IsNullOrEmpty(filter))
            {
                _ignoreTablesWithParentCheck = false;
                // An empty filter ends relational filtering: the local-row check is enabled again
                // and the path goes back to the entity set.
                SetTablePath(null, null);
                return;
            }

            _ignoreTablesWithParentCheck = true;
            string[] split = filter.Split(new[] { '=' });
            string childColumnName = split[0];

            var entityRelation = ((IDataProvider)_provider).Relations.FirstOrDefault(r => r.ChildColumnName == childColumnName && r.ChildTableName == TableName);

            // Only the text between the first and a possible second '=' is used as values.
            string[] entityValues = split[1].Split(new[] { '\t' });

            List<KeyValuePair<ITableRelation, string>> pathItems = new List<KeyValuePair<ITableRelation, string>>();
            // Collects ancestor relations, outermost first, whose cached rows contain this parent
            // key; each one contributes a "Parent(keys)/" segment ahead of the final segment.
            BuildPathForVirtualTable(entityRelation, entityValues, pathItems);
            string path = string.Empty;
            if (pathItems.Count > 0)
            {
                foreach (var item in pathItems)
                {
                    path += GetFilteredPath(item.Key, item.Value.Split(new[] { '\t' }), true);
                }
            }

            // The last segment appends the child table name, completing a path such as
            // Root(1)/Orders(5)/Details.
            _tablePath = path + GetFilteredPath(entityRelation, entityValues, false);
        }

        /// <summary>
        /// Builds one path segment that addresses a parent entity by key: "Parent(keys)/Child", or
        /// "Parent(keys)/" when skipAppendingChild is set. Key columns come from the parent's
        /// tab-separated primary key and line up with entityValues by position. Each value is first
        /// adjusted for its column type by ODataHelpers, and the adjusted values are written back
        /// into the caller's array.
        /// </summary>
        private string GetFilteredPath(ITableRelation entityRelation, string[] entityValues, bool skipAppendingChild)
        {
            var keyDef = _provider.GetTypeDescription(entityRelation.ParentTableName).PrimaryKey.Split(new[] { '\t' });

            // fix single value keys for quoting if necessary
            for (int i = 0; i < entityValues.Length; i++)
            {
                // no need for string -> strings are no primary keys, numeric or boolean stuff is typed
                entityValues[i] = ODataHelpers.ModifyFilterValueForType(_provider.GetTable(entityRelation.ParentTableName, false).SchemaRow, entityValues[i], keyDef[i], _provider.OdataVersion);
            }

            // The type description's TablePath takes precedence over the raw parent table name
            // when one is set.
            string path = _provider.GetTypeDescription(entityRelation.ParentTableName).TablePath ?? entityRelation.ParentTableName;

            if (_provider.IsSingleton(entityRelation.ParentTableName))
            {
                // special case - single object have no key -> select the only instance implicitly
                return path + "/" + (skipAppendingChild ? "" : entityRelation.ChildTableName);
            }

            string keys;
            if (keyDef.Length == 1)
            {
                keys = entityValues[0]; // single key
            }
            else
            {
                for (int i = 0; i < entityValues.Length; i++)
                {
                    entityValues[i] = keyDef[i] + "=" + entityValues[i];
                }
                keys = string.Join(",", entityValues); // combined key - "Id1=1,Id2=2"
            }

            // With keyDef "Id1\tId2", values 1 and 2, path Orders and child Lines, the result is
            // "Orders(Id1=1,Id2=2)/Lines", assuming the type adjustment leaves both values
            // unchanged.
            return path + "(" + keys + ")/" + (skipAppendingChild ? "" : entityRelation.ChildTableName);
        }

        /// <summary>
        /// Walks upward from a relation whose parent table itself has a parent. It finds the cached
        /// row with the given key values in the RelationalCache and records the relation and parent
        /// key that row was cached under. Items are inserted at index 0, so after recursion the
        /// outermost ancestor comes first. If the parent table has no parent, or no cached row
        /// matches, pathItems is left unchanged; the search stops at the first match.
        /// </summary>
        private void BuildPathForVirtualTable(ITableRelation relation, string[] values, List<KeyValuePair<ITableRelation, string>> pathItems)
        {
            // path building for expanded virtual tables must not result in "Table.['xx']" or "Table.[length]"
            if (_provider.IsTableWithParent(relation.ParentTableName))
            {
                var primaryKeyDefinition = _provider.GetTypeDescription(relation.ParentTableName).PrimaryKey;

                string[] primayKeys = null;
                // One value is compared against the whole primary key definition used as a single
                // column name; several values are matched by position against the split key
                // columns.
                if (values.Length > 1)
                {
                    primayKeys = primaryKeyDefinition.Split(new[] { '\t' });
                }

                foreach (var cacheEntry in _provider.RelationalCache)
                {
                    // Cache keys start with the relation name before the first "|", as built by
                    // CacheChecksum; only entries whose relation leads into this parent table are
                    // searched.
                    ITableRelation childRelation = ((IDataProvider)_provider).GetRelation(cacheEntry.Key.Split(new[] { '|' })[0]);
                    bool found = false;
                    if (childRelation.ChildTableName == relation.ParentTableName)
                    {
                        // Each inner entry maps a tab-joined parent key to the rows cached for it,
                        // so a row found here is the parent row being addressed, and item.Key is
                        // the key of that row's own parent.
                        foreach (var item in cacheEntry.Value)
                        {
                            foreach (var row in item.Value)
                            {
                                if (primayKeys == null)
                                {
                                    if (((ODataTableRow)row)[primaryKeyDefinition].Content.ToString() == values[0])
                                    {
                                        found = true;
                                    }
                                }
                                // multi key
                                else
                                {
                                    // Values are compared as text. For keys A and B with values
                                    // "1" and "x", the loop leaves at the first column that
                                    // differs, and sets found only when the last column also
                                    // matches.
                                    for (int i = 0; i < primayKeys.Length; i++)
                                    {
                                        if (((ODataTableRow)row)[primayKeys[i]].Content.ToString() != values[i])
                                        {
                                            break;
                                        }

                                        if (i == primayKeys.Length - 1)
                                        {
                                            found = true;
                                            break;
                                        }
                                    }
                                }

                                if (found)
                                {
                                    // Records the relation one level up together with the key of
                                    // the parent row's own parent, which is the segment needed
                                    // above this one.
                                    pathItems.Insert(0, new KeyValuePair<ITableRelation, string>(childRelation, item.Key));

                                    if (_provider.IsTableWithParent(childRelation.ParentTableName))
                                    {
                                        // Continues upward while the next parent also has a
                                        // parent; empty parts from the tab split are dropped.
                                        BuildPathForVirtualTable(childRelation, item.Key.Split(new[] { '\t' }, StringSplitOptions.RemoveEmptyEntries), pathItems);
                                    }
                                    // Returns after the first match, so later cache entries are
                                    // not searched even if they also contain the key.
                                    return;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Clears the select, expand and identifier state so that the next SetUsedIdentifiers call
        /// rebuilds them; _joinedUsedIdentifiers is kept.
        /// </summary>
        public void ResetUsedIdentifiers()
        {
            _toExpand = _selectIdentifiers = _rawUsedIdentifiers = null;
            _usedIdentifiers = null;
        }

        /// <summary>
        /// Turns the engine's used identifiers into $select and $expand text. An empty list resets
        /// everything, and a non-empty list already in place is kept, so the first non-empty set
        /// wins until ResetUsedIdentifiers runs. Identifiers that name relations are removed and
        /// the HasStream column is skipped. Plain names go to $select, and dotted names become
        /// expand paths or complex-type selects.
        /// </summary>
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            if (identifiers.Count == 0)
            {
                ResetUsedIdentifiers();
                return;
            }

            if (_usedIdentifiers?.Count > 0)
            {
                return;
            }

            // Updated before the duplicate check, so SchemaRow uses this key even when the select
            // lists are not rebuilt.
            _joinedUsedIdentifiers = TableName + "|" + string.Join(",", identifiers.ToArray());

            string rawIdentifiers = ODataHelpers.ListToSeparatedString(",", identifiers);

            if (rawIdentifiers == _rawUsedIdentifiers)
            {
                return;
            }

            _rawUsedIdentifiers = rawIdentifiers;

            // filter out the columns not in the table
            _usedIdentifiers = new List<string>(identifiers);

            // Legacy mode drops identifiers that are relation names; otherwise identifiers equal
            // to any relation's child column name are dropped. Neither kind is a real column of
            // the entity.
            if (_provider.LegacyMode)
            {
                _usedIdentifiers.RemoveAll(u => ((IDataProvider)_provider).GetRelation(u) != null);
            }
            else
            {
                _usedIdentifiers.RemoveAll(u => ((IDataProvider)_provider).Relations.Where(r => r.ChildColumnName == u).ToList().Count > 0);
            }

            List<string> toExpand = new List<string>(identifiers.Count);
            List<string> toSelect = new List<string>();

            foreach (string column in _usedIdentifiers)
            {
                // ignore the special HasStream columns as they are not real columns
                if (column == _typeDescription.HasStreamColumnName)
                {
                    continue;
                }

                // expand all parenting identifiers that lead to the selected one
                // for example "Address.Street" will expand to "Address"
                if (column.Contains("."))
                {
                    string[] split = column.Split('.');
                    // Segments are tested in turn, and at the first complex-type segment the path
                    // up to it is kept and the loop stops. If that path has no dot it goes to
                    // toSelect, otherwise to toExpand, each added only once. With Address complex,
                    // "Address.Street" selects Address and "Customer.Address.Street" expands
                    // "Customer.Address". When no segment is complex, the full column, e.g.
                    // "Customer.Name", goes to toExpand.
                    for (int i = 0; i < split.Length; i++)
                    {
                        if (_provider.IsComplexType(split[i]))
                        {
                            var item = string.Join(".", split, 0, i + 1);
                            if (!item.Contains("."))
                            {
                                if (toSelect.Contains(item))
                                {
                                    break;
                                }

                                toSelect.Add(item);
                                break;
                            }

                            if (toExpand.Contains(item))
                            {
                                break;
                            }

                            toExpand.Add(item);
                            break;
                        }

                        if (i == split.Length - 1)
                        {
                            toExpand.Add(column);
                        }
                    }
                }
                else
                {
                    toSelect.Add(column);
                }
            }

            // Below version 4, each expand entry becomes its parent path for $expand plus its full
            // slash path for $select. "Customer.Name" gives $expand=Customer and select
            // Customer/Name, and "A.B.C" gives expand A/B and select A/B/C. Each expand path is
            // added once.
            if (_provider.OdataVersion < 4)
            {
                List<string> items = new List<string>();

                foreach (string column in toExpand)
                {
                    var split = column.Split('.');

                    string lastPart = string.Join("/", split, 0, split.Length - 1);
                    if (!items.Contains(lastPart))
                    {
                        items.Add(lastPart);
                    }

                    toSelect.Add(string.Join("/", split));
                }

                _toExpand = ODataHelpers.ListToSeparatedString(",", items);
            }
            else if (toExpand.Count > 0)
            {
                // Version 4 nests select and expand options inside $expand, so the dotted paths
                // are handed to SelectExpandNode, and its string form becomes the whole $expand
                // value.
                SelectExpandNode sen = new SelectExpandNode(_provider);
                foreach (string item in toExpand)
                {
                    sen.AddItem(item);
                }
                _toExpand = sen.ToString();
            }

            // Joined after the version branch because, below version 4, the loop above adds slash
            // paths to toSelect.
            _selectIdentifiers = ODataHelpers.ListToSeparatedString(",", toSelect);

            Logger.Debug(LogCategory.DataProvider, "SetUsedIdentifiers: {0}, Expand: {1}", _selectIdentifiers, _toExpand);
        }

        /// <summary>
        /// Each get starts a new read through GetRows, which may be answered from the provider
        /// caches or may contact the server.
        /// </summary>
        public IEnumerable<ITableRow> Rows => GetRows(false);

        /// <summary>
        /// Core read. It resolves columns, may return a single locally built row, and otherwise
        /// builds the first query or returns cached rows. It then follows next links until none is
        /// left, parses each page into rows or relational cache entries, and caches the result.
        /// getOnlyFirstRecord adds $top=1 and skips the local-row check; SchemaRow uses it.
        /// </summary>
        private List<ITableRow> GetRows(bool getOnlyFirstRecord)
        {
            var rows = new List<ITableRow>();
            // Maps each used column name to its EDM type name; GetStreamColumns and FillValuesR
            // both rely on these type names.
            var columns = _provider.GetTableColumns(TableName, _usedIdentifiers);

            List<KeyValuePair<ITableRelation, string>> pathItems = null;
            // A set relation may sit below further cached parents, and their path decides whether
            // a multi-level prefetch is needed.
            if (_usedRelation != null)
            {
                pathItems = new List<KeyValuePair<ITableRelation, string>>();
                BuildPathForVirtualTable(_usedRelation, _entityValue.Split(new[] { '\t' }), pathItems);
            }

            var parentTablesDefinition = _provider.GetNavigationParentTablesType(TableName);
            // Relational filtering and first-record reads both go straight to the query.
            if (!_ignoreTablesWithParentCheck && !getOnlyFirstRecord)
            {
                // && binds tighter than ||, so this reads: the table has navigation parent types
                // and no relation is set, or a relation is set, no ancestor path was found and the
                // relation's parent has navigation parent types. In either case no query is sent,
                // and one row built locally from the schema is returned.
                if (parentTablesDefinition != null && _usedRelation == null || _usedRelation != null && pathItems?.Count == 0 && _provider.GetNavigationParentTablesType(_usedRelation.ParentTableName) != null)
                {
                    Dictionary<string, object> item = new Dictionary<string, object>();
                    if (_usedIdentifiers != null)
                    {
                        foreach (ODataTableColumn column in SchemaRow.Columns)
                        {
                            if (_usedIdentifiers.Contains(column.ColumnName))
                            {
                                if (column.DataType == typeof(string))
                                {
                                    // Used string columns show the provider's list of possible
                                    // parent tables when this table has parent types, else "-";
                                    // other used columns get null.
                                    item.Add(column.ColumnName, parentTablesDefinition == null ? "-" : _provider.GetPossibleParentTablesText(TableName));
                                }
                                else
                                {
                                    item.Add(column.ColumnName, null);
                                }
                            }
                        }
                    }

                    rows.Add(new ODataTableRow(TableName, _provider, item, columns));

                    // Returned before the try block, so the table path and relation are kept,
                    // Count is unchanged and nothing is cached.
                    return rows;
                }
            }

            try
            {
                // if we have StreamIdentifiers in the columns list, we need to find out all their names up-front as we can't guess them
                List<string> streamColumns = GetStreamColumns(columns);

                string next = null;

                // Name of the paging link in the JSON body: "odata.nextLink" below version 4,
                // "@odata.nextLink" from version 4.
                var nextLinkName = _provider.OdataVersion < 4 ? "odata.nextLink" : "@odata.nextLink";
                string cacheQueryName = string.Empty;
                do
                {
                    // Next links that do not start with the provider URL are prefixed with it.
                    if (next != null && !next.StartsWith(_provider.Url))
                    {
                        next = _provider.Url + next;
                    }

                    string query = next;

                    // Only the first page builds a query; later pages use the next link as it
                    // stands.
                    if (next == null)
                    {
                        if (_usedRelation == null)
                        {
                            // Plain reads are cached under the full first-page URL, so a read with
                            // identical state returns the same cached list object without a
                            // request.
                            query = BuildQueryString(streamColumns != null, false, getOnlyFirstRecord, false, false);
                            List<ITableRow> cacheItems;
                            if (_provider.QueryCache.TryGetValue(query, out cacheItems))
                            {
                                return cacheItems;
                            }
                            cacheQueryName = query;
                        }
                        else
                        {
                            Dictionary<string, List<ITableRow>> items;
                            // Relational reads are cached per CacheChecksum and then per parent
                            // key; a hit returns the rows for _entityValue directly.
                            if (_provider.RelationalCache.TryGetValue(CacheChecksum, out items))
                            {
                                return items[_entityValue];
                            }

                            // Without cached ancestors, one query on the parent table expands this
                            // child set. With ancestors, the query starts at the outermost
                            // ancestor and nests expands down to this table.
                            if (pathItems?.Count == 0)
                            {
                                query = BuildPrefetchQuery(streamColumns != null);
                            }
                            else
                            {
                                query = BuildPrefetchQueryMultiLevel(streamColumns != null, pathItems);
                            }
                        }
                    }

                    Logger.Debug(LogCategory.DataProvider, "Query: {0}", query);

                    var jsonString = "";
                    try
                    {
                        // Headers are rebuilt for every page: Clear also drops the Content-Type
                        // set by a previous batch request, then the provider headers and gzip are
                        // restored.
                        _webClient.Headers.Clear();
                        if (_provider.Headers != null)
                        {
                            foreach (var item in _provider.Headers.AllKeys)
                            {
                                _webClient.Headers[item] = _provider.Headers[item];
                            }
                        }

                        _webClient.Headers[HttpRequestHeader.AcceptEncoding] = "gzip";

                        // Queries longer than 2000 characters are sent as a POST to the provider
                        // URL followed by $batch, wrapping one GET whose target is the query with
                        // the provider URL removed. The JSON body is then cut out of the multipart
                        // response, from the first '{' to the last '}'.
                        if (query.Length > 2000)
                        {
                            query = query.Replace(_provider.Url, string.Empty);
                            _webClient.Headers[HttpRequestHeader.ContentType] = "multipart/mixed;boundary=batch";
                            var batchcontent = "--batch\r\nContent-Type:application/http\r\nContent-Transfer-Encoding:binary\r\n\r\nGET {0} HTTP/1.1\r\n\r\n--batch";
                            batchcontent = string.Format(batchcontent, query);

                            jsonString = _webClient.UploadString(_provider.Url + "$batch", batchcontent);

                            var batchstart = jsonString.IndexOf('{');
                            var batchend = jsonString.LastIndexOf('}');

                            jsonString = jsonString.Substring(batchstart, batchend - batchstart + 1);
                        }
                        else
                        {
                            jsonString = _webClient.DownloadString(query);
                        }
                    }
                    catch (Exception e)
                    {
                        // if the server doesn't support procedures as arguments - recall & retry
                        if (e is WebException)
                        {
                            // When the server sent a response, its error body is read and logged
                            // before the exception is rethrown.
                            string error = string.Empty;
                            if ((e as WebException).Response != null)
                            {
                                using (Stream stream = (e as WebException).Response.GetResponseStream())
                                {
                                    using (StreamReader reader = new StreamReader(stream))
                                    {
                                        error = reader.ReadToEnd();
                                        Logger.Error(LogCategory.DataProvider, error);

                                        // If the error JSON mentions $apply, or the query used
                                        // $apply=groupby, NoApply is added to the provider options
                                        // so that BuildQueryString leaves $apply out. A distinct
                                        // read is then repeated through a new GetRows call, while
                                        // other reads go on to the rethrow.
                                        if (JsonMapper.ToObject(error).ToString().Contains("$apply") || query.Contains("$apply=groupby"))
                                        {
                                            _provider.Options.Add(ODataOptions.NoApply);
                                            if (_queryIsDistinct)
                                            {
                                                return GetRows(getOnlyFirstRecord);
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        LoggingHelper.LogExceptionDetails(e, Logger);
                        // Every failed request is logged with details and rethrown, except when
                        // the distinct retry above returns.
                        throw;
                    }

                    JsonData jsonData = JsonMapper.ToObject(jsonString);
                    // No link in the body ends the loop after this page.
                    next = (jsonData.ContainsKey(nextLinkName)) ? jsonData[nextLinkName].ToString() : null;

                    // Another fix for Odata V3 as the server won't append the Odata format to the next link
                    if (next != null && !next.Contains("format="))
                    {
                        // Adds the same $format option as the first query, e.g.
                        // "&$format=application/json;odata=nometadata" below version 4 without
                        // stream columns.
                        next = next + "&" + GetQueryFormat(streamColumns != null);
                    }

                    // Collection responses wrap entities in a "value" array; a response without
                    // one, such as a single entity, is used as it is.
                    if ((jsonData.ContainsKey("value")) && (jsonData["value"] != null) && (jsonData["value"].IsArray))
                    {
                        jsonData = jsonData["value"];
                    }

                    // The first parsed page moves Count from its unread value to 0 before rows are
                    // added.
                    if (Count < 0)
                    {
                        Count = 0;
                    }

                    // Multi-level responses are walked down the ancestor chain, single-level
                    // relational responses are cached per parent key, and plain responses become
                    // rows directly.
                    if (pathItems != null && pathItems.Count > 0)
                    {
                        FillItemsToCache(jsonData, pathItems, 0, columns, streamColumns, rows);
                    }
                    else if (_usedRelation != null)
                    {
                        FillCacheForRelation(jsonData, columns, streamColumns);
                    }
                    else
                    {
                        if (jsonData.IsArray)
                        {
                            foreach (JsonData data in jsonData)
                            {
                                AddRow(columns, data, streamColumns, rows);
                            }
                        }
                        else
                        {
                            AddRow(columns, jsonData, streamColumns, rows);
                        }
                    }
                }
                while (next != null);

                // The requested parent's rows are returned from the cache just filled, and rows
                // for other parents in the same response stay cached for later reads.
                if (_usedRelation != null)
                {
                    return _provider.RelationalCache[CacheChecksum][_entityValue];
                }

                // The first completed result for a query URL is kept; cacheQueryName is the
                // first-page URL, not a next link.
                if (!_provider.QueryCache.ContainsKey(cacheQueryName))
                {
                    _provider.QueryCache.Add(cacheQueryName, rows);
                }
                return rows;
            }
            finally
            {
                // Runs on every return or exception inside the try, so a relation set by
                // SetTablePath or a path written by ApplyFilter is used for one read only.
                SetTablePath(null, null);
            }
        }

        /// <summary>
        /// Descends from each response entity through the navigation properties named by pathItems,
        /// starting at currentIndex; when a level is a collection, it recurses into that array at
        /// the same index. The value reached after the last path item goes to FillCacheForRelation.
        /// With path items Orders then Lines, an entity's Orders array causes recursion at index 1,
        /// and each order's Lines value is passed on.
        /// </summary>
        private void FillItemsToCache(JsonData input, List<KeyValuePair<ITableRelation, string>> pathItems, int currentIndex, Dictionary<string, string> columns, List<string> streamColumns, List<ITableRow> rows)
        {
            foreach (JsonData item in input)
            {
                JsonData child = item;
                for (int i = currentIndex; i < pathItems.Count; i++)
                {
                    if (child.IsArray)
                    {
                        // as we may have multiple items for the "parent" relation we need to build the item deeper
                        FillItemsToCache(child, pathItems, i, columns, streamColumns, rows);
                        break;
                    }

                    child = child[pathItems[i].Key.ChildTableName];
                    if (i == pathItems.Count - 1)
                    {
                        FillCacheForRelation(child, columns, streamColumns);
                    }
                }
            }
        }

        /// <summary>
        /// Fills the relational cache entry for CacheChecksum from a parent collection. Each parent
        /// entity's key columns, named by the relation's tab-separated ParentColumnName, form the
        /// key, and its nested child data becomes rows. For ParentColumnName "Id1\tId2" and an
        /// entity with Id1 5 and Id2 7 the key is "5\t7", the same form SetTablePath uses for
        /// _entityValue. The first rows stored for a key are kept.
        /// </summary>
        private void FillCacheForRelation(JsonData jsdata, Dictionary<string, string> columns, List<string> streamColumns)
        {
            Dictionary<string, List<ITableRow>> relationValues;
            if (!_provider.RelationalCache.TryGetValue(CacheChecksum, out relationValues))
            {
                relationValues = new Dictionary<string, List<ITableRow>>();
                _provider.RelationalCache.Add(CacheChecksum, relationValues);
            }

            var columnName = _usedRelation.ParentColumnName.Split(new[] { '\t' });

            foreach (JsonData data in jsdata)
            {
                string key;

                if (columnName.Length == 1)
                {
                    key = data[columnName[0]].ToString();
                }
                else
                {
                    string[] items = new string[columnName.Length];
                    for (int i = 0; i < items.Length; i++)
                    {
                        items[i] = data[columnName[i]].ToString();
                    }

                    key = string.Join("\t", items);
                }

                var rows = new List<ITableRow>();

                JsonData relationData = null;
                // Legacy mode finds the expanded children under the child table name and otherwise
                // under the child column name, matching the name BuildPrefetchQuery expands from
                // version 4.
                if (_provider.LegacyMode)
                {
                    relationData = data[_usedRelation.ChildTableName];
                }
                else
                {
                    relationData = data[_usedRelation.ChildColumnName];
                }

                // A collection navigation yields one row per element; a single-valued one yields
                // one row.
                if (relationData.IsArray)
                {
                    foreach (JsonData item in relationData)
                    {
                        AddRow(columns, item, streamColumns, rows);
                    }
                }
                else
                {
                    AddRow(columns, relationData, streamColumns, rows);
                }

                if (!relationValues.ContainsKey(key))
                {
                    relationValues.Add(key, rows);
                }
            }
        }

        /// <summary>
        /// Builds the query for a child table that sits below cached ancestors. It starts from the
        /// outermost ancestor's own query, which selects only its primary keys. From version 4 it
        /// nests one $expand per path item, each limited to that level's primary keys, and ends
        /// with this relation's child set with its full options. Below version 4 the ancestor query
        /// is returned without nesting.
        /// </summary>
        private string BuildPrefetchQueryMultiLevel(bool getFullMetadata, List<KeyValuePair<ITableRelation, string>> pathItems)
        {
            // The last argument adds {filter} and {orderby} markers after those options; the
            // fourth adds {select} and {expand} markers below version 4.
            string query = _provider.GetTable(pathItems[0].Key.ParentTableName, false).BuildQueryString(getFullMetadata, true, false, _provider.OdataVersion < 4, true);

            StringBuilder sb = new StringBuilder(query);
            if (_provider.OdataVersion >= 4)
            {
                if (query.Contains("$expand"))
                {
                    sb.Append(",");
                }
                else
                {
                    sb.Append("&$expand=");
                }

                // The first level is opened with "(" and left open, so deeper levels nest inside
                // it.
                sb.Append(pathItems[0].Key.ChildTableName + "(");
                sb.Append(_provider.GetQueryItemsString(pathItems[0].Key.ChildTableName, ';', true));

                for (int i = 1; i < pathItems.Count; i++)
                {
                    // GetQueryItemsString ends a non-empty $expand with a {expand} marker. When
                    // one is present, the next level joins that list as ",Child"; otherwise a new
                    // ;$expand is opened. Replace changes every marker in the text.
                    if (sb.ToString().Contains("{expand}"))
                    {
                        sb.Replace("{expand}", "," + pathItems[i].Key.ChildTableName);
                    }
                    else
                    {
                        sb.Append(";$expand=" + pathItems[i].Key.ChildTableName);
                    }

                    // already include the parenthesis for easier string length evaluation
                    sb.Append("(" + _provider.GetQueryItemsString(pathItems[i].Key.ChildTableName, ';', true));
                }

                if (sb.ToString().Contains("{expand}"))
                {
                    sb.Replace("{expand}", "," + _usedRelation.ChildTableName);
                }
                else
                {
                    sb.Append(";$expand=" + _usedRelation.ChildTableName);
                }

                // Only the innermost level passes false, so it is not limited to primary keys.
                sb.Append("(" + _provider.GetQueryItemsString(_usedRelation.ChildTableName, ';', false));

                // end the expand by adding appropriate amount of parenthesis
                var openedTokens = sb.ToString().Split('(').Length;
                var closedTokens = sb.ToString().Split(')').Length;
                // Split returns one more part than there are separators, so the difference of the
                // two lengths equals the count of unmatched '(' over ')'. For
                // "A($select=Id;$expand=B($select=Id;$expand=C($select=X" this is 3 - 0, so ")))"
                // closes the expand.
                var count = new String(')', openedTokens - closedTokens);
                sb.Append(count);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Lists query options for use inside a parenthesised $expand, joined by the given
        /// separator with the leading separator trimmed. With ';', primary key "Id" and sort "Name
        /// asc" it returns "$select=Id;$orderby=Name asc". $filter is left out for singletons, and
        /// a non-empty $expand is followed by a literal {expand} marker for the caller to replace.
        /// </summary>
        public string GetQueryItemsString(char separator, bool onlyPrimaryKey)
        {
            StringBuilder query = new StringBuilder();
            if (onlyPrimaryKey)
            {
                query.Append(separator);
                query.Append("$select=");
                // Composite keys are tab-separated in the type description and become
                // comma-separated here.
                query.Append(_typeDescription.PrimaryKey.Replace('\t', ','));
            }
            else if (!string.IsNullOrEmpty(_selectIdentifiers))
            {
                query.Append(separator + "$select=" + _selectIdentifiers);
            }

            if (!_provider.IsSingleton(TableName) && !string.IsNullOrEmpty(_whereFilterAdvanced))
            {
                query.Append(separator + "$filter=" + _whereFilterAdvanced);
            }

            if (!string.IsNullOrEmpty(_sortOrderDescription))
            {
                query.Append(separator + "$orderby=" + _sortOrderDescription);
            }

            if (!string.IsNullOrEmpty(_toExpand))
            {
                query.Append(separator + "$expand=" + _toExpand + "{expand}");
            }

            return query.ToString().TrimStart(separator);
        }

        /* as Odata v3 does not allowed nested navigation in the query
         * we have to query the relation table and add the parent table as $expand
         * which results in relationshipts being loaded only
         * */
        private string BuildPrefetchQuery(bool getFullMetadata)
        {
            // Builds the single-level relational query on the parent table, selecting its primary
            // keys. Since this runs only while a relation is set, the last argument is false and
            // no {filter} or {orderby} markers are added.
            string query = _provider.GetTable(_usedRelation.ParentTableName, false).BuildQueryString(getFullMetadata, true, false, _provider.OdataVersion < 4, _provider.OdataVersion < 4 && _usedRelation == null);
            StringBuilder sb = new StringBuilder(query);
            if (_provider.OdataVersion < 4)
            {
                // Below version 4, this table's expands and selects are written as paths through
                // the navigation from the parent, so "Customer" becomes "Lines/Customer" for table
                // Lines. This expects SetUsedIdentifiers to have filled _toExpand and
                // _selectIdentifiers, as both are split here.
                string[] expand = _toExpand.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < expand.Length; i++)
                {
                    expand[i] = TableName + "/" + expand[i];
                }

                // The navigation to this table, named by the child table name, joins the parent's
                // own $expand through its {expand} marker or opens a new $expand.
                if (query.Contains("{expand}"))
                {
                    sb.Replace("{expand}", "," + _usedRelation.ChildTableName);
                }
                else
                {
                    sb.Append("&$expand=" + _usedRelation.ChildTableName);
                }

                if (expand.Length > 0)
                {
                    sb.Append("," + string.Join(",", expand));
                }

                string[] selects = _selectIdentifiers.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < selects.Length; i++)
                {
                    selects[i] = TableName + "/" + selects[i];
                }

                // With parent path Orders, key Id and selects "Qty,Price" for table Lines, the
                // {select} marker turns the parent's "$select=Id{select}" into
                // "$select=Id,Lines/Qty,Lines/Price", so parent keys come back next to the child
                // columns.
                if (query.Contains("{select}"))
                {
                    sb.Replace("{select}", "," + string.Join(",", selects));
                }
                else
                {
                    sb.Append("&$select=" + string.Join(",", selects));
                }

                if (_usedRelation == null)
                {
                    if (query.Contains("{filter}"))
                    {
                        if (!string.IsNullOrEmpty(_whereFilterAdvanced))
                        {
                            sb.Replace("{filter}", "," + _whereFilterAdvanced);
                        }
                        else
                        {
                            sb.Replace("{filter}", string.Empty);
                        }
                    }
                    else if (!string.IsNullOrEmpty(_whereFilterAdvanced))
                    {
                        sb.Append("&$filter=" + _whereFilterAdvanced);
                    }

                    if (query.Contains("{orderby}"))
                    {
                        if (!string.IsNullOrEmpty(_sortOrderDescription))
                        {
                            sb.Replace("{orderby}", "," + _sortOrderDescription);
                        }
                        else
                        {
                            sb.Replace("{orderby}", string.Empty);
                        }
                    }
                    else if (!string.IsNullOrEmpty(_sortOrderDescription))
                    {
                        sb.Append("&$orderby=" + _sortOrderDescription);
                    }
                }
                else
                {
                    // With a relation set, this table's filter and sort are not applied to a query
                    // below version 4; only this warning is logged.
                    Logger.Warn(LogCategory.DataProvider, "sorting and filter is not supported for expanded data if it's a collection");
                }
            }
            else
            {
                // Version 4 nests this table's options inside the expand of the navigation
                // property, e.g. "&$expand=Lines($select=Qty;$orderby=Qty desc)". A parent query
                // that already has $expand gets the navigation appended after a comma.
                if (query.Contains("$expand"))
                {
                    sb.Append(",");
                }
                else
                {
                    sb.Append("&$expand=");
                }

                sb.Append((_provider.LegacyMode ? _usedRelation.ChildTableName : _usedRelation.ChildColumnName) + "(");
                string inner = string.Empty;

                if (!string.IsNullOrEmpty(_selectIdentifiers))
                {
                    inner += ";$select=" + _selectIdentifiers;
                }

                // As in the other builders, no $filter is sent for a singleton table.
                if (!_provider.IsSingleton(TableName) && !string.IsNullOrEmpty(_whereFilterAdvanced))
                {
                    inner += ";$filter=" + _whereFilterAdvanced;
                }

                if (!string.IsNullOrEmpty(_sortOrderDescription))
                {
                    inner += ";$orderby=" + _sortOrderDescription;
                }

                if (!string.IsNullOrEmpty(_toExpand))
                {
                    inner += ";$expand=" + _toExpand;
                }

                // remove separator on start
                sb.Append(inner.TrimStart(';'));
                sb.Append(")");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Produces the $format option: "$format=application/json;odata=fullmetadata" or
        /// "=nometadata" below version 4, and "odata.metadata=full" or "none" from version 4. Full
        /// metadata is requested when stream columns exist, because FillStreamColumns needs the
        /// media link annotations.
        /// </summary>
        private string GetQueryFormat(bool getFullMetadata)
        {
            string metadata;

            if (_provider.OdataVersion < 4)
            {
                metadata = getFullMetadata ? "=fullmetadata" : "=nometadata";
            }
            else
            {
                metadata = getFullMetadata ? ".metadata=full" : ".metadata=none";
            }

            return "$format=application/json;odata" + metadata;
        }

        /// <summary>
        /// Builds a full URL from the provider URL, _tablePath and the stored options, in the order
        /// $format, $filter (not for singletons), $select, $orderby, $expand, $top=1, $apply. The
        /// marker flags append {filter}, {select}, {orderby} and {expand} right after the matching
        /// option, and only when that option is written. For path Customers, select "Id,Name" and
        /// first-record mode on version 4, the provider URL is followed by
        /// "Customers?$format=application/json;odata.metadata=none&amp;$select=Id,Name&amp;$top=1".
        /// </summary>
        public string BuildQueryString(bool getFullMetadata, bool selectPrimaryKeysOnly, bool getOnlyFirstRecord, bool addSelectExpandFormatForV3, bool addOrderByFilterTokens)
        {
            StringBuilder query = new StringBuilder(_provider.Url);

            query.Append(_tablePath);
            query.Append("?" + GetQueryFormat(getFullMetadata));

            if (!_provider.IsSingleton(TableName) && !string.IsNullOrEmpty(_whereFilterAdvanced))
            {
                query.Append("&$filter=" + _whereFilterAdvanced);
                if (addOrderByFilterTokens)
                {
                    query.Append("{filter}");
                }
            }

            // Primary-key-only mode is used when this table is the parent in a relational
            // prefetch.
            if (selectPrimaryKeysOnly)
            {
                query.Append("&$select=");
                query.Append(_typeDescription.PrimaryKey.Replace('\t', ','));
                if (addSelectExpandFormatForV3)
                {
                    query.Append("{select}");
                }
            }
            else if (!string.IsNullOrEmpty(_selectIdentifiers))
            {
                query.Append("&$select=" + _selectIdentifiers);
            }

            if (!string.IsNullOrEmpty(_sortOrderDescription))
            {
                query.Append("&$orderby=" + _sortOrderDescription);
                if (addOrderByFilterTokens)
                {
                    query.Append("{orderby}");
                }
            }

            if (!string.IsNullOrEmpty(_toExpand))
            {
                query.Append("&$expand=" + _toExpand);
                if (addSelectExpandFormatForV3)
                {
                    query.Append("{expand}");
                }
            }

            if (getOnlyFirstRecord && !_provider.IsSingleton(TableName))
            {
                query.Append("&$top=1");
            }

            // Distinct mode groups by every used identifier, e.g.
            // "&$apply=groupby((Country,City))". It needs _usedIdentifiers to be set, and it is
            // left out once NoApply is in the provider options.
            if (_queryIsDistinct && !_provider.Options.Contains(ODataOptions.NoApply))
            {
                query.Append(string.Format("&$apply=groupby(({0}))", string.Join(",", _usedIdentifiers.ToArray())));
            }

            return query.ToString();
        }

        /// <summary>
        /// Flattens one JSON entity into dotted column values, adds downloaded stream contents,
        /// appends the row and counts it.
        /// </summary>
        private void AddRow(Dictionary<string, string> columns, JsonData jData, List<string> streamColumns, List<ITableRow> rows)
        {
            var values = new Dictionary<string, object>();
            FillValuesR(columns, values, jData, string.Empty);

            FillStreamColumns(values, streamColumns, jData);

            rows.Add(new ODataTableRow(TableName, _provider, values, columns));
            Count++;
        }

        private void FillStreamColumns(Dictionary<string, object> values, List<string> streamColumns, JsonData jsData)
        {
            if (streamColumns == null)
            {
                return;
            }

            for (int i = 0; i < streamColumns.Count; i++)
            {
                // we need to start each item on base level
                JsonData item = jsData;

                var columnParts = streamColumns[i];
                var prefixes = columnParts.Split('.');
                string prefix = null;
                if (prefixes.Length > 1)
                {
                    bool found = true;
                    // first group is the relationship as a property
                    for (int j = 0; j < prefixes.Length - 1; j++)
                    {
                        prefix = prefixes[j];
                        columnParts = prefixes[j + 1];
                        if (item.ContainsKey(prefix))
                        {
                            item = item[prefix];
                        }
                        else
                        {
                            values.Add(streamColumns[i], null);
                            found = false;
                            break;
                        }
                    }

                    if (!found)
                    {
                        continue;
                    }
                }

                // prefix holds the last walked part here and is passed to GetTypeDescription as a
                // type name; without dots the table's own description is used.
                var streamColumnName = _provider.GetTypeDescription(prefix ?? TableName);

                if (streamColumnName != null && streamColumnName.HasStreamColumnName == columnParts)
                {
                    columnParts = _provider.OdataVersion < 4 ? string.Empty : "@";
                }
                else
                {
                    columnParts += "@";
                }

                string streamColumnUrl = null;

                if (item.ContainsKey(columnParts + "odata.mediaReadLink"))
                {
                    streamColumnUrl = item[columnParts + "odata.mediaReadLink"].ToString();
                }
                else if (item.ContainsKey(columnParts + "odata.mediaEditLink"))
                {
                    streamColumnUrl = item[columnParts + "odata.mediaEditLink"].ToString();
                }
                else
                {
                    // Without either link the column gets no value at all for this row.
                    Logger.Warn(LogCategory.DataProvider, "FillStreamColumns: mediaEditLink or mediaReadLink are required in order to query the Stream column content. Column name: " + columnParts);
                    continue;
                }

                // Links that do not start with the provider URL, compared case-insensitively, are
                // prefixed with it.
                if (!streamColumnUrl.ToUpperInvariant().StartsWith(_provider.Url.ToUpperInvariant()))
                {
                    streamColumnUrl = _provider.Url + streamColumnUrl;
                }
                {
                    {
                        // One request is made per stream column per row; the body is copied in
                        // 32768-byte chunks into memory and stored as a byte array.
                        using (Stream rs = _webClient.OpenRead(streamColumnUrl))
                        using (MemoryStream rsData = new MemoryStream())
                        {
                            byte[] buffer = new byte[32768];
                            int read;
                            while ((read = rs.Read(buffer, 0, buffer.Length)) > 0)
                            {
                                rsData.Write(buffer, 0, read);
                            }

                            values.Add(streamColumns[i], rsData.ToArray());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the names of columns typed "Edm.Stream", or null when there are none; GetRows
        /// passes that null through to mean that no full metadata and no downloads are needed.
        /// </summary>
        private List<string> GetStreamColumns(Dictionary<string, string> columns)
        {
            List<string> streamColumns = null;
            if (columns.ContainsValue("Edm.Stream"))
            {
                streamColumns = new List<string>();
                foreach (var column in columns)
                {
                    if (column.Value == "Edm.Stream")
                    {
                        streamColumns.Add(column.Key);
                    }
                }
            }

            return streamColumns;
        }

        /// <summary>
        /// Recursively flattens a JSON object into values keyed by dotted path, keeping only keys
        /// found in columns. A nested object that is not itself a column is descended into: with
        /// column "Address.City", {"Address":{"City":"X"}} is stored as "Address.City" = "X" after
        /// conversion to the column's type. Keys not listed as columns, annotations included, are
        /// skipped.
        /// </summary>
        private void FillValuesR(Dictionary<string, string> columns, Dictionary<string, object> values, JsonData jsObject, string prefix)
        {
            if (!string.IsNullOrEmpty(prefix))
            {
                prefix += ".";
            }

            foreach (string key in ((System.Collections.IDictionary)jsObject).Keys)
            {
                JsonData data = jsObject[key];
                var newPrefix = prefix + key;

                // Handling of ComplexTypes (format 'prefix1.prefix2.[...].itemname' as the server won't know our custom identifiers
                if (data != null && data.IsObject && !columns.ContainsKey(newPrefix))
                {
                    FillValuesR(columns, values, data, newPrefix);
                    continue;
                }

                if (!columns.ContainsKey(newPrefix))
                {
                    continue;
                }

                // plain array - normal (Primitive Type) collections & navigation properties
                object value = null;
                if (data != null)
                {
                    // JSON null, and JSON types not listed below, store null.
                    switch (data.GetJsonType())
                    {
                        default:
                            break;

                        // An object reaches this case only when its own path is a column; it is
                        // stored as JSON text passed through the bracket-stripping regex.
                        case JsonType.Object:
                            // complex and entry handling for Odata v2 and v3
                            value = _jsonComplexDataExtractor.Replace(data.ToJson(), "$1");
                            break;

                        case JsonType.Array:
                            // Arrays of objects with more than one property are stored as JSON
                            // text without the outer "[{" and "}]". Other arrays are converted to
                            // strings and joined with commas, so ["a","b"] becomes "a,b".
                            if (data.Count > 0 && data[0].IsObject && data[0].Count > 1)
                            {
                                // complex and entry handling for Odata v4
                                value = _jsonComplexDataExtractor.Replace(data.ToJson(), "$1");
                                break;
                            }

                            value = ODataHelpers.ConvertType(data, typeof(string[]));
                            value = string.Join(",", value as string[]);
                            break;

                        case JsonType.String:
                            // Strings are converted to the CLR type that ODataHelpers maps from
                            // the column's EDM type name.
                            Type columnDataType = ODataHelpers.GetClrDataType(columns[newPrefix]);
                            value = ODataHelpers.ConvertType(data.ToString(), columnDataType);
                            break;

                        case JsonType.Int:
                            value = (int)data;
                            break;

                        case JsonType.Long:
                            value = (long)data;
                            break;

                        case JsonType.Double:
                            value = (double)data;
                            break;

                        case JsonType.Boolean:
                            value = (bool)data;
                            break;
                    }
                }

                // Dictionary.Add throws if the same dotted key is produced twice for one entity.
                values.Add(newPrefix, value);
            }
        }

        /// <summary>
        /// Offers each schema column twice, e.g. "Id ASC" and "Id DESC", in the upper-case form
        /// that ApplySort later converts. Reading it goes through SchemaRow, which may fetch a
        /// first record and clear the relation path.
        /// </summary>
        public ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                var list = new List<string>();
                foreach (ODataTableColumn column in SchemaRow.Columns)
                {
                    list.Add(column.ColumnName + " ASC");
                    list.Add(column.ColumnName + " DESC");
                }

                return list.AsReadOnly();
            }
        }

        /// <summary>
        /// Stores the filter text as given. The relational cache is cleared only when the text
        /// changes, since its rows were fetched under the previous $filter; CacheChecksum still
        /// needs ResetCacheChecksum to pick up the new text.
        /// </summary>
        public void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            if (_whereFilterAdvanced != filter)
            {
                _provider.RelationalCache.Clear();
                _whereFilterAdvanced = filter;
            }
        }

        /// <summary>
        /// Translates one node of the engine's expression tree into OData $filter text. Arguments
        /// arrive already translated, so the results nest; returning null marks a node as not
        /// translatable here.
        /// </summary>
        public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            switch (part)
            {
                case LlExpressionPart.Boolean:
                    {
                        // convert built-in TRUE/FALSE to lower case (as that is what OData uses)
                        return arguments[0].ToString().ToLowerInvariant();
                    }

                case LlExpressionPart.Text:
                    {
                        // stringify (if it isn't a number, the IF formula will return it, we need the quotation here)
                        if (arguments[0] == null)
                        {
                            return "null";
                        }
                        // Null becomes the literal null, and empty text becomes ''. GUID text is
                        // left bare from version 4 and wrapped as guid'...' below it; other text
                        // is quoted with embedded quotes doubled, so it's becomes 'it''s'.
                        if (string.IsNullOrEmpty((string)arguments[0]))
                        {
                            return "''";
                        }
                        else
                        {
                            if (ODataHelpers.IsGuid((string)arguments[0]))
                            {
                                if (_provider.OdataVersion >= 4)
                                {
                                    // AFAIK, OData4 accepts Guids with and without quotes...
                                    return string.Format("{0}", arguments[0]);
                                }
                                else
                                {
                                    return string.Format("guid'{0}'", arguments[0]);
                                }
                            }
                        }

                        return string.Format("'{0}'", arguments[0].ToString().Replace("'", "''"));
                    }

                case LlExpressionPart.Number:
                    {
                        // Numbers use the invariant culture, so 1.5 is written with a dot whatever
                        // the current culture.
                        return (arguments[0] as IConvertible).ToString(CultureInfo.InvariantCulture);
                    }

                // convert date to OData DateTime syntax
                case LlExpressionPart.Date:
                    {
                        if (arguments[0] == null)
                        {
                            return "null";
                        }
                        // The argument's text is parsed with the current culture and written in
                        // sortable form yyyy-MM-ddTHH:mm:ss: below version 4 as datetime'...', and
                        // from version 4 with a Z suffix and no time-zone conversion.
                        if (_provider.OdataVersion < 4)
                        {
                            const string castToODateTime = "datetime'{0}'";
                            var odata3Date = DateTime.Parse(arguments[0].ToString());
                            return string.Format(castToODateTime, odata3Date.ToString("s"));
                        }
                        else
                        {
                            const string castToODateTime = "{0}Z";
                            var odata4Date = DateTime.Parse(arguments[0].ToString());
                            return string.Format(castToODateTime, odata4Date.ToString("s"));
                        }
                    }

                case LlExpressionPart.UnaryOperatorSign:
                    {
                        // The sign is wrapped in two sets of parentheses so it binds to the whole
                        // operand.
                        return string.Format("(-({0}))", arguments[0]);
                    }

                case LlExpressionPart.UnaryOperatorNegation:
                    {
                        // reassandle something like (A is null) to (A is not null)
                        // and (A is not null) to (A is null)
                        Match match;

                        match = Regex.Match(arguments[0].ToString(), @"^\((.+) eq null\)$");
                        if (match.Success)
                        {
                            return string.Format("({0} ne null)", match.Groups[1]);
                        }

                        match = Regex.Match(arguments[0].ToString(), @"^\((.+) ne null\)$");
                        if (match.Success)
                        {
                            return string.Format("({0} eq null)", match.Groups[1]);
                        }
                        // Anything other than a null test is negated by comparing it with false.
                        return string.Format("({0} eq false)", arguments[0]);
                    }

                case LlExpressionPart.UnaryOperatorTrue:
                    {
                        return string.Format("({0} eq true)", arguments[0]);
                    }

                case LlExpressionPart.UnaryOperatorTrueAsArgument:
                    {
                        return string.Format("{0}", arguments[0]);
                    }


                case LlExpressionPart.UnaryOperatorFalseAsArgument:
                    {
                        return string.Format("({0} eq false)", arguments[0]);
                    }

                case LlExpressionPart.BinaryOperatorAdd:
                    {
                        return string.Format("({0} add {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.BinaryOperatorSubtract:
                    {
                        return string.Format("({0} sub {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.BinaryOperatorMultiply:
                    {
                        return string.Format("({0} mul {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.BinaryOperatorDivide:
                    {
                        return string.Format("({0} div {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.BinaryOperatorModulo:
                    {
                        return string.Format("({0} mod {1})", arguments[0], arguments[1]);
                    }


                // OData has no xor, so it is expanded to (A or B) and not(A and B).
                case LlExpressionPart.RelationXor:
                    {
                        return string.Format("(({0} or {1}) and not({0} and {1}))", arguments[0], arguments[1]);
                    }

                case LlExpressionPart.RelationOr:
                    {
                        return string.Format("({0} or {1})", arguments[0], arguments[1]);
                    }

                case LlExpressionPart.RelationAnd:
                    {
                        return string.Format("({0} and {1})", arguments[0], arguments[1]);
                    }

                case LlExpressionPart.RelationEqual:
                    {
                        // A multi-value argument carries a comma-separated list of already
                        // formatted values. Each becomes an eq test joined by or, e.g. "'r','g'"
                        // on Color gives ((Color eq 'r') or (Color eq 'g')); an empty list gives
                        // true.
                        if (!name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        {
                            return string.Format("({0} eq {1})", arguments[0], arguments[1]);
                        }

                        if (string.IsNullOrEmpty((string)arguments[1]))
                        {
                            return "true";
                        }
                        var choice = arguments[1].ToString().Split(',');
                        StringBuilder sbEqual = new StringBuilder();
                        foreach (var item in choice)
                        {
                            if (sbEqual.Length == 0)
                            {
                                sbEqual.AppendFormat("(({0} eq {1})", arguments[0], item);
                            }
                            else
                            {
                                sbEqual.AppendFormat(" or ({0} eq {1})", arguments[0], item);
                            }
                        }

                        sbEqual.Append(")");
                        return sbEqual.ToString();
                    }

                case LlExpressionPart.RelationNotEqual:
                    {
                        if (!name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        {
                            return string.Format("({0} ne {1})", arguments[0], arguments[1]);
                        }

                        // For not-equal an empty list gives false, and an empty first item is
                        // compared as ''. The tests are joined by and without outer parentheses,
                        // e.g. (Color ne 'r') and (Color ne 'g').
                        if (string.IsNullOrEmpty((string)arguments[1]))
                        {
                            return "false";
                        }
                        var nonChoice = arguments[1].ToString().Split(',');
                        StringBuilder sbNotEqual = new StringBuilder();
                        if (string.IsNullOrEmpty(nonChoice[0]))
                        {
                            nonChoice[0] = "''";
                        }

                        foreach (var item in nonChoice)
                        {
                            if (sbNotEqual.Length == 0)
                            {
                                sbNotEqual.AppendFormat("({0} ne {1})", arguments[0], item);
                            }
                            else
                            {
                                sbNotEqual.AppendFormat(" and ({0} ne {1})", arguments[0], item);
                            }
                        }

                        return sbNotEqual.ToString();
                    }

                case LlExpressionPart.RelationGreaterThan:
                    {
                        return string.Format("({0} gt {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.RelationGreaterThanOrEqual:
                    {
                        return string.Format("({0} ge {1})", arguments[0], arguments[1]);
                    }

                case LlExpressionPart.RelationLessThan:
                    {
                        return string.Format("({0} lt {1})", arguments[0], arguments[1]);
                    }


                case LlExpressionPart.RelationLessThanOrEqual:
                    {
                        return string.Format("({0} le {1})", arguments[0], arguments[1]);
                    }

                case LlExpressionPart.Function:
                    {
                        // Function names are compared in upper case; unknown names return null.
                        string funcName = name.ToString().ToUpperInvariant();
                        switch (funcName)
                        {
                            default:
                                return null;

                            case "":
                                {
                                    // no translation needed (we're enclosed in parenthesis)...
                                    return arguments[0];
                                }

                            case "UPPER$":
                                {
                                    // translate to OData upper
                                    return string.Format("(toupper({0}))", arguments[0]);
                                }


                            case "LOWER$":
                                {
                                    // translate to OData lower
                                    return string.Format("(tolower({0}))", arguments[0]);
                                }


                            // LEFT$(s, n) starts at index 0 and takes n characters.
                            case "LEFT$":
                                {
                                    // translate to OData substring(string, start)
                                    return string.Format("(substring({0},0,{1}))", arguments[0], arguments[1]);
                                }


                            case "MID$":
                                {
                                    // A negative start returns null. With three arguments the
                                    // count is passed on; otherwise the rest of the string is
                                    // taken.
                                    long start = Convert.ToInt64(arguments[1]);

                                    // translate to OData substring(string, start, count)
                                    if (start < 0)
                                    {
                                        return null;
                                    }
                                    if (argumentCount == 3)
                                    {
                                        return string.Format("substring({0},{1},{2})", arguments[0], start, arguments[2]);
                                    }
                                    else
                                    {
                                        return string.Format("substring({0},{1})", arguments[0], start);
                                    }
                                }


                            case "ISNULL":
                                {
                                    return string.Format("({0} eq null)", arguments[0]);
                                }


                            case "LEN":
                                {
                                    // translate to OData length
                                    return string.Format("length({0})", arguments[0]);
                                }


                            case "EMPTY":
                                {
                                    // EMPTY is translated only with exactly one argument.
                                    if (argumentCount != 1)
                                    {
                                        return null;
                                    }

                                    // translate to (length(string) eq 0)
                                    return string.Format("(length({0}) eq 0)", arguments[0]);
                                }


                            case "CONTAINS":
                                {
                                    // translate to OData indexof retrun >= 0
                                    return string.Format("(indexof({0},{1}) ge 0)", arguments[0], arguments[1]);
                                }


                            case "ATRIM$":
                                {
                                    // translate to OData trim
                                    return string.Format("(trim({0}))", arguments[0]);
                                }


                            case "CEIL":
                                {
                                    // translate to OData ceiling
                                    return string.Format("ceiling({0})", arguments[0]);
                                }


                            case "FLOOR":
                                {
                                    // translate to OData floor
                                    return string.Format("floor({0})", arguments[0]);
                                }


                            case "YEAR":
                                {
                                    // translate to OData year
                                    return string.Format("(year({0}))", arguments[0]);
                                }


                            case "MONTH":
                                {
                                    // translate to OData month
                                    return string.Format("(month({0}))", arguments[0]);
                                }


                            case "DAY":
                                {
                                    // translate to OData day
                                    return string.Format("(day({0}))", arguments[0]);
                                }


                            case "HOUR":
                                {
                                    // translate to OData hour
                                    return string.Format("(hour({0}))", arguments[0]);
                                }


                            case "MINUTE":
                                {
                                    // translate to OData minute
                                    return string.Format("(minute({0}))", arguments[0]);
                                }


                            case "SECOND":
                                {
                                    // translate to OData second
                                    return string.Format("(second({0}))", arguments[0]);
                                }


                            case "STARTSWITH":
                                {
                                    // translate to OData starts with
                                    return string.Format("startswith({0}, {1})", arguments[0], arguments[1]);
                                }


                            case "ENDSWITH":
                                {
                                    // translate to OData ends with
                                    return string.Format("endswith({0}, {1})", arguments[0], arguments[1]);
                                }


                            // Both range functions become an inclusive range test on their first
                            // argument, e.g. ((x ge 1) and (x le 9)).
                            case "DATEINRANGE":
                            case "NUMINRANGE":
                                {
                                    // translate to DateInRange/NumInRange(x, y, z) => x >= y and x <= z
                                    return string.Format("(({0} ge {1}) and ({0} le {2}))", arguments[0], arguments[1], arguments[2]);
                                }
                        }
                    }

                case LlExpressionPart.Field:
                    {
                        // Only fields of this table without '@' are translated: on table
                        // Customers, "Customers.Address.City" becomes Address/City, and fields of
                        // other tables return null.
                        if (arguments[0] == null)
                        {
                            return null;
                        }
                        var field = arguments[0].ToString();
                        if (!field.StartsWith(TableName + ".") || field.Contains("@"))
                        {
                            return null;
                        }

                        return field.Substring(TableName.Length + 1).Replace('.', '/');
                    }
            }

            // let the report engine compute sort and filter itself...
            return null;
        }

        /// <summary>
        /// Only QueryIsDistinct is handled, and its value must be a bool for the cast; other
        /// options return false.
        /// </summary>
        public bool SetOption(TableOption option, object value)
        {
            if (option == TableOption.QueryIsDistinct)
            {
                _queryIsDistinct = (bool)value;
                return true;
            }

            return false;
        }

        /// <summary>
        /// No option is reported back.
        /// </summary>
        public bool GetOption(TableOption option, ref object value)
        {
            return false;
        }

        #region IDisposable Support
        /// <summary>
        /// Disposes the web client on the first call only; later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    _webClient.Dispose();
                }

                disposedValue = true;
            }
        }

        // This code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            // Do not change this code. Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
