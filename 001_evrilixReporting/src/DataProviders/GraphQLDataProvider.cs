/*
 * Exposes a GraphQL endpoint as a set of reporting tables and relations, built from the schema's
 * introspection result. Metadata comes from a local file, from the Schema string, or from an
 * introspection request, in that order of preference. It is loaded lazily and only once, by
 * FillMetaData, on the first call to Tables, Relations or GetTable. FillMetaDataHelper turns each
 * OBJECT type into a table and each field of the root query type into a prefixed query table. It
 * then derives parent/child relations from the tables' ForeignKeys and NestedTables. Query
 * arguments become bound parameters the first time GetTable is asked for a query table, and the
 * used identifiers and relations passed in later are forwarded to the tables.
 */
using evrilix.Reporting.Diagnostics;
using LlParameterBinder;

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Encoding = System.Text.Encoding;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Holds shared, mutable state: the table, relation and query dictionaries, the cached
    /// drill-down data and the used identifiers. Members that read _tables directly, such as
    /// GetBaseTableList and SetUsedRelations, expect the metadata to be loaded already.
    /// </summary>
    public sealed class GraphQLDataProvider : IDataProvider, ICanHandleUsedIdentifiers, ISupportsLogger, ISupportsParameters, ICanHandleUsedRelations, ISupplyBaseTables, IDisposable
    {
        /// <summary>
        /// GraphQL standard in quotes
        /// </summary>
        private const string _graphQLStandardObjectPrefix = "__";

        /// <summary>
        /// The URL of the data source
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// The network credential to access the url
        /// </summary>
        public NetworkCredential NetworkCredential { get; private set; }

        /// <summary>
        /// The connection timeout in seconds. This defaults to 10 seconds
        /// </summary>
        public int ConnectionTimeout { get; set; }

        /// <summary>
        /// The http headers to send to the data source. This is a dictionary with the key
        /// holding the header name and the value containing the header value
        /// </summary>
        public WebHeaderCollection Headers { get; private set; } = new WebHeaderCollection();

        /// <summary>
        /// The maximum SubQuery recursion level for embedded fields.
        /// </summary>
        public int MaximumEmbeddedFieldDepth { get; set; }

        /// <summary>
        /// The prefix, which should be used to create standard query objects
        /// </summary>
        public string QueryPrefix { get; set; }

        /// <summary>
        /// Allows to set the metadata to avoid schema introspection.
        /// </summary>
        public string Schema { get; set; }

        /// <summary>
        /// Allows to define whether to show queries only or allow navigation along relations.
        /// Queries only results in a performance gain.
        /// </summary>
        public GraphQLElementType SupportedElementTypes { get; set; }

        /// <summary>
        /// When non-empty, FillMetaData reads the introspection response from this file and ignores
        /// both Schema and the network.
        /// </summary>
        readonly string _localMetadataFilePath;

        /// <summary>
        /// Filled on the first read of Tables and kept from then on, so later changes to
        /// SupportedElementTypes or to the relations do not alter it.
        /// </summary>
        IEnumerable<GraphQLTable> _visibleTables;

        /// <summary>
        /// The root query type's JSON, whose fields become the query tables; if no type matches the
        /// query root name, FillMetaDataHelper throws.
        /// </summary>
        JsonData _query;
        /// <summary>
        /// Collects every non-standard OBJECT type found in the schema, in the order the schema
        /// lists them.
        /// </summary>
        List<JsonData> _types;

        /// <summary>
        /// Set only after metadata has loaded without an exception, so a failed load is tried again
        /// on the next access.
        /// </summary>
        bool _initialized;

        internal Dictionary<string, ITableRow> SchemaRowCache = new Dictionary<string, ITableRow>();
        internal List<ODataOptions> Options = new List<ODataOptions>();

        /// <summary>
        /// Tells callers that only the tables this provider lists can be used as base tables.
        /// </summary>
        bool IDataProvider.SupportsAnyBaseTable => false;

        /// <summary>
        /// Uses no credentials, no local metadata file and the default query prefix "Q_".
        /// </summary>
        public GraphQLDataProvider(string url, string schema = null) : this(url, (NetworkCredential) null, schema)
        {
        }

        public GraphQLDataProvider(string url, NetworkCredential networkCredential, string schema = null) : this(url, networkCredential, null, "Q_", schema)
        {
        }

        /// <summary>
        /// Sets the defaults: a 10 second timeout, an embedded-field depth of 2, and queries only.
        /// It reads no metadata; that waits until the first access to tables or relations.
        /// </summary>
        public GraphQLDataProvider(string url, NetworkCredential networkCredential, string localMetadataFilePath, string queryPrefix = "Q_", string schema = null)
        {
            Url = url.EndsWith("/") ? url : (url + "/");
            NetworkCredential = networkCredential;
            _localMetadataFilePath = localMetadataFilePath;

            ConnectionTimeout = 10;
            MaximumEmbeddedFieldDepth = 2;
            QueryPrefix = queryPrefix;
            Schema = schema;
            SupportedElementTypes = GraphQLElementType.Query;
            // The client gets the timeout value as it stands here, 10 seconds; the shown code does
            // not hand later ConnectionTimeout values to the client.
            _webClient = new GraphQLTimeoutWebClient(ConnectionTimeout);

            // create a parameter binder
            _parameterBinder = new DefaultParameterBinder(this);
        }

        /// <summary>
        /// Names of query tables whose arguments were already bound, so that repeated GetTable
        /// calls bind each table only once.
        /// </summary>
        readonly List<string> _tablesWithResolvedParameters = new List<string>();

        IParameterBinder ISupportsParameters.ParameterBinder => _parameterBinder;

        /// <summary>
        /// Becomes true once BuildDatasourceParametersForQueryInputs has bound at least one query
        /// argument.
        /// </summary>
        bool ISupportsParameters.IsParametrized => _parameterBinder != null && _parameterBinder.HasBindings;

        // Refresh tables that are parametrized based on provided/changed parameters.
        void ISupportsParameters.RefreshParametersForTable(string tableName)
        {
        }

        /// <summary>
        /// Binds each argument's Value property of a query table to a "{{name=...}}" placeholder
        /// string, once per table. The argument list comes from Queries, which FillMetaDataHelper
        /// fills. GetTable calls this method only for query tables.
        /// </summary>
        void BuildDatasourceParametersForQueryInputs(string tableName)
        {
            bool hasValue;
            if (!_tablesWithResolvedParameters.Contains(tableName))
            {
                // An unknown table name makes the dictionary indexer throw KeyNotFoundException.
                if (_tables[tableName].Query.Arguments.Count > 0)
                {
                    foreach (GraphQLQueryArgument qr in _tables[tableName].Query.Arguments)
                    {
                        // A value counts as set only if it is non-null and is not the empty
                        // placeholder for its type: two double-quote characters for a String
                        // argument, or the boxed integer 0 for any other type.
                        hasValue = qr.Value != null && ((qr.DataType == "String" && !qr.Value.Equals("\"\"")) || (qr.DataType != "String" && !qr.Value.Equals(0)));
                        // For an argument "id" this starts "{{id=". With FromTable "Q_users" and
                        // ColumnName "id" the result is "{{id=|choicesfield=Q_users.id}}". With
                        // value 5 it is "{{id=5}}". With no value it is "{{id=(NULL)}}".
                        StringBuilder valueString = new StringBuilder("{{"+ qr.Name + "=");
                        // A choice source from another table's column takes precedence over any
                        // value already on the argument.
                        if (!string.IsNullOrEmpty(qr.FromTable) && !string.IsNullOrEmpty(qr.ColumnName))
                        {
                            valueString.Append("|choicesfield=" + qr.FromTable + "." + qr.ColumnName);
                        }
                        else if (hasValue)
                        {
                            valueString.Append(qr.Value);
                        }
                        else
                        {
                            valueString.Append("(NULL)");
                        }
                        valueString.Append("}}");
                        // The binder targets the argument object's Value property under the
                        // table's name, so resolved parameters are written back into the
                        // GraphQLQueryArgument.
                        _parameterBinder.BindProperty(tableName, qr, nameof(GraphQLQueryArgument.Value), valueString.ToString());
                    }
                }

                // Recorded even when the query has no arguments, so the check above skips the
                // table next time.
                _tablesWithResolvedParameters.Add(tableName);
            }
        }

        /// <summary>
        /// Falls back to the library's debug-output logger when none has been set.
        /// </summary>
        internal ILlLogger Logger => _logger ?? LoggingHelper.LlCoreDebugOutputLogger;

        /// <summary>
        /// A first logger is always accepted; an existing one is replaced only when
        /// overrideExisting is true.
        /// </summary>
        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            if (_logger == null || overrideExisting)
            {
                _logger = logger;
            }
        }

        private ILlLogger _logger;

        /// <summary>
        /// Name of the top-level member of a GraphQL response that holds the result;
        /// FillMetaDataHelper reads the schema from under it.
        /// </summary>
        const string _standardGraphQLResultField = "data";

        // GraphQL does not provide placeholders in queries, so we will use our own
        // by using the syntax {{key}}, where key is the property name provided to
        // the parameter binder constructor
        private readonly DefaultParameterBinder _parameterBinder;

        /// <summary>
        /// Loads metadata if needed and then returns the tables allowed by SupportedElementTypes.
        /// With the default Query flag, a GraphQL object table still appears if it is the parent or
        /// child of any relation.
        /// </summary>
        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
             
                FillMetaData();
             
                if (_visibleTables == null)
                { 
                    // Filter Queries according to supported ElementTypes
                    _visibleTables =  _tables?.Values.Where(t =>
                    {
                        // Both flags are tested, so a combined value shows query tables and object
                        // tables alike.
                        if ((SupportedElementTypes & GraphQLElementType.Query) != 0 && t.IsQuery)
                        {
                            return true;
                        }

                        if ((SupportedElementTypes & GraphQLElementType.Object) != 0 && !t.IsQuery)
                        {
                            return true;
                        }

                        // Otherwise only keep tables which take part in a relation
                        return _relations.Any(r => r.Value.ParentTableName == t.TableName || r.Value.ChildTableName == t.TableName);
                    });
                }
                return _visibleTables?.ToList<ITable>().AsReadOnly();
            }
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                FillMetaData();
                // Each call builds a new read-only list from the relation dictionary.
                return _relations.Values.OfType<ITableRelation>().ToList().AsReadOnly();
            }
        }

        /// <summary>
        /// Returns a table by name; for query tables it first binds the query arguments as
        /// parameters.
        /// </summary>
        ITable IDataProvider.GetTable(string tableName)
        {
            FillMetaData();
            // Metadata is loaded before this check, so a null name still triggers loading before
            // the ArgumentNullException.
            if (tableName == null)
                throw new ArgumentNullException(nameof(tableName));

            if (_tables[tableName].IsQuery)
            {
                BuildDatasourceParametersForQueryInputs(tableName);
            }

            return _tables[tableName];
        }

        /// <summary>
        /// Does a linear search over a freshly built Relations list, comparing names
        /// case-sensitively, and returns null if no relation matches.
        /// </summary>
        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            foreach (ITableRelation relation in ((IDataProvider)this).Relations)
            {
                if (relation.RelationName == relationName)
                    return relation;
            }

            return null;
        }

        /// <summary>
        /// Loads the schema once per instance. A local file is parsed as is; otherwise the Schema
        /// string is used, and only when that is empty is an introspection request sent.
        /// </summary>
        void FillMetaData()
        {
            if (_initialized)
                return;

            string schemaStr;
            // The file must hold the same JSON response shape the endpoint would return, since
            // FillMetaDataHelper looks for data.__schema.types in it.
            if (!string.IsNullOrEmpty(_localMetadataFilePath))
            {
                using (StreamReader reader = new StreamReader(_localMetadataFilePath))
                {
                    schemaStr = reader.ReadToEnd();
                }
                FillMetaDataHelper(schemaStr);
            }
            else
            {
                // Introspection selection over __schema types, their fields, arguments and nested
                // ofType chains, handed as is to GraphQLHelper.SendRequest.
                schemaStr =
                    "__schema{types{name,kind,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description,fields{name,args{name,description,type{kind,name,description,fields{name},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}},defaultValue},type{name,kind,description,interfaces{kind,name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,description},fields{name,type{name,kind,ofType{kind,name,description,ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}},interfaces{name},possibleTypes{name},enumValues{name},inputFields{name},ofType{kind,name,ofType{kind,name,ofType{kind,name}}}}}}}";



                // A non-empty Schema is parsed directly, so no network request is made.
                string response = string.IsNullOrEmpty(Schema) ? GraphQLHelper.SendRequest(this, Logger, schemaStr) : Schema;
                FillMetaDataHelper(response);
            }
            // Reached only if parsing succeeded; an exception above leaves the provider
            // uninitialized.
            _initialized = true;
        }

        /// <summary>
        /// GraphQL standard names
        /// </summary>
        public string QueriesTypeName { get; set; } 
        /// <summary>
        /// When null or empty, the mutation root type is taken to be "Mutation", and its type is
        /// left out of the tables.
        /// </summary>
        public string MutationsTypeName { get; set; }

        /// <summary>
        /// Rebuilds the tables, types and relations from an introspection JSON response in three
        /// passes: object types, then root query fields, then relations. The relation pass needs
        /// both earlier passes, because it looks up the primary keys of tables by type name.
        /// </summary>
        void FillMetaDataHelper(string schemaStr)
        {
            // Writes the whole schema text to the debug log.
            Logger.Debug(LogCategory.DataProvider,"FillMetaDataHelper: {0}", new object[] {schemaStr});

            JsonData schema = JsonMapper.ToObject(schemaStr);

            // New dictionaries are created on every call, so any earlier tables and relations are
            // dropped; _query is not cleared here.
            _tables = new Dictionary<string, GraphQLTable>();
            _types = new List<JsonData>();
            _relations = new Dictionary<string, GraphQLTableRelation>();

            // Suggestions about the fetched schemaStr: http://graphql.github.io/graphql-spec/June2018/#sec-Schema-Introspection
            string queriesTypeName = string.IsNullOrEmpty(QueriesTypeName) ? "Query" : QueriesTypeName;
            // With QueriesTypeName unset, a schema whose root query type is named differently
            // fails the check below.
            string mutationTypeName = string.IsNullOrEmpty(MutationsTypeName) ? "Mutation" : MutationsTypeName;

            // Walks data.__schema.types; a missing member here makes the JsonData indexer fail
            // instead of producing an empty list.
            foreach (JsonData type in schema[_standardGraphQLResultField][ _graphQLStandardObjectPrefix + "schema"]["types"])
            {
                string name = type["name"].ToString();

                if (name == queriesTypeName)
                {
                    // This is the root query object
                    _query = type;
                    continue;
                }

                // jump over GraphQL standard objects
                if (name.StartsWith(_graphQLStandardObjectPrefix))
                    continue;

                if (name == mutationTypeName)
                {
                    // jump over mutations
                    continue;
                }

                // Interfaces, enums, scalars, inputs and unions are skipped; only OBJECT kinds
                // become tables.
                if (type["kind"].ToString() != "OBJECT")
                    continue;

                _types.Add(type);

                // Object tables are keyed by their bare type name, are not queries, and carry no
                // query name.
                _tables[name] = new GraphQLTable(name, this, type, false, null, null);
            }

            if (_query == null)
            {
                throw new ListLabelException("Query root was not found. Please give the name of the query root by using the additional info parameter in the constructor of the GraphQLDataProvider.");
            }

            // Now checking the Queries object for all accessible entry points
            Queries = new Dictionary<string, GraphQLQuery>();
            // Each non-scalar root field with fields becomes a query table. A field "users" with
            // prefix "Q_" becomes table "Q_users", whose object is the field's final type.
            foreach (JsonData queryField in _query["fields"])
            {
                string queryName = queryField["name"].ToString();
                string objectName = QueryPrefix + queryName;

                // The field's final type is resolved through GraphQLHelper.GetFinalType; fields
                // whose final type is SCALAR are not tables.
                JsonData type = GraphQLHelper.GetFinalType(queryField["type"]);
                if (type["kind"].ToString().Equals("SCALAR", StringComparison.Ordinal))
                    continue;

                if (type["fields"] == null)
                {
                    Logger.Debug(LogCategory.DataProvider, "TableName: {0} did not return any fields, skipping.", new object[] {objectName});
                    continue;
                }

                string typeName = type["name"].ToString();

                // The table is assigned before the duplicate check, so a repeated query name
                // replaces the table but keeps the first argument list.
                _tables[objectName] = new GraphQLTable(objectName, this, type, true, typeName, queryName);

                if (Queries.ContainsKey(queryName))
                {
                    continue;
                }
                else
                {
                    GraphQLQuery query = new GraphQLQuery();
                    query.Name = queryName;
                    query.Object = typeName;

                    foreach (JsonData arg in queryField["args"])
                    {
                        GraphQLQueryArgument gqa = new GraphQLQueryArgument();
                        gqa.Name = arg["name"].ToString();
                        // Get the type of the argument and store it for now to create an according tablefield
                        gqa.DataType = GraphQLHelper.GetFinalType(arg["type"])["name"].ToString();
                        // Leave the value empty for now. Later, when BuildDatasourceParametersForQueryInputs is called,
                        // it is bound to the value or "(NULL)"
                        gqa.Value = null;
                        // Each argument keeps its name and its final type name; the value stays
                        // null until parameter binding.
                        query.Arguments.Add(gqa);
                    }

                    Queries[queryName] = query;
                }
            }

            // Now build possible relations
            foreach (GraphQLTable table in _tables.Values)
            {
                // Tables whose object has no fields cannot take part in relations.
                if (table.Object["fields"] == null)
                {
                    continue;
                }

                // Each foreign-key field yields a relation from the referenced type to this table.
                // Table "Order" with field "customer" of type "Customer" gives the key
                // "Customer2Order_customer". The pair is skipped when the referenced table has no
                // primary key.
                foreach (JsonData field in table.ForeignKeys.Values)
                {
                    string typeName = GraphQLHelper.GetFinalType(field["type"])["name"].ToString();
                    // The referenced type must be present as an object table; an unknown type name
                    // makes the indexer throw KeyNotFoundException.
                    JsonData type = _tables[typeName].Object;
                    if (_tables[typeName].PrimaryKey == null)
                        continue;

                    string foreignRelationName = field["name"].ToString();
                    string foreignRelationKey = typeName + "2" + table.TableName + "_" + foreignRelationName;
                    // The parent is the referenced type joined on its primary key, the child
                    // column is the field name, and the last argument is true for this kind of
                    // relation.
                    _relations[foreignRelationKey] = new GraphQLTableRelation(foreignRelationKey, typeName, table.TableName, _tables[typeName].PrimaryKey, foreignRelationName, null, true);
                }

                // Each nested field yields a relation from this table to the nested type. Table
                // "Q_orders" with field "items" of type "Item" gives the key
                // "Q_orders2Item_items".
                foreach (JsonData field in table.NestedTables.Values)
                {
                    string typeName = GraphQLHelper.GetFinalType(field["type"])["name"].ToString();

                    if (_tables[typeName].PrimaryKey == null)
                        continue;

                    // Nested fields that resolve to a query table are left out.
                    if (_tables[typeName].IsQuery)
                        continue;

                    string embeddedRelationName = field["name"].ToString();
                    string nestedRelationKey = table.TableName + "2" + typeName + "_" + embeddedRelationName;
                    // Both sides are joined on their primary keys, the field name is passed as the
                    // embedded name, and the last argument is false.
                    _relations[nestedRelationKey] = new GraphQLTableRelation(nestedRelationKey, table.TableName, typeName, table.PrimaryKey, _tables[typeName].PrimaryKey, embeddedRelationName, false);
                }
            }
        }

        internal GraphQLTimeoutWebClient _webClient;

        /// <summary>
        /// Keyed by type name for object tables and by QueryPrefix plus field name for query
        /// tables; it is null until metadata has been loaded.
        /// </summary>
        internal Dictionary<string, GraphQLTable> _tables;
        /// <summary>
        /// Keyed by the generated relation names such as "Customer2Order_customer"; GetRelation,
        /// SupportedAs1To1Relation and SetUsedRelations look relations up here.
        /// </summary>
        internal Dictionary<string, GraphQLTableRelation> _relations;

        /// <summary>
        /// Root query fields by unprefixed name, holding each query's result type and its
        /// arguments.
        /// </summary>
        internal Dictionary<string, GraphQLQuery> Queries;

        /// <summary>
        /// Drill-down data cached elsewhere; SetUsedIdentifiers clears it whenever a new identifier
        /// arrives, so the missing data is fetched again.
        /// </summary>
        internal JsonData _cachedDrillDownContent;
        /// <summary>
        /// Its keys are added to the used relations of each table in SetUsedRelations.
        /// </summary>
        internal Dictionary<string, string> _cachedDrillDownRelationsfilters = new Dictionary<string, string>();
        internal List<string> _usedIdentifiers;
        /// <summary>
        /// The first call stores a copy of the list, duplicates included. Later calls append only
        /// new identifiers and drop the cached drill-down content whenever one is added.
        /// </summary>
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            if (_usedIdentifiers != null)
            {
                foreach (string identifier in identifiers)
                {
                    if (!_usedIdentifiers.Contains(identifier))
                    {
                        _usedIdentifiers.Add(identifier);

                        // in case we already cached a drilldowncontent, empty the cache, since we need to fetch the missing data in a later step.
                        _cachedDrillDownContent = null;
                    }
                }
            }
            else
            {
                _usedIdentifiers = identifiers.ToList();
            }
        }

        /// <summary>
        /// For each table that either has a used identifier starting with "TableName." or takes
        /// part in one of the given relations, the table gets the given relations plus the cached
        /// drill-down relation keys. It reads _tables, _usedIdentifiers and _relations, so metadata
        /// and used identifiers must be set before this is called.
        /// </summary>
        void ICanHandleUsedRelations.SetUsedRelations(ReadOnlyCollection<string> relations)
        {
            foreach (GraphQLTable table in _tables.Values)
            {
                // If the table is in a used relation, every used identifier passes the filter;
                // otherwise only those prefixed with this table's name pass. Only whether the list
                // is empty is used below.
                var relevantUsedIdentifierPrefixesOfTheTable = _usedIdentifiers
                    .Where(i => i.StartsWith(table.TableName + ".") || relations.Any(r => !string.IsNullOrEmpty(r) && (_relations[r].ParentTableName == table.TableName || _relations[r].ChildTableName == table.TableName)))
                    .Select(i => i.Split('.')[0]).ToList(); // First column name token of all used identifiers of table

                if (relevantUsedIdentifierPrefixesOfTheTable.Any())
                {
                    // A copy, so adding the cached drill-down keys does not change the caller's
                    // collection.
                    List<string> relevantUsedRelations = relations.ToList();
                    foreach (string key in _cachedDrillDownRelationsfilters.Keys)
                    {
                        if (!relevantUsedRelations.Contains(key))
                        {
                            relevantUsedRelations.Add(key);
                        }
                    }

                    table.SetUsedRelations(relevantUsedRelations.AsReadOnly());
                }
            }
        }

        /// <summary>
        /// Asks the relation's child table; an unknown relation name throws KeyNotFoundException.
        /// </summary>
        bool ICanHandleUsedRelations.SupportedAs1To1Relation(string relationName)
        {
            return ((ICanHandleUsedRelations)_tables[_relations[relationName].ChildTableName]).SupportedAs1To1Relation(relationName);
        }

        /// <summary>
        /// Lists only query tables as base tables, in dictionary order. It reads _tables without
        /// loading metadata, so metadata must have been loaded by an earlier access.
        /// </summary>
        ReadOnlyCollection<string> ISupplyBaseTables.GetBaseTableList()
        {
            List<string> result = new List<string>();
            foreach (GraphQLTable table in _tables.Values)
            {
                if (!table.IsQuery)
                    continue;

                result.Add(table.TableName);
            }

            return result.AsReadOnly();
        }
        #region IDisposable Support
        /// <summary>
        /// Passes the request timeout on to the base web client.
        /// </summary>
        internal class GraphQLTimeoutWebClient : TimeoutWebClient
        {
            public GraphQLTimeoutWebClient(int requestTimeout) : base(requestTimeout)
            {
            }

            /// <summary>
            /// Makes the base request factory callable with a string; a relative or malformed url
            /// throws UriFormatException.
            /// </summary>
            public WebRequest GetWebRequest(string url)
            {
                return base.GetWebRequest(new Uri(url, UriKind.Absolute));
            }
        }

        private bool disposed = false;

        /// <summary>
        /// Guarded so that repeated Dispose calls dispose the web client at most once.
        /// </summary>
        void Dispose(bool disposing)
        {
            if (disposed)
                return;

            if (disposing)
                _webClient.Dispose();

            disposed = true;
        }


        /// <summary>
        /// Disposes the web client and tells the garbage collector not to run a finalizer for this
        /// instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
