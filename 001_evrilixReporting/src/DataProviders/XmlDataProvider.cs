using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;
using System.Collections.ObjectModel;
using System.Security.Permissions;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.XPath;
using System.Threading.Tasks;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    ///   DataProvider for generic Xml serialized object graphs.
    /// </summary>

    [Serializable]
    public sealed class XmlDataProvider : IDataProvider, ICanHandleUsedIdentifiers, ISerializable, IFileList, ISupportsParameters
    {
        private bool _initialized;
        private IXmlNamespaceResolver _resolver;
        FlatItemList _flatItems = new FlatItemList();
        HashSet<string> _nonFlatItems = new HashSet<string>();
        private readonly DefaultParameterBinder _parameterBinder;

        List<ITable> _tables = new List<ITable>();
        List<ITableRelation> _relations = new List<ITableRelation>();
        Dictionary<string, string> _normalizedEntries = new Dictionary<string, string>();
        private string _uri;
        Dictionary<string, FlatItem> _tablesWaitingForParent;

        internal XPathNavigator RootNavigator { get; private set; }

        internal XmlColumnCache ColumnCache { get; private set; }

        internal XmlExpressionCache ExpressionCache { get; private set; }

        internal XmlNameTable NameTable { get; private set; }

        internal string DefaultNamespacePrefix { get; private set; }

        public bool ParseFirstElementOnly { get; set; }

        /// <summary>
        ///   Gets a value indicating, whether the data provider will flatten the data structure it gets through the uri or xml document passed
        ///   to it.
        /// </summary>

        public bool FlattenStructure { get; set; }

        public bool FlattenNodesWithNoAttributes{ get; set; }
            
        private ProvideXPathDocument _provideXPathDocumentCallback { get; set; }

        public bool RegisterEmptyNodesAsColumnsWhenFlattening { get; set; }

        /// <summary>
        ///   Gets or sets the Uri (or filename) to read the XML data from.
        /// </summary>
        /// <remarks>
        ///   The XmlDataProvider uses URIs to refer to web and file resources. 
        ///   What protocols are understood depends on your available .NET list of XmlResolvers. 
        ///   Out of the box, you should be able to access local files, such as "C:\Folder\test.xml", as well as web resources, such as "http://www.foo.bar/test.xml". 
        /// </remarks>
        public string Uri
        {
            get { return _uri; }
            set
            {
                if (_uri == value) return;

                _uri = value;

                if (_provideXPathDocumentCallback != null)
                    this.Document = _provideXPathDocumentCallback(_uri);
                else
                    this.Document = null;

                // refresh the Rows
                foreach (ITable table in ((IDataProvider)this).Tables)
                {
                    IVolatileTable volatile_table = (table as IVolatileTable);
                    if (volatile_table != null)
                        volatile_table.NeedsRefresh = true;
                }

                _initialized = false;
            }
        }

        public IXPathNavigable Document { get; set; }

        public AutoResolveNamespacesMode AutoResolveNamespacesMode { get; set; }

        public string ValueFieldName { get; set; }

        bool IDataProvider.SupportsAnyBaseTable
        {
            get { return false; }
        }

        /// <summary>
        ///   Creates a new instance of the XmlDataProvider class, but does not initialize it.
        /// </summary>
        /// <remarks>
        ///   After using this constructor, you can assign data to this data provider via the Uri property. This could be useful, when the caller still needs to perform some tasks like data validation or querying before the data provider is set ready for use.
        /// </remarks>
        public XmlDataProvider()
        {
            ValueFieldName = "value";
        }

        /// <overloads>Creates a new instance of the XmlDataProvider class.</overloads>
        /// <summary>
        ///   Creates a new instance of the XmlDataProvider class which is linked to a remote datasource.
        /// </summary>
        /// <param name="uri">
        ///   A uri to the xml document. This can be a http url or a relative / 
        ///   absolute file path.
        /// </param>
        /// <param name="provideXPathDocument">
        /// A Method that optionally handles the loading of the URI. This allows performing pre- 
        /// and post-operations on the loaded xml. 
        /// If this parameter is null, the XML is loaded using XmlReader.
        /// </param>
        public XmlDataProvider(string uri, ProvideXPathDocument provideXPathDocument = null)
            : this(uri, null, provideXPathDocument)
        {
        }

        /// <summary>
        ///   Creates a new instance of the XmlDataProvider class which is linked to an XPathNavigable.
        /// </summary>
        /// <param name="document">
        ///   An <see cref="IXPathNavigable"/> that represents the data of the data provider.
        ///   The data structure will be determined from this object.
        /// </param>
        /// <remarks>
        ///   The XmlDataProvider created via this constructor cannot be serialized.
        /// </remarks>
        public XmlDataProvider(IXPathNavigable document)
            : this(document, null)
        {
        }

        XmlDataProvider(string uri, IXmlNamespaceResolver resolver, ProvideXPathDocument provideXPathDocument)
            : this(uri, resolver, string.Empty, provideXPathDocument)
        {
        }

        XmlDataProvider(string uri, IXmlNamespaceResolver resolver, string defaultNamespacePrefix, ProvideXPathDocument provideXPathDocument) : this((IXPathNavigable)null, resolver, defaultNamespacePrefix)
        {
            _uri = uri;
            _provideXPathDocumentCallback = provideXPathDocument;
            _parameterBinder = new DefaultParameterBinder(this);
            if (!_parameterBinder.HasBindings)
            {
                _parameterBinder.BindProperty(null, this, "Uri", Uri);
            }
        }

        XmlDataProvider(IXPathNavigable document, IXmlNamespaceResolver resolver) : this(document, resolver, string.Empty) {}

        XmlDataProvider(IXPathNavigable document, IXmlNamespaceResolver resolver, string defaultNamespacePrefix)
        {
            Document = document;
            DefaultNamespacePrefix = defaultNamespacePrefix;
            _resolver = resolver;
            ValueFieldName = "value";
            AutoResolveNamespacesMode = AutoResolveNamespacesMode.SearchEverywhere;
        }

        internal bool ItemIsFlat(string itemName)
        {
            return _flatItems.ContainsItem(GetLLSafeEntry(itemName));
        }

        IParameterBinder ISupportsParameters.ParameterBinder
        {
            get { return _parameterBinder; }
        }

        bool ISupportsParameters.IsParametrized
        {
            get
            {
                return _parameterBinder != null && _parameterBinder.HasBindings;
            }
        }

        void ISupportsParameters.RefreshParametersForTable(string tableName)
        { }

        #region Serializable support

        /// <summary>
        ///   Implements <see cref="ISerializable"/>.
        /// </summary>
        /// <param name="info">
        ///   The serialization information.
        /// </param>
        /// <param name="context">
        ///   The streaming context for serialization.
        /// </param>
        /// <exception cref="SerializationException">
        ///   Thrown if the streaming does not support serialization, because the 
        ///   XmlDataProvider was constructed using an <see cref="IXPathNavigable"/>
        ///   source.
        /// </exception>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (Uri == null && !(Document is ISerializable))
            {
                throw new SerializationException("Serialization cannot be used for XmlDataProvider classes constructed from IXPathNavigable. Use the string constructor overload for the XmlDataProvider or provide an object that also supports ISerializable.");
            }

            info.AddValue("XmlDataProvider.Version", 5);

            info.AddValue("SerializationType", Uri == null ? 0 : 1);
            if (Uri == null)
            {
                info.AddValue("Document", Document, typeof(IXPathNavigable));
            } else
            {
                info.AddValue("Uri", Uri);
            }


            info.AddValue("ParseFirstElementOnly", ParseFirstElementOnly);
            info.AddValue("ValueFieldName", ValueFieldName);
            info.AddValue("FlattenStructure", FlattenStructure);
            info.AddValue("FlattenNodesWithNoAttributes", FlattenNodesWithNoAttributes);
            info.AddValue("AutoResolveNamespacesMode", AutoResolveNamespacesMode);
            info.AddValue("RegisterEmptyNodesAsColumnsWhenFlattening", RegisterEmptyNodesAsColumnsWhenFlattening);
        }

        /// <summary>
        ///   Instantiates a new XmlDataProvider class using a serialization
        ///   stream.
        /// </summary>
        /// <param name="info">
        ///   The serialization information to use.
        /// </param>
        /// <param name="context">
        ///   The streaming context to use.
        /// </param>
        /// <exception cref="SerializationException">
        ///   Thrown when a serialized XmlDataProvider couldn't be read or is looking strange.
        /// </exception>
        private XmlDataProvider(SerializationInfo info, StreamingContext context)
        {
            int xmlDataProviderVersion = info.GetInt32("XmlDataProvider.Version");

            if (xmlDataProviderVersion >= 1)
            {
                int serializationType = info.GetInt32("SerializationType");

                switch (serializationType)
                {
                    case 0:
                        Document = (IXPathNavigable)info.GetValue("Document", typeof(IXPathNavigable));
                        break;
                    case 1:
                        Uri = info.GetString("Uri");
                        break;
                    default:
                        throw new SerializationException("Invalid or unknown SerializationType value.");
                }

                ParseFirstElementOnly = info.GetBoolean("ParseFirstElementOnly");
                ValueFieldName = info.GetString("ValueFieldName");
            }

            if (xmlDataProviderVersion >= 2)
            {
                FlattenStructure = info.GetBoolean("FlattenStructure");
            }

            if (xmlDataProviderVersion >= 3)
            {
                FlattenNodesWithNoAttributes = info.GetBoolean("FlattenNodesWithNoAttributes");
            }

            if (xmlDataProviderVersion >= 4)
            {
                AutoResolveNamespacesMode = (AutoResolveNamespacesMode)info.GetInt32("AutoResolveNamespacesMode");
            }

            if (xmlDataProviderVersion >= 5)
            {
                RegisterEmptyNodesAsColumnsWhenFlattening = info.GetBoolean("RegisterEmptyNodesAsColumnsWhenFlattening");
            }
        }

        #endregion

        internal static bool HasAttributes(XPathNavigator item, ref LlFieldType fieldType, bool ignoreFieldTypeParsing)
        {
            // Check the item for attributes.
            bool isEmptyNode = true;
            if (item.HasAttributes)
            {
                int count = 0;
                XPathNavigator navigator2 = item.Clone();
                navigator2.MoveToFirstAttribute();
                do
                {
                    count++;
                }
                while ((count <= 1) && navigator2.MoveToNextAttribute());


                string strFieldType = item.GetAttribute("lltype", String.Empty);
                if (count == 1 && !string.IsNullOrEmpty(strFieldType)) 
                {
                    isEmptyNode = false;
                    if (!ignoreFieldTypeParsing)
                    {
                        try
                        {
                            fieldType = (LlFieldType)Enum.Parse(typeof(LlFieldType), strFieldType, true);
                        }
                        catch (ArgumentNullException)
                        {
                            fieldType = LlFieldType.Unknown;
                        }
                        catch (ArgumentException)
                        {
                            fieldType = LlFieldType.Unknown;
                        }
                    }
                }
            } else isEmptyNode = false;

            return isEmptyNode; 
        }

        private void Init()
        {
            if (_initialized) return;

            if (Document == null)
            {
                if (!string.IsNullOrEmpty(Uri))
                {
                    XmlReader reader = XmlReader.Create(Uri, new XmlReaderSettings().SetToDefaultXmlReaderSettings());

                    Document = new XPathDocument(reader);
                }
                else
                {
                    throw new LL_NoData_Exception("Pass either a valid uri or a valid document");
                }
            }
            _initialized = true;

            XPathNavigator nav = Document.CreateNavigator();

            NameTable = nav.NameTable;
            nav.MoveToRoot();
            RootNavigator = nav.Clone();

            //Move to the root element
            nav.MoveToFirstChild();

            if (_resolver == null && AutoResolveNamespacesMode != AutoResolveNamespacesMode.None)
            {
                XmlNamespaceManager manager = new XmlNamespaceManager(NameTable);
                _resolver = manager;
                IDictionary<string, string> namespaces =
                    nav.GetNamespacesInScope(XmlNamespaceScope.Local);
                if (namespaces.Keys.Contains(""))
                {
                    manager.AddNamespace("cmbt", namespaces[""]);
                    DefaultNamespacePrefix = "cmbt";
                }

                if (AutoResolveNamespacesMode == AutoResolveNamespacesMode.SearchInFirstElement)
                {
                    AddXmlNamespaces(nav);
                }
            }

            ColumnCache = new XmlColumnCache(this);
            ExpressionCache = new XmlExpressionCache(_resolver);

            _tablesWaitingForParent = new Dictionary<string, FlatItem>();
            BuildDom(nav, RootNavigator, "1");

            if (FlattenStructure)
            {
                foreach (FlatItem item in _flatItems)
                {
                    AddOrUpdateTable(item.TableName, item.ParentItem, item.NavigationId);
                }
            }

            ResolveParentTablesAndDefineRelations();            
        }

        private void AddXmlNamespaces(XPathNavigator nav)
        {
            IDictionary<string, string> namespaces =
                nav.GetNamespacesInScope(XmlNamespaceScope.Local);
            foreach (KeyValuePair<string, string> pair in namespaces)
            {
                (_resolver as XmlNamespaceManager).AddNamespace(pair.Key, pair.Value);
            }
        }

        internal string TryGetLLUnSafeEntry(string entry)
        {
            foreach(KeyValuePair<string, string> pair in _normalizedEntries)
            {
                if (pair.Value == entry)
                    return pair.Key;
            }
            return entry;
        }
        internal string GetLLSafeEntry(string entry)
        {
            if (entry.IndexOf(':') != -1)
            {
                string safeEntry;
                if (!_normalizedEntries.TryGetValue(entry, out safeEntry))
                {
                    safeEntry = entry.Replace(":", "_");
                    _normalizedEntries[entry] = safeEntry;
                }
                return safeEntry;
            }
            return entry;
        }

        private void AddOrUpdateTable(string tableName, XPathNavigator parentItem, string navigationId)
        {
            tableName = GetLLSafeEntry(tableName);
            string entryKey = parentItem.Name + "->" + tableName;
            XmlTable table = ((IDataProvider)this).GetTable(tableName) as XmlTable;

            if (table == null)
            {
                //new table so build the complete dataset and create the base rows
                table = new XmlTable(this, parentItem, tableName, navigationId, null);
                _tables.Add(table);
            }
            else if (((IVolatileTable)table).NeedsRefresh)
            {
                _tables.Remove(table);
                table = new XmlTable(this, parentItem, tableName, navigationId, null);
                _tables.Add(table);
            } 
            else if (!ParseFirstElementOnly)
            {
                table = new XmlTable(this, parentItem, tableName, navigationId, null);
                Parallel.ForEach(table.Rows, row =>
                {
                    ((XmlTableRow)row).InitColumns(true);
                });
            }

            if (!_tablesWaitingForParent.ContainsKey(entryKey))
            {
                _tablesWaitingForParent.Add(
                    entryKey,
                    new FlatItem
                    {
                        TableName = tableName,
                        ParentItem = parentItem,
                        NavigationId = navigationId
                    });
            }
        }

        private void ResolveParentTablesAndDefineRelations()
        {
            foreach (FlatItem entry in _tablesWaitingForParent.Values)
            {
                XmlTable currentTable = (XmlTable)_tables.Find(table => table.TableName == entry.TableName);
                if (currentTable == null) {
                    throw new NotImplementedException("Unexpected state in ResolveParentTablesAndDefineRelations(): currentTable is null. This is a bug in the XmlDataProvider");
                }

                XmlTable parentTable = null;

                bool isRootNode = entry.ParentItem.NodeType == XPathNodeType.Root;

                string parentName = isRootNode ? string.Empty : GetLLSafeEntry(entry.ParentItem.Name);

                if (!isRootNode) 
                    parentTable = ((IDataProvider)this).GetTable(parentName) as XmlTable;

                //Search hierarchically for grandparents etc. if none can be assigned to their parent, e.g. if Flatten=true
                if (parentTable == null && !isRootNode && FlattenStructure)
                {
                    XPathNavigator parentClone = entry.ParentItem.Clone();
                    while (parentClone.MoveToParent() && parentTable == null)
                    {
                        parentTable = ((IDataProvider)this).GetTable(parentClone.Name) as XmlTable;
                        if (parentTable != null) {
                            currentTable.ParentTable = parentTable;
                            parentName = parentClone.Name;
                            break;
                        }
                    }
                }

                if (!String.IsNullOrEmpty(parentName))
                {
                    currentTable.ParentTable = parentTable;

                    string relationName = parentName + "2" + currentTable.TableName;

                    if (((IDataProvider)this).GetRelation(relationName) == null)
                    {
                        _relations.Add(new XmlTableRelation(parentName, currentTable.TableName, relationName));
                    }
                }
            }

            _tablesWaitingForParent.Clear();
        }

        /// <summary>
        /// Determines if a node is flattable recursively.
        /// </summary>
        /// <param name="item">The element.</param>
        /// <param name="checkNextSiblingNode">Determines if next sibling node should be checked.</param>
        /// <param name="navigationId">identifier of variable</param>
        internal bool IsFlattable(XPathNavigator item, bool checkNextSiblingNode, string navigationId)
        {

            XPathNavigator clone1 = item.Clone();

            if (!FlattenStructure || _nonFlatItems.Contains(clone1.Name))
            {
                return false;
            }

            if (clone1.NodeType != XPathNodeType.Element)
            {
                return true;
            }

            if (checkNextSiblingNode)
            {
                XPathNavigator clone2 = item.Clone();

                if (clone2.MoveToNext())
                {
                    if (clone2.Name == clone1.Name)
                    {
                        return false;
                    }

                    if (this.IsFlattable(clone2, true, navigationId))
                    {
                        return true;
                    }

                    // move to parent node, build DOM
                    XPathNavigator clone3 = clone2.Clone();

                    clone3.MoveToParent();
                    BuildDom(clone2, clone3, navigationId + ".1");
                }
            }

            if (!clone1.HasChildren)
            {
                return true;
            }

            XPathNavigator firstChild = clone1.Clone();
            firstChild.MoveToFirstChild();

            return this.IsFlattable(firstChild, true, navigationId);
        }

        private void BuildDom(XPathNavigator item, XPathNavigator parentItem, string navigationId)
        {
            do
            {
                string name = GetLLSafeEntry(item.Name);

                if (item.NodeType == XPathNodeType.Element)
                {
                    if (AutoResolveNamespacesMode == AutoResolveNamespacesMode.SearchEverywhere)
                    {
                        AddXmlNamespaces(item);
                    }
                    bool preFlattable = IsFlattable(item, false, navigationId);
                    // ask the user how to treat this node type in ListLabel
                    if (OnGetNodeType(item, preFlattable ? NodeType.Table : NodeType.Flat) == NodeType.Table)
                    {
                        _flatItems.AddItem(name, parentItem, navigationId);
                    }
                    else
                    {
                        // the node is not flat: drop any earlier flat registration
                       while (_flatItems.ContainsItem(name))
                            _flatItems.RemoveItem(name);

                        _nonFlatItems.Add(name);
                        LlFieldType nodeFieldType = LlFieldType.Unknown;

                        if (item.HasChildren)
                        {
                            XPathNavigator firstChildItem = item.Clone();
                            firstChildItem.MoveToFirstChild();
                            // find the first real element - skip comments
                            while (firstChildItem.NodeType == XPathNodeType.Comment)
                                if (!firstChildItem.MoveToNext()) break;

                            bool isTable = firstChildItem.NodeType == XPathNodeType.Element || HasAttributes(item, ref nodeFieldType, true);
                            if (!isTable)
                            {
                                // Check siblings
                                XPathNavigator siblingItem = item.Clone();
                                if (siblingItem.MoveToNext())
                                {
                                    isTable = (siblingItem.Name == item.Name);
                                }
                            }
                            if (isTable)
                            {
                                AddOrUpdateTable(name, parentItem, navigationId);

                                do
                                {
                                    if (firstChildItem.NodeType != XPathNodeType.Comment)
                                    {
                                        BuildDom(firstChildItem.Clone(), item, navigationId + ".1");
                                    }
                                } while (firstChildItem.MoveToNext());
                            }
                        }
                        else if (HasAttributes(item, ref nodeFieldType, true))
                        {
                            AddOrUpdateTable(name, parentItem, navigationId);
                        }                        
                    }
                }                
            } while (parentItem.NodeType == XPathNodeType.Root && item.MoveToNext());
        }

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                Init();
                return _tables.AsReadOnly();
            }
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                Init();
                return _relations.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            Init();
            foreach (ITable table in ((IDataProvider)this).Tables)
            {
                if (table.TableName == tableName)
                {
                    return table;
                }
            }
            return null;
        }
        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            foreach (ITableRelation rel in ((IDataProvider)this).Relations)
            {
                if (rel.RelationName == relationName)
                {
                    return rel;
                }
            }
            return null;
        }


        /// <summary>
        /// Delegate definition for additional XML preprocessing.
        /// </summary>
        public delegate IXPathNavigable ProvideXPathDocument(string uri);

        /// <summary>
        /// Event is raised before a node's content is parsed. A handler can supply the parsed 
        /// type and content itself and skip the default processing.
        /// </summary>
        public event EventHandler<PreParseXPathNavigatorEventArgs> PreParseXPathNavigator;
        /// <summary>
        /// Event is thrown to read the node type explicitly. Without this event, the node type 
        /// is guessed from the analysis of the node's content.
        /// </summary>
        public event EventHandler<GetNodeTypeEventArgs> GetNodeType;

        internal bool OnPreParseXPathNavigator(XPathNavigator navigator, ref Type parsedType, ref Object parsedContent)
        {
            if (PreParseXPathNavigator != null)
            {
                PreParseXPathNavigatorEventArgs e = new PreParseXPathNavigatorEventArgs(navigator);
                PreParseXPathNavigator(this, e);

                if (e.SkipDefaultProcessing)
                {
                    parsedType = e.ParsedType;
                    parsedContent = e.ParsedContent;
                }
                return e.SkipDefaultProcessing;
            }

            return false;
        }

        internal NodeType OnGetNodeType(XPathNavigator node, NodeType defaultNodeType)
        {
            if (GetNodeType != null)
            {
                GetNodeTypeEventArgs e = new GetNodeTypeEventArgs(node, defaultNodeType);
                GetNodeType(this, e);
                return e.NodeType;
            }

            return defaultNodeType;
        }

        void ICanHandleUsedIdentifiers.SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            UsedIdentifierHelper usedIdentifierHelper = new UsedIdentifierHelper(identifiers);

            foreach (ITable table in _tables)
            {
                ReadOnlyCollection<string> tableIdentifiers = usedIdentifierHelper.GetIdentifiersForTable(this, table.TableName, false);
                if (tableIdentifiers.Count > 0)
                    (table as XmlTable).SetUsedIdentifiers(tableIdentifiers);
            }
        }

        #region IFileList Members

        ///<summary>
        ///Returns a list of file names referenced by the repository. 
        ///This is a helper method for the ListLabelDesigner.
        ///</summary>
        public ReadOnlyCollection<string> GetFileList()
        {
            if (Uri == null) return null; // file is not referenced by file name

            return new List<string>(new string[] { Uri }).AsReadOnly();;
        }

        ///<summary>
        ///Assigns a new file name (or list of file names) to a repository.
        ///This is a helper method for the ListLabelDesigner.
        ///</summary>
        public void SetFileList(ReadOnlyCollection<string> fileList)
        {
            Uri = fileList[0];
        }

        #endregion
    }
}
