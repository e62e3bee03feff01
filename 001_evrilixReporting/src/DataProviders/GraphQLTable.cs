/*
 * Exposes one GraphQL schema object type as a report table and wraps its JSON results as rows. A
 * table gets its rows in one of three ways: by running its own query when IsQuery is set, by a
 * drill-down walk through a query result the provider caches and shares across tables, or, when
 * constructed with content, from a nested JSON value that a parent row's GetChildTable hands over.
 * On query tables, SetUsedRelations must run before Rows, because it builds the selection set from
 * the provider's used identifiers and stores the relations that GetRows reads. ApplySort and
 * ApplyFilter only store state, which GetRows applies after fetching. GraphQLRow turns one JSON
 * object into columns, or, given no content, builds design-time columns with default values from
 * the schema fields.
 */
using System;
using System.Linq;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq.Expressions;
using System.Reflection;

namespace evrilix.Reporting.DataProviders
{
    [TableSetUsedIdentifierDelayedMode]
    [SchemaRowUsageMode(SchemaRowUsageMode.Design | SchemaRowUsageMode.Print)]
    [DebuggerDisplay("TableName: {TableName}; Count: {Count}")]
    internal class GraphQLTable : ITable, ICanHandleUsedRelations
    {
        /// <summary>
        /// Tab-split sort entries, each a column name optionally followed by " DESC"; null means
        /// unsorted.
        /// </summary>
        private string[] _sortOrderDescription;
        /// <summary>
        /// Selection set text such as "{name,orders{total}}" that GetRows appends after the query
        /// name and arguments; only query tables set it.
        /// </summary>
        private string _selectIdentifiers;
        /// <summary>
        /// Relations passed to SetUsedRelations; GetRows searches them to find the query table and
        /// the relation this table is the child of.
        /// </summary>
        private ReadOnlyCollection<string> _usedRelations;

        private readonly GraphQLDataProvider _provider;

        // key = field name
        private readonly Dictionary<string, JsonData> _fields;

        // single row table ("root" table)
        private readonly JsonData _content;

        #region Caching Fields

        /// <summary>
        /// Drill-down filter as "column=value"; GetRows matches it by comparing
        /// element[column].ToString() with value.
        /// </summary>
        private string _drillDownFilter;
        private string _primaryKey;
        private Dictionary<string, JsonData> _foreignKeys;
        private Dictionary<string, JsonData> _nestedTables;

        #endregion

        public string PrimaryKey
        {
            get
            {
                // A null result is not cached, so a type without fields repeats the search on
                // every call.
                if (_primaryKey == null)
                {
                    JsonData pk = null;

                    // try "id"
                    foreach (JsonData field in Object["fields"])
                    {
                        // Only these three exact spellings count as an id field.
                        if (field["name"].ToString().Equals("id") || field["name"].ToString().Equals("Id") || field["name"].ToString().Equals("ID"))
                        {
                            pk = field;
                            break;
                        }
                    }

                    // try "ID" type
                    if (pk == null)
                    {
                        pk = ((IEnumerable)Object["fields"]).OfType<JsonData>().FirstOrDefault(f => GraphQLHelper.GetFinalType(f["type"])["name"].ToString() == "ID");
                    }

                    // take first field of object type
                    if (pk == null && Object["fields"].Count > 0)
                    {
                        pk = Object["fields"][0];
                    }

                    // Stays null only when the type has no fields at all.
                    _primaryKey = pk?["name"].ToString();
                }

                return _primaryKey;
            }
        }

        public bool SupportsCount { get; } = true;
        public bool SupportsSorting { get; } = true;
        public bool SupportsAdvancedSorting { get; } = true;
        public bool SupportsFiltering { get; } = true;

        public string TableName { get; private set; }

        public bool IsQuery { get; set; }

        public string ObjectName { get; set; }

        public string QueryName { get; set; }

        public GraphQLQuery Query
        {
            get
            {
                if (_provider.Queries.ContainsKey(QueryName))
                    return _provider.Queries[QueryName];
                return null;
            }
        }

        #region Constructors

        /// <summary>
        /// Field name to type text from ExtractFieldType, filled in while schema rows are built and
        /// shared by every row of this table.
        /// </summary>
        internal Dictionary<string, string> _fieldTypes = new Dictionary<string, string>();

        public GraphQLTable(string tableName, GraphQLDataProvider provider, JsonData data, bool isQuery, string objectName = null, string queryName = null)
        {
            _provider = provider;

            TableName = tableName;
            Object = data;
            IsQuery = isQuery;
            ObjectName = objectName ?? tableName;
            QueryName = queryName;

            _fields = new Dictionary<string, JsonData>();
            foreach (JsonData field in data["fields"])
            {
                // A repeated field name keeps the last entry.
                _fields[field["name"].ToString()] = field;
            }

            // Nothing in this class sets Count again, so it stays -2.
            Count = -2; // unknown number of records

            Logger.Debug(LogCategory.DataProvider, "TableName: {0}", TableName);
        }

        public GraphQLTable(string tableName, GraphQLDataProvider provider, JsonData data, bool isQuery, JsonData content)
            : this(tableName, provider, data, isQuery)
        {
            // With content set, GetRows uses it directly and sends no request.
            _content = content;
        }

        #endregion Constructors

        // __schema > types[] > jsonData { name, kind, description, fields[] } for object tables;
        //                           or { name, kind, description, enumValues[] } for enums
        public JsonData Object { get; }

        public Dictionary<string, JsonData> ForeignKeys
        {
            get
            {
                if (_foreignKeys == null)
                {
                    // Fields whose final type is an object; GenerateFieldSelector leaves them out
                    // as bare fields, and data rows type them as "Object".
                    _foreignKeys = ((IEnumerable)Object["fields"]).OfType<JsonData>().Where(f => GraphQLHelper.GetFinalType(f["type"])["kind"].ToString() == "OBJECT")
                        .ToDictionary(f => f["name"].ToString(), f => f);
                }
                return _foreignKeys;
            }
        }

        public Dictionary<string, JsonData> NestedTables
        {
            get
            {
                if (_nestedTables == null)
                {
                    // Fields holding lists of objects, keyed by field name and computed once.
                    _nestedTables = ((IEnumerable)Object["fields"]).OfType<JsonData>().Where(f => GraphQLHelper.IsListOfObject(f["type"], false))
                        .ToDictionary(f => f["name"].ToString(), f => f);
                }
                return _nestedTables;
            }
        }

        public ITableRow SchemaRow
        {
            get
            {
                GraphQLRow sr;
                var arg = TableName + "|" + "*";
                // Key is the table name plus "|*", for example "Customer|*"; on a miss a new
                // schema row is built on every call, and nothing here adds it to the cache.
                if (_provider.SchemaRowCache.TryGetValue(arg, out ITableRow dr))
                    return dr;
                else
                    sr = new GraphQLRow(this, _provider, null);

                return sr;
            }
        }

        public int Count { get; private set; }

        private ILlLogger Logger => _provider.Logger;

        #region ApplySort / ApplyFilter

        public void ApplySort(string sortDescription)
        {
            Logger.Debug(LogCategory.DataProvider, "ApplySort in: {0}", sortDescription);

            // For example "name\tdate DESC" becomes ["name", "date DESC"].
            if (string.IsNullOrEmpty(sortDescription))
                _sortOrderDescription = null;
            else
                _sortOrderDescription = sortDescription.Split('\t');

            Logger.Debug(LogCategory.DataProvider, "ApplySort out: {0}", _sortOrderDescription);
        }

        public void ApplyFilter(string filter)
        {
            Logger.Debug(LogCategory.DataProvider, "ApplyFilter in: {0}", filter);

            // Only stored; GetRows applies it the next time rows are read.
            _drillDownFilter = filter;
        }

        public void SetUsedRelations(ReadOnlyCollection<string> relations)
        {
            // only create query if we are a queryTable
            if (IsQuery)
                _selectIdentifiers = GenerateFieldSelector(_provider._usedIdentifiers, TableName, relations);

            // Stored for every table, not only query tables, because drill-down tables also read
            // it in GetRows.
            _usedRelations = relations;

            Logger.Debug(LogCategory.DataProvider, "SetUsedIdentifiers: {0}", _selectIdentifiers);
        }

        public bool SupportedAs1To1Relation(string relationName)
        {
            return _provider._relations[relationName].Supports1To1Relation;
        }

        /// <summary>
        /// Builds the selection set recursively. Example for table Customer with identifiers
        /// "Customer.name", "Order.total" and "Order.date", where a used relation has child Order
        /// and collection column "orders": sb becomes "{name,", both Order fields group under
        /// "orders" as "total,date", and the result is "{name,orders{total,date}}".
        /// </summary>
        private string GenerateFieldSelector(IEnumerable<string> identifiers, string tableName, ReadOnlyCollection<string> relations)
        {
            var sb = new StringBuilder("{");

            // For consolidate fields from relations
            var consolidate = new Dictionary<string, List<string>>();
            // Nested-table identifiers grouped by the segment after the first '@'.
            var nested = new Dictionary<string, List<string>>();

            foreach (string id in identifiers)
            {
                // Check the id consistency
                var idPath = id.Split(new char[] { '.' }, 2);
                string idtable = null;
                string idWithoutTable;

                // The identifier is split at the first '.' only, so "Order.a.b" gives table
                // "Order" and field "a.b".
                if (idPath.Length > 1)
                {
                    idtable = idPath[0];
                    idWithoutTable = idPath[1];
                }
                else
                {
                    idWithoutTable = idPath[0];
                }

                // Case nested table
                if (idWithoutTable.Contains("@"))
                {
                    var nestedName = idWithoutTable.Split(new char[] { '@', '.' })[1];
                    if (!nested.ContainsKey(nestedName))
                    {
                        nested.Add(nestedName, new List<string>());
                    }
                    nested[nestedName].Add(idWithoutTable);
                }
                else if (idtable == null || idtable == tableName)
                {
                    // Object-typed fields are skipped because a bare name cannot select them.
                    if (!_provider._tables[tableName].ForeignKeys.ContainsKey(idWithoutTable))
                        sb.Append(idWithoutTable);
                }
                else if (_provider._tables[idtable]._fields.ContainsKey(idWithoutTable)
                && GraphQLHelper.GetFinalType(_provider._tables[idtable]._fields[idWithoutTable]["type"])["kind"].ToString() != "OBJECT"
                && relations.Any(rel => rel != null && _provider._relations.ContainsKey(rel) && _provider._relations[rel].ChildTableName == idtable))
                {
                    // Each used relation that ends in idtable gets the field under its parent
                    // collection column; Value[0] holds the child table and Value[1] the growing
                    // comma-joined field list.
                    foreach (var rel in ((IDataProvider)_provider).Relations.Where(rel => relations.Contains(rel.RelationName) && rel.ChildTableName == idtable))
                    {
                        if (consolidate.ContainsKey(((GraphQLTableRelation)rel).ParentCollectionColumnName))
                        {
                            consolidate[((GraphQLTableRelation)rel).ParentCollectionColumnName][1] += "," + idWithoutTable;
                        }
                        else
                        {
                            consolidate[((GraphQLTableRelation)rel).ParentCollectionColumnName] = new List<string> { idtable, idWithoutTable };
                        }
                    }
                }

                // Adds a separator only after text was appended, so skipped identifiers leave no
                // doubled commas.
                if (sb.ToString().Last() != '{' && sb.ToString().Last() != ',')
                    sb.Append(",");
            }

            foreach (var pair in nested)
            {
                // get sub selector and-testing if it is empty
                var subSelector = GenerateFieldSelector(pair.Value.Select(c =>
                {
                    var path = c.Split(new char[] { '@' }, 2)[1];

                    if (!path.Contains("@"))
                    {
                        return pair.Key + "." + path.Split(':')[1];
                    }

                    return path;

                }), pair.Key, relations);

                // "{}" means the nested table selected nothing, so it is left out.
                if (!string.IsNullOrEmpty(subSelector) && subSelector != "{}")
                {
                    var fkName = pair.Value[0].Split('@')[0];

                    if (!_provider._tables[tableName]._fields.ContainsKey(fkName))
                    {
                        foreach (var rel in consolidate.Where(mt => _provider._tables[mt.Value[0]]._fields.ContainsKey(fkName)))
                        {
                            rel.Value[1] += "," + fkName + subSelector;
                        }
                    }
                    else
                    {
                        sb.Append(pair.Value[0].Split('@')[0]);
                        sb.Append(subSelector);
                    }
                }
            }

            // Consolidate nested table for already consolidate fields

            foreach (var nestedTable in consolidate.Where(mt => !_provider._tables[tableName]._fields.ContainsKey(mt.Key)))
            {
                // Groups whose key is not a field of this table are nested inside the groups whose
                // table owns that field.
                foreach (var rel in consolidate.Where(mt => _provider._tables[mt.Value[0]]._fields.ContainsKey(nestedTable.Key)))
                {
                    rel.Value[1] += "," + nestedTable.Key + "{" + nestedTable.Value[1] + "}";
                }
            }

            // consolidate fields
            foreach (var entry in consolidate.Where(mt => _provider._tables[tableName]._fields.ContainsKey(mt.Key)))
            {
                sb.Append(entry.Key);
                sb.Append("{");
                sb.Append(entry.Value[1]);
                sb.Append("},");
            }

            // Drops a trailing comma, if any, before closing; with no identifiers the result is
            // "{}".
            sb.Replace(",", "", sb.Length - 1, 1);
            sb.Append("}");

            return sb.ToString();
        }
        #endregion ApplySort / ApplyFilter

        public IEnumerable<ITableRow> Rows => GetRows();

        private IEnumerable<ITableRow> GetRows()
        {
            var rows = new List<GraphQLRow>();

            JsonData pass = null;

            if (_content == null)
            {
                if (!string.IsNullOrEmpty(_drillDownFilter))
                {
                    // Drill-down: the query result comes from the first used relation whose parent
                    // table is a query table.
                    var firstRel = _usedRelations.FirstOrDefault(rel => _provider._tables[_provider._relations[rel].ParentTableName].IsQuery);

                    var parentTableName = _provider._relations[firstRel].ParentTableName;

                    // The fetched result is cached on the provider, so sibling drill-down tables
                    // share one request.
                    if (_provider._cachedDrillDownContent == null)
                    {
                        GraphQLTable queryTable = _provider._tables[parentTableName];

                        // Rows yields null instead of an empty list here.
                        if (queryTable.Query == null)
                            return null;

                        var args = queryTable.Query.GenerateQueryArguments(null);

                        var query = queryTable.Query.Name + args + queryTable._selectIdentifiers;

                        JsonData json = JsonMapper.ToObject(GraphQLHelper.SendRequest(_provider, Logger, query))["data"];
                        _provider._cachedDrillDownContent = json[queryTable.Query.Name];
                    }

                    var childRelation = _usedRelations.FirstOrDefault(r => _provider._relations[r].ChildTableName == TableName);

                    // Records this table's filter under the relation it is the child of; a query
                    // table's own GetRows registers its relation with a null filter.
                    _provider._cachedDrillDownRelationsfilters[childRelation] = _drillDownFilter;

                    var content = _provider._cachedDrillDownContent;
                    var searchSets = new List<string>();

                    // Walks down the cached content one relation level at a time. A null filter
                    // means the level has no filter, so its collection column is only queued in
                    // searchSets.
                    foreach (var r in _provider._cachedDrillDownRelationsfilters.Keys)
                    {
                        var filterPath = _provider._cachedDrillDownRelationsfilters[r]?.Split('=');
                        if (filterPath != null)
                        {
                            // With nothing queued, it takes the first element matching the filter
                            // and descends into the relation's collection; with no match the
                            // content stays at the current level.
                            if (searchSets.Count == 0)
                                content = ((IEnumerable)content).OfType<JsonData>().FirstOrDefault(c => c[filterPath[0]].ToString() == filterPath[1])?[_provider._relations[r].ParentCollectionColumnName] ?? content;
                            else
                            {
                                var backup = new List<string>(searchSets);
                                foreach (var set in searchSets)
                                {
                                    // With queued levels, it picks the first element whose queued
                                    // collections lead to a match for the filter. Example with
                                    // queue [s1, s2]: choose c where some x in c[s1] has some y in
                                    // x[s2] matching, then move into c[s1], then into x[s2].
                                    content = ((IEnumerable)content).OfType<JsonData>().AsQueryable().FirstOrDefault(SearchCycle(backup, filterPath))?[set];
                                    if (content == null)
                                        break;
                                    backup.Remove(set);
                                }

                                if (content == null)
                                    break;

                                content = ((IEnumerable)content).OfType<JsonData>().FirstOrDefault(c => c[filterPath[0]].ToString() == filterPath[1])?[_provider._relations[r].ParentCollectionColumnName];
                            }
                        }
                        else
                        {
                            searchSets.Add(_provider._relations[r].ParentCollectionColumnName);
                        }
                    }

                    pass = content;
                }
                else if (IsQuery)
                {
                    // Own query: QueryName, arguments and selection set form the request, and the
                    // response's data[QueryName] holds the rows.
                    string args = _provider.Queries[QueryName].GenerateQueryArguments(null);

                    var query = QueryName + args + _selectIdentifiers;
                    JsonData json = JsonMapper.ToObject(GraphQLHelper.SendRequest(_provider, Logger, query))["data"];
                    pass = json[QueryName];

                    var r = _usedRelations.FirstOrDefault(rel => rel != null && _provider._relations[rel].ParentTableName == TableName);
                    // Resets this table's relation to an unfiltered level for later drill-down
                    // walks.
                    if (r != null)
                        _provider._cachedDrillDownRelationsfilters[r] = null;
                }
            }
            else
            {
                pass = _content;
            }

            // content could be null if rows are not found (e.g. with drill down - no parent row found)
            if (pass != null)
            {
                // An array gives one row per element and an object gives a single row; a string
                // value gives no rows.
                if (pass.IsArray)
                {
                    foreach (var c in pass)
                    {
                        rows.Add(new GraphQLRow(this, _provider, (JsonData)c));
                    }
                }
                else if (!pass.IsString)
                {
                    rows.Add(new GraphQLRow(this, _provider, pass));
                }
            }

            // Sorting happens in memory after the fetch and is lazy: the first key reads
            // _sortOrderDescription when the result is enumerated, not here.
            if (_sortOrderDescription != null)
            {
                IOrderedEnumerable<GraphQLRow> sortedEnumerator;
                if (_sortOrderDescription[0].EndsWith(" DESC"))
                {
                    // The column name is the text before the first space, so "date DESC" sorts by
                    // "date".
                    sortedEnumerator = rows.OrderByDescending(r => r[_sortOrderDescription[0].Split(' ')[0]]);
                }
                else
                {
                    sortedEnumerator = rows.OrderBy(r => r[_sortOrderDescription[0].Split(' ')[0]]);
                }

                foreach (var sortDesc in _sortOrderDescription.Skip(1))
                {
                    if (sortDesc.EndsWith(" DESC"))
                    {
                        sortedEnumerator = sortedEnumerator.ThenByDescending(r => r[sortDesc.Split(' ')[0]]);
                    }
                    else
                    {
                        sortedEnumerator = sortedEnumerator.ThenBy(r => r[sortDesc.Split(' ')[0]]);
                    }
                }

                return sortedEnumerator;
            }
            return rows;
        }

        /// <summary>
        /// Builds a predicate for Queryable.FirstOrDefault. For sets [s1, s2] and filter "col=v" it
        /// builds c =&gt; c[s1].OfType&lt;JsonData&gt;().Any(x =&gt;
        /// x[s2].OfType&lt;JsonData&gt;().Any(y =&gt; y["col"].ToString() == "v")). Each recursion
        /// removes the first set, and the empty list yields the equality test.
        /// </summary>
        private Expression<Func<JsonData, bool>> SearchCycle(List<string> searchSets, string[] filterPath)
        {
            var backup = new List<string>(searchSets);
            var LeftExpression = Expression.Parameter(typeof(JsonData), "content");
            if (backup.Count > 0)
            {
                var leftItemEx = Expression.Property(LeftExpression, "Item", Expression.Constant(backup[0]));
                MethodCallExpression callEx = Expression.Call(
                                         typeof(Enumerable).GetMethod("OfType").MakeGenericMethod(typeof(JsonData)),
                                         leftItemEx);
                backup.RemoveAt(0);
                Expression recursiveEx = SearchCycle(backup, filterPath);
                return Expression.Lambda<Func<JsonData, bool>>(
                        Expression.Call(
                            typeof(Enumerable).GetMethods(BindingFlags.Static | BindingFlags.Public).First(m => m.Name == "Any" && m.GetParameters().Length == 2).MakeGenericMethod(typeof(JsonData)),
                                    callEx,
                                    recursiveEx),
                 LeftExpression);
            }
            else
            {

                // Base case: item indexer by the filter column, ToString, then a string equality
                // with the filter value.
                var leftItemEx = Expression.Property(LeftExpression, "Item", Expression.Constant(filterPath[0]));
                var leftMi = typeof(Object).GetMethod("ToString");
                var leftStrEx = Expression.Call(leftItemEx, leftMi);
                var right = Expression.Constant(filterPath[1], typeof(string));

                return Expression.Lambda<Func<JsonData, bool>>(
                    Expression.Equal(leftStrEx, right), LeftExpression);
            }
        }

        /// <summary>
        /// Two entries per schema column, "Name ASC" and "Name DESC", in the form ApplySort splits.
        /// </summary>
        public ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                var sortdescriptions = new List<string>();
                foreach (var column in SchemaRow.Columns)
                {
                    sortdescriptions.Add(column.ColumnName + " ASC");
                    sortdescriptions.Add(column.ColumnName + " DESC");
                }

                return sortdescriptions.AsReadOnly();
            }
        }
    }

    /// <summary>
    /// One JSON object exposed as a table row; with null content it acts as the schema row with
    /// design-time defaults.
    /// </summary>
    [DebuggerDisplay("TableName: {TableName}")]
    internal class GraphQLRow : ITableRow
    {
        private readonly GraphQLDataProvider _provider;
        private readonly JsonData _content;

        #region ITableRow Implementation

        public bool SupportsGetParentRow { get; } = true;

        public string TableName { get; private set; }

        public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            // Uses the nested value under the relation's child column if this row has it,
            // otherwise this row's own content, to build the parent row.
            var content = (_content != null && _content.ContainsKey(relation.ChildColumnName)) ? _content[relation.ChildColumnName] : _content;

            return new GraphQLRow((GraphQLTable)((IDataProvider)_provider).Tables.Where(t => t.TableName == relation.ParentTableName).FirstOrDefault(),
                                   _provider,
                                   content);
        }

        public GraphQLColumn this[string columnName]
        {
            get
            {
                // Linear search by exact name; returns null when no column matches.
                foreach (GraphQLColumn c in Columns)
                {
                    if (c.ColumnName == columnName)
                        return c;
                }

                return null;
            }
        }

        public GraphQLRow(GraphQLTable table, GraphQLDataProvider provider, JsonData rowContent)
        {
            TableName = table.TableName;
            _provider = provider;

            // Null or an empty array gives a schema row; a non-empty array keeps only its first
            // element.
            if (rowContent == null || (rowContent.IsArray && rowContent.Count == 0))
            {
                _content = null;
            }
            else if (rowContent.IsArray)
            {
                _content = rowContent[0];
            }
            else
            {
                _content = rowContent;
            }

            List<ITableColumn> columns = new List<ITableColumn>();

            // SchemaRow
            if(_content == null)
            {
                // Schema row: lists and foreign keys are left out, and each remaining field gets a
                // default value.
                foreach (JsonData field in table.Object["fields"])
                {
                    // Avoid list field
                    var fieldName = field["name"].ToString();
                    if (!GraphQLHelper.IsList(field["type"]) && !table.ForeignKeys.Keys.Contains(fieldName))
                    {
                        table._fieldTypes[fieldName] = GraphQLHelper.ExtractFieldType(field);
                        var dataType = table._fieldTypes[fieldName];
                        // String columns show "Table.field" as their design-time value.
                        columns.Add(new GraphQLColumn(fieldName ?? "", dataType, GetDefaultValue(dataType, $"{TableName}.{fieldName}")));
                    }
                }
            }
            else
            {
                foreach (KeyValuePair<string, JsonData> field in _content)
                {
                    // Values that are JSON objects are skipped; null values still become columns.
                    if (field.Value == null || !field.Value.IsObject)
                    {
                        var dataType = GraphQLHelper.ExtractFieldType(field.Value);
                        object value = field.Value;
                        // Foreign-key names get type "Object" even when their value here is null
                        // or not an object.
                        var type = table.ForeignKeys.Count > 0 && table.ForeignKeys.Keys.Contains(field.Key) ? "Object" : dataType;
                        columns.Add(new GraphQLColumn(field.Key, type, value));
                    }
                }
            }

            Columns = columns.AsReadOnly();
        }

        /// <summary>
        /// Design-time placeholder by GraphQL type text: zero, false, an empty 5x5 bitmap, the
        /// given text, or null for other types.
        /// </summary>
        public static object GetDefaultValue(string dataType, string stringDefaultValue)
        {
            switch (dataType)
            {
                case "String":
                    return stringDefaultValue;
                case "Int":
                    return (short)0;
                case "Float":
                    return 0d;
                case "Boolean":
                    return false;
                case "Binary":
                    return new Bitmap(5, 5);
                default:
                    return null;
            }
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            GraphQLTable table = _provider._tables[relation.ChildTableName];
            // The child table holds this row's value under the relation's collection column, so
            // its GetRows uses that content and sends no request.
            return new GraphQLTable(table.TableName, _provider, table.Object, false, _content[((GraphQLTableRelation)relation).ParentCollectionColumnName]);
        }

        #endregion ITableRow Implementation


    }
}
