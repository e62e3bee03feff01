/*
 * Loads the service's metadata once, either from a local file or from the feed's $metadata
 * endpoint, and turns it into the tables and relations a report can use. FillMetaData runs lazily
 * on the first access to Tables, Relations or GetTable and drives a fixed chain: version and
 * namespaces, then complex types, entity types, entity sets, navigation targets and one-to-one
 * expansion, and finally relations and tables. Each step fills a private dictionary that the later
 * steps read, so the order cannot change. The resulting ODataTable objects call back into the
 * internal helpers for columns, type descriptions and parent-table checks.
 */
namespace evrilix.Reporting.DataProviders
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Text.RegularExpressions;
    using System.Xml;
    using System.Xml.XPath;

    /// <summary>
    /// This class provides access to an OData feed or the corresponding metadata.xml for report design purposes.
    /// You can preview reports created for OData data sources in both the stand-alone designer and in your application using the designer control (if you enable the appropriate APIs on the server). The metadata.xml can be served dynamically or compiled in the service and delivered as a static file. You can design Crosstabs and RTFs on OData data sources and you can use special functions like <strong>filter</strong> on OData tables. <strong>Expand</strong> and <strong>skip</strong> can make a difference in performance.<para>Up to ListLabel 27 Update 2 only OData V3 services were supported. Starting with ListLabel 27 Update 2 OData v1 to v4 services are also supported.</para>
    /// </summary>
    public sealed class ODataDataProvider : IDataProvider, ICanHandleUsedIdentifiers, IDisposable, ISupportsLogger
    {
        // filtered entities
        Dictionary<string, bool> PassedTables = new Dictionary<string, bool>();

        /// <summary>
        /// _entityTypes is keyed by the unqualified entity type name; _entitySets is keyed by the
        /// table name shown to the report (entity set, singleton, contained navigation or legacy
        /// derived name).
        /// </summary>
        private Dictionary<string, TypeDescription> _entityTypes, _entitySets;
        /// <summary>
        /// Maps a complex type name to its member list; it also holds the built-in Edm geography
        /// and geometry shapes, and AddColumnsR may add property names with a null list.
        /// </summary>
        private Dictionary<string, List<EntityProperty>> _complexTypes;
        /// <summary>
        /// Maps the name of a removed single-valued navigation property to its child type name;
        /// rebuilt on each AddOneToOneRelations call and read by GetTypeDescription.
        /// </summary>
        private Dictionary<string, string> _one2oneRelations;

        /// <summary>
        /// Built once by GetRelations during FillMetaData and returned unchanged afterwards.
        /// </summary>
        private ReadOnlyCollection<ITableRelation> _relations;
        /// <summary>
        /// Built once by GetTables after relations, so the DefineTable decisions are already cached
        /// when the tables are created.
        /// </summary>
        private ReadOnlyCollection<ITable> _tables;
        
        /// <summary>
        /// When non-empty, metadata is read from this file and no HTTP request is made.
        /// </summary>
        private string _localMetadataFilePath;

        /// <summary>
        /// Created only when the version is above 3; it captures the element type inside
        /// "Collection(...)", e.g. "Collection(Order)" gives "Order".
        /// </summary>
        private Regex _collectionMatcher;
        private ILlLogger _logger;

        /// <summary>
        /// Names of Singleton elements; they become tables but are never the child side of a
        /// relation.
        /// </summary>
        private List<string> _singletones = new List<string>();
        /// <summary>
        /// Maps a child table name to the entity type of its parent; only filled in legacy mode,
        /// for navigation targets that have no entity set of their own.
        /// </summary>
        private Dictionary<string, string> _tablesWithParent = new Dictionary<string, string>();

        internal Dictionary<string, ITableRow> SchemaRowCache = new Dictionary<string, ITableRow>();
        internal List<ODataOptions> Options = new List<ODataOptions>();

        #region Constructors
        public ODataDataProvider(string url, bool retrieveRealValuesForDesigner)
            : this(url, retrieveRealValuesForDesigner, null)
        {
        }

        public ODataDataProvider(string url, bool retrieveRealValuesForDesigner, ICredentials networkCredential)
            : this(url, retrieveRealValuesForDesigner, networkCredential, null)
        {
        }

        /// <summary>
        /// Stores the settings only; nothing is loaded or requested until the metadata is first
        /// needed.
        /// </summary>
        public ODataDataProvider(string url, bool retrieveRealValuesForDesigner, ICredentials networkCredential, string localMetadataFilePath)
        {
            // The trailing slash lets "$metadata" be appended directly, e.g. "…/svc" becomes
            // "…/svc/" and the request goes to "…/svc/$metadata".
            this.Url = url.EndsWith("/") ? url : url + "/";
            this.NetworkCredential = networkCredential;
            this.RetrieveRealValuesForDesigner = retrieveRealValuesForDesigner;
            this._localMetadataFilePath = localMetadataFilePath;
            // Seconds; FillMetaData multiplies by 1000, so the default gives a 10000 ms request
            // timeout.
            this.ConnectionTimeout = 10;
            // initialised for inner use only
            this.RelationalCache = new Dictionary<string, Dictionary<string, List<ITableRow>>>();
            this.QueryCache = new Dictionary<string, List<ITableRow>>();
            // With 2, expanded one-to-one columns may contain at most two dots, e.g.
            // "Customer.Address.City" but not a third level.
            this.MaximumEmbeddedFieldDepth = 2;
            this.LegacyMode = false;
        }
        #endregion

        /// <summary>
        /// Pushes the identifiers a report uses down to each table so that later queries can
        /// request only those columns.
        /// </summary>
        void ICanHandleUsedIdentifiers.SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            var h = new UsedIdentifierHelper(identifiers);

            // Reading Tables loads the metadata if that has not happened yet.
            foreach (var t in ((IDataProvider)this).Tables)
            {
                // The table's cache checksum is reset for every table, even when no identifiers
                // apply, so cached results are not reused with a different column set.
                var ids = h.GetIdentifiersForTable(this, t.TableName, false);
                ((ODataTable)t).ResetCacheChecksum();

                // Previously stored identifiers are cleared only when new ones exist; an empty
                // list is still passed to SetUsedIdentifiers.
                if (ids.Count > 0)
                {
                    ((ODataTable)t).ResetUsedIdentifiers();
                }

                ((ODataTable)t).SetUsedIdentifiers(ids);

            }
        }

        /// <summary>
        /// Gets the base URL of the OData feed.
        /// </summary>
        public string Url { get; private set; }

        /// <summary>
        /// You can set credentials that will be used for the authentication to the feed.
        /// </summary>
        public ICredentials NetworkCredential { get; private set; }

        /// <summary>
        /// Gets or sets the time interval for web connection timeout in seconds.
        /// </summary>
        public int ConnectionTimeout { get; set; }

        /// <summary>
        /// Gets or sets the HTTP Headers that will be added to the HttpWebrequest.
        /// </summary>
        public WebHeaderCollection Headers { get; set; }

        /// <summary>
        /// Retrieve all real data added. If false a supplementary design cell will be used.
        /// </summary>
        internal bool RetrieveRealValuesForDesigner { get; private set; }

        /// <summary>
        /// Gets or sets the maximum number of embedded values visible in feed preview.
        /// </summary>
        public int MaximumEmbeddedFieldDepth { get; set; }

        /// <summary>
        /// Just for backward compatibility with existing reports.
        /// </summary>
        [Obsolete("Just for backward compatibility with existing reports.")]
        public bool LegacyMode { get; set; }
        

        /// <summary>
        /// Leading digit of the declared service version (3 or 4 in practice); int.MaxValue when
        /// the metadata declares none, which sends all version checks down the V4 path.
        /// </summary>
        internal int OdataVersion { get; private set; }

        /// <summary>
        /// Shared with the tables as a cache of related rows; the provider itself only creates it.
        /// </summary>
        internal Dictionary<string, Dictionary<string, List<ITableRow>>> RelationalCache { get; private set; }

        /// <summary>
        /// Shared with the tables as a cache of query results; the provider itself only creates it.
        /// </summary>
        internal Dictionary<string, List<ITableRow>> QueryCache { get; private set; }

        internal ILlLogger Logger
        {
            get
            {
                // Falls back to the library's debug output logger while no logger has been set.
                return this._logger ?? LoggingHelper.LlCoreDebugOutputLogger;
            }
        }

        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            // The non-short-circuit OR still yields true when no logger exists or when replacement
            // is requested; otherwise an existing logger is kept.
            if (this._logger == null | overrideExisting)
            {
                this._logger = logger;
            }
        }


        /// <summary>
        /// Schema namespaces sorted longest first, used by PruneNamespace when no specific
        /// namespace is given.
        /// </summary>
        List<string> _oDataNamespace;

        #region IDataProvider Members
        /// <summary>
        /// Set before loading starts and reset only when the web request path fails, so a later
        /// access retries the download.
        /// </summary>
        bool _initialized = false;

        bool _disposed = false;
        
        /// <summary>
        /// Gets the collection of all tables available at the OData feed.
        /// </summary>
        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                // Loads the metadata on first access; afterwards the call returns at once.
                this.FillMetaData();

                return this._tables;
            }
        }
        

        /// <summary>
        /// Any table, not only a fixed root, may serve as the report's base table.
        /// </summary>
        bool IDataProvider.SupportsAnyBaseTable
        {
            get
            {
                return true;
            }
        }
        
        /// <summary>
        /// Gets the collection of all relations available at the OData feed.
        /// </summary>
        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                this.FillMetaData();

                return this._relations;
            }
        }

        /// <summary>
        /// Determines if the EDM combined types (complex types) should be visible in feed preview.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public bool SuppressComplexEdmTypeExpansion { get; set; }

        /// <summary>
        /// Gets the table on the specified source with the specified name.
        /// </summary>
        /// <param name="tableName">The name of the table.</param>
        /// <returns></returns>
        ITable IDataProvider.GetTable(string tableName)
        {
            // Ensures the metadata is present before GetTable walks the tables.
            this.FillMetaData();
            // Passing true resets the table's cache checksum and parameters before it is handed
            // out.
            return this.GetTable(tableName, true);
        }

        /// <summary>
        /// Gets the specified relation on the specified source.
        /// </summary>
        /// <param name="relationName">The name of the relation.</param>
        /// <returns></returns>
        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            // Linear search by exact name; Relations also triggers the metadata load.
            foreach (var r in ((IDataProvider)this).Relations)
            {
                if (r.RelationName == relationName)
                {
                    return r;
                }
            }

            // An unknown relation name yields null rather than an exception.
            return null;
        }        

        #endregion

        #region Private methods

        /// <summary>
        /// Loads and parses the metadata exactly once, from the local file when a path is set and
        /// otherwise from the service.
        /// </summary>
        private void FillMetaData()
        {
            if (this._initialized)
            {
                return;
            }

            // Marked before parsing so that re-entrant calls made while the tables are being built
            // return immediately.
            this._initialized = true;

            if (!String.IsNullOrEmpty(this._localMetadataFilePath))
            {
                using (Stream s = new StreamReader(this._localMetadataFilePath).BaseStream)
                {
                    this.FillMetaDataHelper(s);
                }
            }
            else
            {
                try
                {
                    // Enables newer TLS protocols before the first request, as the helper's name
                    // states.
                    TimeoutWebClient.TryEnableModernTlsSupport();
                    // Url always ends with "/", so this addresses the service's "$metadata"
                    // document.
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(this.Url + "$metadata");
                    request.Timeout = this.ConnectionTimeout * 1000;
                    request.Credentials = this.NetworkCredential;
                    // Accepts gzip or deflate compressed responses and lets the runtime unpack
                    // them.
                    request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;

                    // Each caller-supplied header is copied onto the metadata request as well.
                    if (this.Headers != null)
                    {
                        foreach (string key in this.Headers.AllKeys)
                        {
                            request.Headers.Add(key, this.Headers[key]);
                        }
                    }

                    // A redirect shows as a different response URI; in that case the base Url
                    // follows the final location.
                    using (WebResponse response = request.GetResponse())
                    {

                        //Parse for url and update base
                        if (request.RequestUri.OriginalString != response.ResponseUri.OriginalString)
                        {
                            // Removing "$metadata" from the final URI leaves the new base, e.g.
                            // "…/v2/$metadata" becomes "…/v2/", which later data requests then
                            // use.
                            this.Url = response.ResponseUri.OriginalString.Replace("$metadata", String.Empty);
                        }

                        using (Stream s = response.GetResponseStream())
                        {
                            this.FillMetaDataHelper(s);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Clearing the flag lets the next property access try the download again; the
                    // error is logged and rethrown to the caller.
                    this._initialized = false;
                    LoggingHelper.LogExceptionDetails(ex, this.Logger);
                    throw;
                }
            }
        }

        /// <summary>
        /// Parses the metadata XML and fills every private dictionary in dependency order; each
        /// step reads what the previous steps stored.
        /// </summary>
        private void FillMetaDataHelper(Stream stream)
        {   
            var readerSettings = new XmlReaderSettings().SetToDefaultXmlReaderSettings();

            var xPathDocument = new XPathDocument(XmlReader.Create(stream, readerSettings));
            var nav = xPathDocument.CreateNavigator();

            // Must come first: the collection regex and the V3/V4 branch in GetEntityTypes both
            // depend on the version.
            this.OdataVersion = this.CheckDataServiceVersion(nav);

            if(this.OdataVersion > 3)
            {
                // Only V4 metadata declares collection types as "Collection(...)"; below version 4
                // the matcher stays null.
                this._collectionMatcher = new Regex(@"Collection\((.+?)\)");
            }

            // A clone is passed because GetODataNamespace moves its navigator to the root; the
            // namespaces must exist before any PruneNamespace call without a schema namespace.
            this._oDataNamespace = this.GetODataNamespace(nav.Clone());

            // Complex types are read before entity types because AddColumnsR expands properties of
            // complex types while building entity columns.
            this._complexTypes = this.GetComplexTypes(nav);

            this._entityTypes = this.GetEntityTypes(nav);

            // Entity sets look up _entityTypes by name, so they must follow GetEntityTypes.
            this._entitySets = this.GetEntitySets(nav);

            if (!this.LegacyMode)
            {
                // Needs both entity types and entity sets to map each navigation property to the
                // table that holds its target.
                this.SetNavigationPropertiesChildTable();

                // In legacy mode this expansion already ran inside GetEntityTypes, before entity
                // sets existed.
                this.AddOneToOneRelations(this._entityTypes);
            }

            // Relations are built before tables, so DefineTable is first raised while relations
            // are collected and GetTables then reuses the cached decisions.
            this._relations = this.GetRelations();

            this._tables = this.GetTables();
        }

        /// <summary>
        /// Gives each navigation property a ChildTable: the first entity set, in dictionary order,
        /// whose entity type equals the property's child type, or else the property's own name.
        /// </summary>
        private void SetNavigationPropertiesChildTable()
        {
            foreach (var entityType in _entityTypes.Keys)
            {
                foreach (var navProperty in _entityTypes[entityType].NavigationProperties)
                {
                    if (_entitySets.Where(es => es.Value.EntityType == navProperty.ChildType).ToList().Count > 0)
                        navProperty.ChildTable = _entitySets.Where(es => es.Value.EntityType == navProperty.ChildType).ToList()[0].Key;
                    else
                    {
                        // With no matching entity set, the property name is used, which matches
                        // the key under which GetEntitySets registers contained navigation
                        // targets.
                        navProperty.ChildTable = navProperty.Name;
                    }
                }
            }
        }

        /// <summary>
        /// Collects every Schema Namespace attribute; the list is required, so metadata without one
        /// stops loading with an exception.
        /// </summary>
        private List<string> GetODataNamespace(XPathNavigator navigator)
        {
            navigator.MoveToRoot();
            // local-name() matching ignores XML namespace prefixes, so both the V3 and V4 EDMX
            // namespaces are found.
            var schemaIterator = navigator.Select("//*[local-name() = 'Schema']/@*[local-name() = 'Namespace']");

            var namespaces = new List<string>();
            while (schemaIterator.MoveNext())
            {
                namespaces.Add(schemaIterator.Current.Value);
            }

            if(namespaces.Count > 0)
            {
                // Longest first matters for PruneNamespace: with "A" and "A.B", "A.B.Order" loses
                // "A.B." and becomes "Order"; removing "A." first would leave "B.Order".
                return namespaces.OrderByDescending(n => n.Length).ToList();
            }
            else
            {
                this.Logger.Error(LogCategory.DataProvider, "Can't read ODATA Namespace");
                throw new ListLabelException(".NET: Can't read ODATA Namespace");
            }
            
        }

        /// <summary>
        /// Reads the version from MaxDataServiceVersion or, failing that, from the Edmx Version
        /// attribute and returns its first digit.
        /// </summary>
        private int CheckDataServiceVersion(XPathNavigator navigator)
        {
            // Present in V1 to V3 style metadata; when it is missing an error is logged and the
            // Edmx element is tried next.
            var versionNode = navigator.SelectSingleNode("//*[local-name() = 'DataServices']/@*[local-name() = 'MaxDataServiceVersion']");

            if (versionNode == null)
            {
                this.Logger.Error(LogCategory.DataProvider, "Can't read ODATA MaxDataServiceVersion");

                // V4 metadata declares its version on the Edmx root, e.g. Version="4.0".
                versionNode = navigator.SelectSingleNode("//*[local-name() = 'Edmx']/@*[local-name() = 'Version']");
            }

            if(versionNode == null)
            {
                // No version found at all is treated as the newest format.
                return int.MaxValue;
            }

            // Only the first character is read, e.g. "3.0" gives 3 and "4.01" gives 4.
            var versionNumber = Convert.ToInt32(versionNode.Value.Substring(0,1));

            // Versions 1 and 2 are rejected here.
            if (versionNumber < 3)
            {
                throw new ListLabelException("OData Data Service Version 3.0 or newer is required.");
            }

            return versionNumber;
        }

        /// <summary>
        /// Creates one ODataTable per entity set key unless the DefineTable handler suppresses that
        /// name.
        /// </summary>
        private ReadOnlyCollection<ITable> GetTables()
        {
            var tables = new List<ITable>();

            foreach (var entitySet in _entitySets)
            {
                if (SuppressAddTableOrRelation(entitySet.Key))
                {
                    continue;
                }

                tables.Add(new ODataTable(entitySet.Key, this, entitySet.Value));

            }

            // Dictionary enumeration order decides the table order.
            return tables.AsReadOnly();
        }

        /// <summary>
        /// Returns the column name to type map for a table, narrowed to the requested identifiers
        /// when any are given.
        /// </summary>
        internal Dictionary<string, string> GetTableColumns(string tableName, List<String> usedIdentifiers)
        {
            if(usedIdentifiers == null || usedIdentifiers.Count == 0)
            {
                // Without identifiers, the table's own Columns dictionary is returned, not a copy.
                return this._entitySets[tableName].Columns;     
            }
            
            Dictionary<string, string> columns = new Dictionary<string, string>(usedIdentifiers.Count); 
            foreach (var column in usedIdentifiers)
            {
                // Each requested identifier must be a column key of that table, or the dictionary
                // indexer throws.
                var columnType = _entitySets[tableName].Columns[column];
                columns.Add(column, columnType);
            }

            return columns;
        }
        
        /// <summary>
        /// Resolves a name to its type description in this order: table name, then entity type
        /// name, then a one-to-one navigation name from _one2oneRelations.
        /// </summary>
        internal TypeDescription GetTypeDescription(string tName)
        {
            TypeDescription typeDescription;

            if (!this._entitySets.TryGetValue(tName, out typeDescription))
            {
                if (_entityTypes.ContainsKey(tName))
                {
                    typeDescription = _entityTypes[tName];
                }else if (_entityTypes.ContainsKey(_one2oneRelations[tName]))
                {
                    // A removed one-to-one navigation name maps to its child type, whose
                    // description is then returned.
                    typeDescription = _entityTypes[_one2oneRelations[tName]];
                }
            }

            return typeDescription;
        }

        /// <summary>
        /// Turns navigation properties of entity sets into parent-child relations between tables.
        /// </summary>
        private ReadOnlyCollection<ITableRelation> GetRelations()
        {
            var relations = new List<ITableRelation>();

            foreach (var entitySet in _entitySets)
            {
                foreach (var navigationProperty in entitySet.Value.NavigationProperties)
                {
                    // Navigation targets that are not tables, including one-to-one properties
                    // already expanded into columns, produce no relation.
                    if (!this._entitySets.ContainsKey(navigationProperty.ChildTable))
                    {
                        continue;
                    }

                    // Singletons have no rows to join as children, so they are skipped as child
                    // tables.
                    if (this.IsSingleton(navigationProperty.ChildTable))
                    {
                        continue;
                    }

                    // Both ends must survive DefineTable; suppressing either table drops the
                    // relation.
                    if (this.SuppressAddTableOrRelation(entitySet.Key) || this.SuppressAddTableOrRelation(navigationProperty.ChildTable))
                    {
                        continue;
                    }

                    // V3 properties carry their association name; otherwise the name is parent
                    // plus "2" plus child, e.g. "Orders2Customers".
                    string relationName = navigationProperty.Relationship ?? entitySet.Key + "2" + navigationProperty.ChildTable;

                    var relation = new ODataTableRelation(
                        relationName,
                        entitySet.Key,
                        navigationProperty.ChildTable,
                        entitySet.Value.PrimaryKey,
                        (this.LegacyMode ? relationName : navigationProperty.Name)
                    );

                    // CheckAddRelation may drop this relation as a duplicate or rename it.
                    this.CheckAddRelation(relation, relations);
                }
            }

            return relations.AsReadOnly();
        }

        /// <summary>
        /// Convenience overload that reads the attribute from the iterator's current node.
        /// </summary>
        private string GetAttributesValue(XPathNodeIterator iterator , String localName, bool pruneNamespace = false, string schemaNamespace = null)
        {
            return GetAttributesValue(iterator.Current, localName, pruneNamespace, schemaNamespace);
        }

        /// <summary>
        /// Returns the first attribute whose local name matches, with its namespace optionally
        /// stripped, or null when the element has none.
        /// </summary>
        private string GetAttributesValue(XPathNavigator elemNav, String localName, bool pruneNamespace = false, string schemaNamespace = null)
        {
            // Cloning keeps the caller's navigator or iterator on its current node while the
            // attributes are scanned.
            elemNav = elemNav.Clone();
            
            var iterator = elemNav.Select("@*");

            while (iterator.MoveNext())
            {
                if (iterator.Current.LocalName == localName)
                {
                    // With a null schemaNamespace, every known schema namespace is stripped (see
                    // PruneNamespace).
                    if (pruneNamespace)
                    {
                        return PruneNamespace(iterator.Current.Value, schemaNamespace);
                    }
                    return iterator.Current.Value;
                }
            }
            return null;
        }

        /// <summary>
        /// Builds the description of each EntityType: key, columns with complex types flattened,
        /// optional stream column, navigation properties, and what it inherits from its base type.
        /// </summary>
        private Dictionary<string, TypeDescription> GetEntityTypes(XPathNavigator navigator)
        {
            var entityTypes = new Dictionary<string, TypeDescription>();

            var enumTypes = this.GetEnumTypes(navigator);

            // An entity type whose base type comes later in the metadata waits for a later pass.
            // A pass that adds none ends the waiting, and one last pass reads what is left.
            var added = new HashSet<string>();
            // The first passes run in waiting mode; once a pass adds nothing, waitForBase turns
            // false and the loop runs one final pass before it stops.
            bool waitForBase = true;
            while (true)
            {
                // Compared after the pass to see whether any type was added.
                int addedBefore = added.Count;
                var schemaIterator = navigator.Select("//*[local-name() = 'Schema']");
                //Schema Level
                while (schemaIterator.MoveNext())
                {
                    // Namespace of the current schema, used for the "already added" key and to
                    // strip type names.
                    string schemaNamespace = this.GetAttributesValue(schemaIterator, "Namespace");                              
                
                    var entityIterator = schemaIterator.Current.Select("*[local-name() = 'EntityType']");

                    while (entityIterator.MoveNext())
                    {
                        string entityName = this.GetAttributesValue(entityIterator, "Name");
                        // The namespace-qualified name marks types already read in an earlier
                        // pass, so none is added twice.
                        if (added.Contains(schemaNamespace + "." + entityName))
                        {
                            continue;
                        }
                        // Key property names in document order.
                        var keyIterator = entityIterator.Current.Select("descendant::*[local-name()='PropertyRef']/@Name");
                        string[] keys = new string[keyIterator.Count];

                        for (int y = 0; y < keys.Length; y++)
                        {
                            keyIterator.MoveNext();
                            keys[y] = keyIterator.Current.Value;
                        }

                        // Composite keys are joined with a tab, e.g. "OrderID\tLineNo".
                        string primaryKey = String.Join("\t", keys);

                        TypeDescription typeDescription;

                        // BaseType is stripped of this schema's namespace so it can be looked up
                        // by plain type name.
                        string baseType = GetAttributesValue(entityIterator, "BaseType", true, schemaNamespace);
                        // Skipped while waiting only if its base has not been read yet; the final
                        // pass reads it regardless.
                        if (waitForBase && !String.IsNullOrEmpty(baseType) && !entityTypes.ContainsKey(baseType))
                        {
                            continue;
                        }
                        string tablePath = null;

                        Dictionary<string, string> columns = new Dictionary<string, string>();

                        if (!String.IsNullOrEmpty(baseType))
                        {
                            // A derived type's path appends its qualified name to the base path,
                            // e.g. base path "/Ns.Person" gives "/Ns.Person/Ns.Employee".
                            tablePath = "/" + schemaNamespace + "." + entityName;
                            tablePath = entityTypes[baseType].TablePath + tablePath;

                            foreach (var column in entityTypes[baseType].Columns)
                            {
                                columns.Add(column.Key, column.Value);
                            }

                            // A derived type without its own key takes the base type's key.
                            if (String.IsNullOrEmpty(primaryKey))
                            {
                                primaryKey = entityTypes[baseType].PrimaryKey;
                            }
                        }

                        var propertyIterator = entityIterator.Current.Select("*[local-name() = 'Property']");

                        while (propertyIterator.MoveNext())
                        {
                            string propertyType = GetAttributesValue(propertyIterator, "Type");
                            string propertyName = GetAttributesValue(propertyIterator, "Name");

                            // Called without a schema namespace, so non-Edm property types are
                            // stripped of every known namespace.
                            this.AddColumnsR(columns, enumTypes, propertyName, propertyType, string.Empty, null);
                        }
                    
                        // The columns dictionary is passed in and still receives the stream column
                        // added just below.
                        typeDescription = new TypeDescription(entityName, primaryKey, columns, tablePath, baseType);

                        string HasStream = GetAttributesValue(entityIterator, "HasStream");

                        // Entities declared with HasStream="true" get an extra column named after
                        // the type plus "Stream", typed Edm.Stream.
                        if (!String.IsNullOrEmpty(HasStream) && HasStream.ToUpperInvariant() == "TRUE")
                        {
                            columns.Add(entityName + "Stream", "Edm.Stream");
                            typeDescription.HasStreamColumnName = entityName + "Stream";
                        }

                        var navIterator = entityIterator.Current.Select("*[local-name() = 'NavigationProperty']");

                        while (navIterator.MoveNext())
                        {
                            NavigationProperty navProperty;

                            string navName = GetAttributesValue(navIterator, "Name");

                            // V3 style metadata: the target type and multiplicity come from the
                            // Association the property names, not from the property itself.
                            if (this.OdataVersion < 4)
                            {
                                // The relationship name is reduced to its last dotted part so it
                                // can match the Association's Name attribute.
                                var relationship = this.GetNameFromFullName(GetAttributesValue(navIterator, "Relationship", true, schemaNamespace));
                                string toRole = GetAttributesValue(navIterator, "ToRole");

                                // The Association is located by Name and its End by the ToRole
                                // role; that End's Type is the navigation target.
                                var association = navigator.SelectSingleNode(string.Format("//*[local-name() = 'Association' and @Name='{0}']", relationship));
                                //Association -> End -> Type 

                                var end = association.SelectSingleNode(string.Format("*[local-name() = 'End' and @Role='{0}']", toRole));

                                string type = GetAttributesValue(end, "Type", true);

                                // A "*" multiplicity marks a collection, i.e. a one-to-many
                                // navigation.
                                bool collection = GetAttributesValue(end, "Multiplicity") == "*";

                                if (this.LegacyMode)
                                {
                                    navProperty = new NavigationProperty(navName, type, collection) { Relationship = relationship };

                                }
                                else
                                {
                                    navProperty = new NavigationProperty(navName, type, collection) { Relationship = relationship, Name = navName };
                                }
                            
                            }
                            else
                            {
                                // V4 declares the target directly, e.g. "Collection(Ns.Order)"
                                // stripped to "Collection(Order)".
                                var navType = GetAttributesValue(navIterator, "Type", true, schemaNamespace);

                                navIterator.Current.SelectSingleNode("*[local-name() = 'ReferentialConstraint']");
                                // A match means a collection and yields the element type; a
                                // single-valued navigation keeps its type unchanged.
                                var typeMatch = this._collectionMatcher.Match(navType);

                                if (typeMatch.Success)
                                {
                                    navType = typeMatch.Groups[1].Value;
                                }

                                if (this.LegacyMode)
                                {
                                    navProperty = new NavigationProperty(navName, navType, typeMatch.Success);
                                }
                                else
                                {
                                    // ContainsTarget defaults to false when absent; contained
                                    // targets later become tables of their own in GetEntitySets.
                                    var containsTarget = GetAttributesValue(navIterator, "ContainsTarget", true, schemaNamespace);
                                    navProperty = new NavigationProperty(null, navType, typeMatch.Success)
                                    {
                                        Name = navName,
                                        ContainsTarget = Convert.ToBoolean(containsTarget ?? "false")
                                    };
                                }
                            }

                            typeDescription.NavigationProperties.Add(navProperty);

                        }

                        // Inherited navigation properties follow the type's own ones, and the
                        // stream column is inherited when the type has none.
                        if (!String.IsNullOrEmpty(baseType))
                        {
                            typeDescription.NavigationProperties.AddRange(entityTypes[baseType].NavigationProperties);
                            if (String.IsNullOrEmpty(typeDescription.HasStreamColumnName))
                            {
                                typeDescription.HasStreamColumnName = entityTypes[baseType].HasStreamColumnName;
                            }
                        }
                        // Keyed by plain name, so the same name in two schemas makes Add throw.
                        entityTypes.Add(entityName, typeDescription);
                        added.Add(schemaNamespace + "." + entityName);
                    }
                }
                // Exits after the pass that ran with waiting switched off.
                if (!waitForBase)
                {
                    break;
                }
                // Keeps waiting only while passes still add types; a pass with no progress allows
                // one more pass that ignores missing bases.
                waitForBase = added.Count > addedBefore;
            }

            // Legacy mode expands one-to-one relations here; otherwise FillMetaDataHelper does it
            // after ChildTable is known.
            if (this.LegacyMode)
            {
                this.AddOneToOneRelations(entityTypes);
            }

            return entityTypes;
        }

        /// <summary>
        /// Fullname could be (Edm.Int64)
        /// </summary>
        /// <param name="fullName"></param>
        /// <returns></returns>
        private string GetNameFromFullName(string fullName)
        {
            // Keeps the last dotted segment, e.g. "Edm.Int64" gives "Int64" and "Ns.Sub.Order"
            // gives "Order"; a name without a dot is returned as is.
            string[] parts = fullName.Contains(".") ? fullName.Split('.') : null;
            return (parts == null) ? fullName : parts[parts.Length - 1];
        }

        /// <summary>
        /// Turns single-valued navigation properties into columns of the parent, e.g.
        /// "Customer.Name", and then removes those navigation properties.
        /// </summary>
        private void AddOneToOneRelations(Dictionary<string, TypeDescription> entityTypes)
        {
            _one2oneRelations = new Dictionary<string, string>();

            // Two passes: the second sees columns the first pass already added to child types, so
            // nested paths such as "Customer.Address.City" appear regardless of enumeration order.
            for (var i = 0; i < 2; i++)
            {
                foreach (var entityType in entityTypes)
                {
                    for (int i2 = 0; i2 < entityType.Value.NavigationProperties.Count; i2++)
                    {
                        var _navigationProperty = entityType.Value.NavigationProperties[i2];
                        // Only single-valued targets are flattened; collection navigations stay as
                        // relations.
                        if (!_navigationProperty.TargetsCollection)
                        {
                            // The child type is looked up by its unqualified name.
                            string navType = this.GetNameFromFullName(_navigationProperty.ChildType);
                            // Keys are copied first because the parent's Columns may be the same
                            // dictionary when a type refers to itself.
                            var typeKeys = new List<string>(entityTypes[navType].Columns.Keys);

                            foreach (var typeKey in typeKeys)
                            {
                                // The prefix is the navigation name, or in legacy mode the child
                                // table name.
                                string column = (this.LegacyMode ? _navigationProperty.ChildTable : _navigationProperty.Name) + "." + typeKey;

                                // A column is added only if its dot count is at most
                                // MaximumEmbeddedFieldDepth and it was not expanded before, which
                                // also stops the second pass from adding it again.
                                if (ODataHelpers.CountOccurences(column, '.') <= this.MaximumEmbeddedFieldDepth && !entityType.Value.ExpandedColumns.Contains(column))
                                {
                                    entityType.Value.Columns.Add(column, entityTypes[navType].Columns[typeKey]);
                                    entityType.Value.ExpandedColumns.Add(column);
                                }
                            }

                            // Removal waits for the second pass so that the first pass can still
                            // expand through every navigation property.
                            if (i == 1)
                            {
                                entityType.Value.NavigationProperties.RemoveAt(i2);
                                // Records the navigation name with its child type for
                                // GetTypeDescription; a name already present keeps its first type.
                                if (!_one2oneRelations.ContainsKey(this.LegacyMode ? _navigationProperty.ChildTable : _navigationProperty.Name))
                                    _one2oneRelations.Add(this.LegacyMode ? _navigationProperty.ChildTable : _navigationProperty.Name, _navigationProperty.ChildType);
                                // Steps the index back after RemoveAt so the element that moved
                                // into this slot is not skipped.
                                i2--;
                            }
                        }

                    }
                }
            }
            
        }

        /// <summary>
        /// Returns the parent entity type recorded for a child-only table, or null when the table
        /// has none.
        /// </summary>
        internal string GetNavigationParentTablesType(string table)
        {
            string entityType;

            if (!_tablesWithParent.TryGetValue(table, out entityType))
                return null;

            return entityType;
        }

        /// <summary>
        /// Builds the table list: entity sets and singletons from every schema, plus legacy child
        /// tables, V4 contained navigations and legacy derived-type tables.
        /// </summary>
        private Dictionary<string, TypeDescription> GetEntitySets(XPathNavigator navigator)
        {
            var entitySets = new Dictionary<string, TypeDescription>();

            var schemaIterator = navigator.Select("//*[local-name() = 'Schema']");
            while (schemaIterator.MoveNext())
            {
                string schemaNamespace = this.GetAttributesValue(schemaIterator, "Namespace");

                // The descendant search finds EntitySet elements nested inside an EntityContainer.
                var entitySetIterator = schemaIterator.Current.Select(".//*[local-name() = 'EntitySet']");

                while (entitySetIterator.MoveNext())
                {
                    string entityName = this.GetAttributesValue(entitySetIterator, "Name");
                    // The entity type is reduced to its plain name to match the keys of
                    // _entityTypes.
                    string entityType = this.GetNameFromFullName( GetAttributesValue(entitySetIterator, "EntityType", true, schemaNamespace));
                    // Add throws on a duplicate table name, and on an entity type that was not
                    // read.
                    entitySets.Add(entityName, _entityTypes[entityType]);

                    this.Logger.Debug(LogCategory.DataProvider, "EntityType: {0} ({1})", entityName, this._entityTypes[entityType]);
                }

                // Singletons are registered like entity sets and additionally recorded in
                // _singletones.
                var singlesIterator = schemaIterator.Current.Select(".//*[local-name() = 'Singleton']");

                while (singlesIterator.MoveNext())
                {
                    string singleName = this.GetAttributesValue(singlesIterator, "Name");
                    string singleType = this.GetNameFromFullName(this.GetAttributesValue(singlesIterator, "Type", true, schemaNamespace));
                    entitySets.Add(singleName, _entityTypes[singleType]);
                    this._singletones.Add(singleName);
                    this.Logger.Debug(LogCategory.DataProvider, "Singleton: {0} ({1})", singleName, this._entityTypes[singleType]);
                }

            }
            
            if (this.LegacyMode)
            {
                // The name list grows inside the loop, so child tables added here are scanned for
                // their own navigation targets too.
                List<string> entitySetTableNames = new List<string>(entitySets.Keys);

                for (int i = 0; i < entitySetTableNames.Count; i++)
                {
                    var table = entitySets[entitySetTableNames[i]];

                    foreach (var navProperty in table.NavigationProperties)
                    {
                        // A navigation target with neither an entity set nor an entity type of
                        // that name becomes a child-only table.
                        if ((!entitySets.ContainsKey(navProperty.ChildTable)) && (!this._entityTypes.ContainsKey(navProperty.ChildTable)))
                        {
                            this._tablesWithParent.Add(navProperty.ChildTable, table.EntityType);
                            entitySets.Add(navProperty.ChildTable, _entityTypes[navProperty.ChildType]);
                            entitySetTableNames.Add(navProperty.ChildTable);
                        }
                    }
                }
            }

            //V4
            foreach (var entityType in _entityTypes)
            {
                // In V4, a navigation with ContainsTarget becomes a table named after the
                // navigation property, matching the ChildTable fallback.
                if (!this.LegacyMode && this.OdataVersion > 3)
                {
                    foreach (var navProperty in entityType.Value.NavigationProperties)
                    {
                        if (navProperty.ContainsTarget && !entitySets.ContainsKey(navProperty.Name))
                            entitySets.Add(navProperty.Name, _entityTypes[navProperty.ChildType]);
                    }
                }

                // Legacy mode adds, for each derived type, one table per existing table whose type
                // is its ancestor.
                if (this.LegacyMode && !string.IsNullOrEmpty(entityType.Value.BaseType))
                {
                    List<string> ogTableNames = new List<string>(entitySets.Keys);

                    for (int i = 0; i < ogTableNames.Count; i++)
                    {
                        var ogTable = entitySets[ogTableNames[i]];
                        var ogTableName = ogTableNames[i];

                        if (ogTable.IsAncestorOf(entityType.Key, this._entityTypes))
                        {
                            // Key shape is derived type plus "_on_" plus table name, e.g.
                            // "Employee_on_People".
                            string key2 = entityType.Key + "_on_" + ogTableName;

                            // Child-only tables get no derived-type variants.
                            if (!this._tablesWithParent.ContainsKey(ogTableName))
                            {
                                // The clone receives a path of the table name followed by the
                                // type's path, which places the derived type under that table.
                                entitySets.Add(key2, entityType.Value.Clone(ogTableName + entityType.Value.TablePath));
                                this.Logger.Debug(LogCategory.DataProvider, "EntitySet: {0} ({1})", key2, entityType.Value);
                            }
                        }
                    }
                }

            }

            return entitySets;
        }

        /// <summary>
        /// Adds a copy of the relation unless it is a legacy self relation or the same parent and
        /// child pair is already present; a clashing name is replaced.
        /// </summary>
        private void CheckAddRelation(ODataTableRelation relation, List<ITableRelation> relations)
        {
            if(this.LegacyMode && relation.ParentTableName == relation.ChildTableName)
            {
                return;
            }

            bool unique = false;
            
            // Scanned in order: a matching pair drops the new relation, a matching name stops the
            // scan and triggers a rename.
            foreach (ODataTableRelation previousRelation in relations)
            {
                if (previousRelation.ParentTableName == relation.ParentTableName && previousRelation.ChildTableName == relation.ChildTableName)
                {
                    return;
                }

                if(relation.RelationName == previousRelation.RelationName)
                {
                    unique = true;
                    break;
                }
            }

            if (unique)
            {
                // A clashing name becomes parent plus "2" plus child.
                relation.RelationName = relation.ParentTableName + "2" + relation.ChildTableName;
            }

            // In legacy mode the child column carries the relation name; otherwise the navigation
            // name is kept.
            relations.Add(new ODataTableRelation(
                relation.RelationName,
                relation.ParentTableName,
                relation.ChildTableName,
                relation.ParentColumnName,
                this.LegacyMode ? relation.RelationName : relation.ChildColumnName
            ));
        }

        /// <summary>
        /// Adds one or more columns for a property: scalar types directly, complex types flattened
        /// with dotted prefixes, V4 collections as their element type, enums as strings.
        /// </summary>
        private void AddColumnsR(Dictionary<string, string> columns, Dictionary<string, List<string>> enums, string propertyName, string propertyType, string prefix, string schemaNamespace)
        {
            // Edm types keep their prefix; other types are stripped so they match complex type and
            // enum keys.
            if (!propertyType.StartsWith("Edm."))
            {
                propertyType = PruneNamespace(propertyType, schemaNamespace);
            }

            // A CLR type of object means the type is not a plain scalar and needs one of the cases
            // below.
            if (ODataHelpers.GetClrDataType(propertyType) == typeof(object))
            {
                List<EntityProperty> propertyTokens;

                if(this.OdataVersion > 3)
                {
                    // A collection of a scalar, e.g. "Collection(Edm.Int32)", becomes a column of
                    // type "Edm.Int32"; collections of other types become Edm.String.
                    var match = this._collectionMatcher.Match(propertyType);
                    if (match.Success)
                    {
                        if (ODataHelpers.GetClrDataType(match.Groups[1].Value) == typeof(object))
                        {
                            columns.Add(propertyName, "Edm.String");
                            return;
                        }

                        columns.Add(propertyName, match.Groups[1].Value);                        
                        return;                    
                    }
                }
                
                // Complex type: each member becomes "prefix + property + . + member", e.g.
                // property "Address" with member City gives "Address.City".
                if (_complexTypes.TryGetValue(propertyType, out propertyTokens))
                {
                    // For Edm geography or geometry types the property name is registered with a
                    // null member list, so IsComplexType reports it as complex later.
                    if(propertyType.StartsWith("Edm.") && !_complexTypes.ContainsKey(propertyName))
                        _complexTypes.Add(propertyName, null);
                    foreach (var token in propertyTokens)
                    {
                        // Members that are themselves complex recurse with the longer prefix, e.g.
                        // "Address.Location." for a nested member.
                        if(ODataHelpers.GetClrDataType(token.Type) == typeof(object))
                        {
                            AddColumnsR(columns, enums, token.Name, token.Type, prefix + propertyName + ".", schemaNamespace);
                        }
                        else
                        {
                            if (_complexTypes.ContainsKey(token.Type))
                            {
                                AddColumnsR(columns, enums, token.Name, token.Type, prefix + propertyName + ".", schemaNamespace);
                            }
                            else
                            {
                                columns.Add(prefix + propertyName + "." + token.Name, token.Type);
                            }
                        }
                    }
                    return;
                }

                // Enum properties are exposed as strings.
                if (enums.ContainsKey(propertyType))
                {
                    columns.Add(prefix + propertyName, "Edm.String");
                    return;
                }

                // Any other Edm type that maps to object keeps its type name.
                if (propertyType.StartsWith("Edm."))
                {
                    columns.Add(prefix + propertyName, propertyType);
                }
                else
                {
                    // Anything unrecognised is logged and produces no column.
                    this.Logger.Warn(LogCategory.DataProvider, "AddColumnsR: Can't interpret the property type" + propertyType);                    
                }
                return;
            }
            // Scalar types are stored under the bare property name.
            columns.Add(propertyName, propertyType);
        }

        /// <summary>
        /// Maps each EnumType name to its member names.
        /// </summary>
        private Dictionary<string, List<string>> GetEnumTypes(XPathNavigator navigator)
        {
            var enumTypes = new Dictionary<string, List<string>>();

            var iterator = navigator.Select("//*[local-name() = 'EnumType']");

            while (iterator.MoveNext())
            {
                var name = this.GetAttributesValue(iterator, "Name");

                // Members are gathered by enum name across the whole document, so equal names in
                // two schemas share one list and the second Add throws.
                var iterator2 = navigator.Select(string.Format("//*[local-name()='EnumType' and @Name='{0}']//*[local-name()='Member']", name));

                List<string> values = new List<string>();

                while (iterator2.MoveNext())
                {
                    values.Add(this.GetAttributesValue(iterator2, "Name"));
                }

                enumTypes.Add(name, values);
                this.Logger.Debug(LogCategory.DataProvider, "Enum Type: {0} ({1} members)", name, values.Count);
            }

            return enumTypes;
        }

        /// <summary>
        /// Maps each ComplexType name to its members, starting from the built-in Edm geography and
        /// geometry shapes.
        /// </summary>
        private Dictionary<string, List<EntityProperty>> GetComplexTypes(XPathNavigator navigator)
        {
            var complexTypes = new Dictionary<string, List<EntityProperty>>();

            this.AddComplexEdmTypes(complexTypes);

            var schemaIterator = navigator.Select("//*[local-name() = 'Schema']");
            //Schema Level
            while (schemaIterator.MoveNext())
            {
                string schemaNamespace = this.GetAttributesValue(schemaIterator, "Namespace");
                var entityIterator = schemaIterator.Current.Select("*[local-name() = 'ComplexType']");

                while (entityIterator.MoveNext())
                {
                    string entityName = this.GetAttributesValue(entityIterator, "Name");
                    // The query starts with "//", so it searches the whole document for complex
                    // types of this name, not just the current schema.
                    var propertyNavigatorCollection = schemaIterator.Current.Select(string.Format("//*[local-name()='ComplexType' and @Name='{0}']//*[local-name()='Property']", entityName));

                    List<EntityProperty> propTokens = new List<EntityProperty>();

                    var baseType = this.GetAttributesValue(entityIterator, "BaseType");

                    // A base type's members are copied first, but only if the base was read
                    // earlier in the document.
                    if(baseType != null )
                    {                      
                        baseType = PruneNamespace(baseType, schemaNamespace);
                        if (complexTypes.ContainsKey(baseType))
                            propTokens.AddRange(complexTypes[baseType]);
                    }

                    while (propertyNavigatorCollection.MoveNext())
                    {
                        // Member types are stripped of this schema's namespace.
                        propTokens.Add(new EntityProperty(GetAttributesValue(propertyNavigatorCollection, "Name"), GetAttributesValue(propertyNavigatorCollection, "Type", true, schemaNamespace)));
                    }

                    // Add throws when a complex type name occurs twice or clashes with a built-in
                    // shape.
                    complexTypes.Add(entityName, propTokens);
                    this.Logger.Debug(LogCategory.DataProvider, "Complex Type: {0} ({1} properties)", entityName, propTokens.Count);
                }
            }

            return complexTypes;
        }

        /// <summary>
        /// Registers the GeoJSON-like shapes for the Edm geography and geometry types so their
        /// values can be flattened into columns.
        /// </summary>
        private void AddComplexEdmTypes(Dictionary<string, List<EntityProperty>> complexTypes)
        {
            // When expansion is suppressed these types are not complex types and fall through
            // AddColumnsR as plain Edm columns.
            if (this.SuppressComplexEdmTypeExpansion)
            {
                return;
            }

            // see http://docs.oasis-open.org/odata/odata-csdl-json/v4.01/odata-csdl-json-v4.01.html#sec_Geography

            string[] geometriesSimple = new[]
            {
                "GeographyPoint",
                "GeographyLineString",
                "GeographyPolygon",
                "GeographyMultiPoint",
                "GeographyMultiLineString",
                "GeographyMultiPolygon",
                "GeographyCollection"
            };

            string[] geometriesNamespaced = new[]
            {
                "GeometryPoint",
                "GeometryLineString",
                "GeometryPolygon",
                "GeometryMultiPoint",
                "GeometryMultiLineString",
                "GeometryMultiPolygon",
                "GeometryCollection"
            };

            // Registered under the name "properties", which the crs shape below uses as its member
            // type.
            List<EntityProperty> geometryProperties = new List<EntityProperty>();
            geometryProperties.Add(new EntityProperty("type", "Edm.String"));
            geometryProperties.Add(new EntityProperty("href", "Edm.String"));
            geometryProperties.Add(new EntityProperty("name", "Edm.String"));
            complexTypes.Add("properties", geometryProperties);

            List<EntityProperty> crsProperties = new List<EntityProperty>();
            crsProperties.Add(new EntityProperty("type", "Edm.String"));
            crsProperties.Add(new EntityProperty("properties", "properties"));
            complexTypes.Add("crs", crsProperties);

            List<EntityProperty> geometryPointProperties = new List<EntityProperty>();
            geometryPointProperties.Add(new EntityProperty("type", "Edm.String"));
            geometryPointProperties.Add(new EntityProperty("bbox", "Edm.String"));
            geometryPointProperties.Add(new EntityProperty("crs", "crs"));

            // Copies the three shared members before "coordinates" is added, so point and
            // non-point shapes differ only in that member.
            var geometryCollectionProperties = new List<EntityProperty>(geometryPointProperties);

            // Points get a single string for coordinates; every other shape gets a collection type
            // instead.
            geometryPointProperties.Add(new EntityProperty("coordinates", "Edm.String"));
            geometryCollectionProperties.Add(new EntityProperty("coordinates", "Collection(Edm.String)"));

            complexTypes.Add("Edm.GeographyPoint", geometryPointProperties);
            complexTypes.Add("Edm.GeometryPoint", geometryPointProperties);

            // Loops start at 1 because index 0 is the point type, already added with its own
            // members; all other shapes share one list instance.
            for (int i = 1; i < geometriesSimple.Length; i++)
            {
                complexTypes.Add("Edm." + geometriesSimple[i], geometryCollectionProperties);
            }

            for (int i = 1; i < geometriesNamespaced.Length; i++)
            {
                complexTypes.Add("Edm." + geometriesNamespaced[i], geometryCollectionProperties);
            }
        }

        /// <summary>
        /// Removes "namespace." everywhere in the input, e.g. "Collection(Ns.Order)" with "Ns"
        /// gives "Collection(Order)".
        /// </summary>
        internal string PruneNamespace(string input, string schemaNamespace)
        {
            // Without a schema namespace all known namespaces are removed, longest first.
            if (schemaNamespace == null)
            {
                foreach (var oDataNamespace in _oDataNamespace)
                {
                    input = input.Replace(oDataNamespace + ".", String.Empty);
                }
                return input;
            }
            return input.Replace(schemaNamespace + ".", String.Empty);
        }

        internal bool IsSingleton(string tableName)
        {
            return this._singletones.Contains(tableName);
        }

        #endregion

        #region - dynamic interface -
        
        /// <summary>
        /// Builds a message naming the tables that can act as parent of a child-only table: entity
        /// sets with the recorded parent type that are not child-only themselves.
        /// </summary>
        internal string GetPossibleParentTablesText(string table)
        {
            var tables = new List<string>();

            // The table must be a key of _tablesWithParent, or the indexer throws.
            string ttype = _tablesWithParent[table];

            foreach (KeyValuePair<string, TypeDescription> et in _entitySets)
            {
                if(et.Value.EntityType == ttype)
                {
                    if (!_tablesWithParent.ContainsKey(et.Key))
                    {
                        tables.Add(et.Key);
                    }
                }
            }

            // Three message forms: no possible parent, exactly one parent, or a comma-separated
            // list.
            if(tables.Count == 0)
            {
                return string.Format("'{0}' is avaliable only as a child table.", table);
            }

            if (tables.Count == 1)
            {
                return string.Format("'{0}' is avaliable only as a child of the table '{1}'", table, tables[0]);
            }
            
            return string.Format("'{0}' is avaliable only as a child of following tables: {1}", table, ODataHelpers.ListToSeparatedString(", ", tables));
        }

        internal bool IsTableWithParent(string table)
        {
           return _tablesWithParent.ContainsKey(table);
        }

        internal bool IsComplexType(string type)
        {
            return this._complexTypes.ContainsKey(type);
        }

        /// <summary>
        /// Looks the table up without resetting it, so its cache checksum and parameters stay as
        /// they are.
        /// </summary>
        internal string GetQueryItemsString(string tableName, char separator, bool onlyPrimaryKey)
        {
            var table = this.GetTable(tableName, false);
            return table.GetQueryItemsString(separator, onlyPrimaryKey);
        }

        /// <summary>
        /// Linear search by name; with doReset the table's cache checksum and parameters are
        /// cleared before it is returned.
        /// </summary>
        internal ODataTable GetTable(string tableName, bool doReset)
        {
            foreach (var t in ((IDataProvider)this).Tables)
            {
                if (t.TableName == tableName)
                {
                    if(doReset)
                    {
                        ((ODataTable)t).ResetCacheChecksum();
                        ((ODataTable)t).ResetTableParams();
                    }
                    return (ODataTable)t;
                }
            }

            // Unknown names return null.
            return null;
        }

        /// <summary>
        /// Asks the DefineTable handler once per table name whether to hide it, and reuses that
        /// answer for tables and relations alike.
        /// </summary>
        private bool SuppressAddTableOrRelation(string tableName)
        {
            var suppress = false;

            // Without a handler nothing is suppressed and nothing is cached; with one, an uncached
            // name raises the event with an empty second argument.
            if (this.DefineTable != null && !PassedTables.TryGetValue(tableName, out suppress))
            {
                DefineTableEventArgs e = new DefineTableEventArgs(tableName, String.Empty);
                this.DefineTable(this, e);
                // Caching guarantees the handler sees each name only once during loading.
                PassedTables.Add(tableName, e.Suppress);
                suppress = e.Suppress;
            }

            return suppress;
        }
        #endregion

        #region Optimize

        /// <summary>
        /// Fired when a SetTableParams is found in a file. You can use this event to suppress a table to be used in the LL print job.
        /// If you do not suppress the table, its params can be adjusted in the event that was fired before.
        /// Be careful when using the OnDefineTable event as it will break the live preview in the stand-alone designer.
        /// </summary>
        public event EventHandler<DefineTableEventArgs> DefineTable;

        #endregion

        #region IDisposable

        /// <summary>
        /// Disposes the tables and skips the finalizer, since nothing remains to clean up.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The finalizer passes false, so the tables, which are managed objects, are not touched.
        /// </summary>
        ~ODataDataProvider()
        {
            this.Dispose(false);
        }
        
        /// <summary>
        /// Runs its work only once; later calls do nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!this._disposed)
            {
                // Tables are disposed only on explicit disposal and only if the metadata was
                // loaded.
                if (disposing && _tables != null)
                {
                    foreach (var table in _tables)
                    {
                        ((ODataTable)table).Dispose();
                    }
                }

                this._disposed = true;
            }
        }

        #endregion
    }
}
