/*
 * Represents one XML element as a row of a table. Columns are built lazily on the first read of
 * Columns, from the element's attributes, its child elements that hold only text or nothing, and
 * its own text. Items the provider reports as flat are instead walked recursively and named by
 * dotted paths. Each row then gets a __LL__ID column made of the table's navigation id plus the
 * record number. It is also padded with DBNull columns for names that earlier rows registered in
 * the column cache, so a row that lacks a column seen before still exposes it. GetChildTable opens
 * a related table under this element, or, when the structure is flattened, under a matching node
 * found anywhere below it.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    internal class XmlTableRow : ITableRow
    {
        private XPathNavigator _item;
        private XmlDataProvider _provider;
        private XmlTable _table;

        /// <summary>
        /// 1-based position from XmlEnumerator, used in the row id and in child navigation ids.
        /// </summary>
        private int _record;
        /// <summary>
        /// Null until InitColumns runs; the Columns property triggers it on first access.
        /// </summary>
        private List<ITableColumn> _columns;

        public bool SupportsGetParentRow { get { return false; } }

        public string TableName { get { return _table.TableName; } }

        public XmlTableRow(XmlDataProvider provider, XPathNavigator item, XmlTable table, int record)
        {
            _item = item.Clone();
            _provider = provider;
            _table = table;
            _record = record;
        }

        /// <summary>
        /// Adds columns for a flat node, each named by its dotted path below the row element.
        /// Attributes become path.attribute. Child elements that are not tables of their own are
        /// descended into when they have content or attributes. Empty leaves are added only when
        /// FlattenStructure and RegisterEmptyNodesAsColumnsWhenFlattening are set and
        /// ParseFirstElementOnly is not. Trace, with names unchanged by GetLLSafeEntry: &lt;Address
        /// city='X'&gt;&lt;Street&gt;Main&lt;/Street&gt;&lt;/Address&gt; gives Address.city, plus
        /// Address.Street when FlattenNodesWithNoAttributes is set, else Address.Street followed by
        /// the value field name.
        /// </summary>
        internal void PassFlattenedNode(XPathNavigator navigator, string tableName, string path)
        {
            LlFieldType nodeType = LlFieldType.Unknown;
            // HasAttributes can set nodeType through its ref argument, and that value becomes the
            // field type of this node's attribute and text columns.
            bool nHasAttributes = XmlDataProvider.HasAttributes(navigator, ref nodeType, false);

            if (nHasAttributes)
            {
                XPathNavigator attributeNavigator = navigator.Clone();
                attributeNavigator.MoveToFirstAttribute();
                do
                {
                    string n = _provider.GetLLSafeEntry(attributeNavigator.Name);
                    string namepath = string.IsNullOrEmpty(path) ? n : path + "." + n;
                    if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(namepath))
                    {
                        _columns.Add(new XmlTableColumn(_provider, tableName, namepath, attributeNavigator, nodeType));
                    }
                } while (attributeNavigator.MoveToNextAttribute());
            }

            if (navigator.HasChildren)
            {
                XPathNavigator childNavigator = navigator.Clone();
                childNavigator.MoveToFirstChild();
                do
                {
                    if (childNavigator.NodeType == XPathNodeType.Element)
                    {
                        // A child element whose safe name is a table of the provider is left to
                        // that table and not flattened into this row.
                        if (((IDataProvider)_provider).GetTable(_provider.GetLLSafeEntry(childNavigator.Name)) == null)
                        {
                            string childPath = string.IsNullOrEmpty(path) ? _provider.GetLLSafeEntry(childNavigator.Name) : path + "." + _provider.GetLLSafeEntry(childNavigator.Name);
                            LlFieldType childNodeType = LlFieldType.Unknown;
                            bool cHasAttributes = XmlDataProvider.HasAttributes(childNavigator, ref childNodeType, false);
                            if (childNavigator.HasChildren || cHasAttributes)
                            {
                                PassFlattenedNode(childNavigator, tableName, childPath);
                            }
                            else
                            {
                                if (_provider.FlattenStructure && !_provider.ParseFirstElementOnly && _provider.RegisterEmptyNodesAsColumnsWhenFlattening)
                                {
                                    _columns.Add(new XmlTableColumn(_provider, tableName, childPath, childNavigator, childNodeType));
                                }
                            }
                        }
                    }
                    else if (childNavigator.NodeType == XPathNodeType.Text)
                    {
                        string columnName = string.Empty;
                        // Text becomes a column named by the path itself (or the node name at the
                        // top) only for a node without attributes when
                        // FlattenNodesWithNoAttributes is set; otherwise the value field name is
                        // appended.
                        if (!nHasAttributes && _provider.FlattenNodesWithNoAttributes)
                        {
                            columnName = string.IsNullOrEmpty(path) ? navigator.Name : path;
                        }
                        else
                        {
                            columnName = string.IsNullOrEmpty(path) ? _provider.ValueFieldName : path + "." + _provider.ValueFieldName;
                        }

                        if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(columnName))
                        {
                            _columns.Add(new XmlTableColumn(_provider, tableName, columnName, childNavigator, nodeType));
                        }
                    }
                } while (childNavigator.MoveToNext());
            }
        }

        /// <summary>
        /// When forStructureParsing is true, padding from the cache is skipped, so the row holds
        /// only its own columns and the id column.
        /// </summary>
        internal void InitColumns(bool forStructureParsing)
        {
            _columns = new List<ITableColumn>();

            var navigator = _item.Clone();
            if (_provider.ItemIsFlat(navigator.Name))
            {
                PassFlattenedNode(navigator, TableName, string.Empty);
            }
            else
            {
                LlFieldType nodeType = LlFieldType.Unknown;
                if (XmlDataProvider.HasAttributes(_item, ref nodeType, false))
                {
                    XPathNavigator aItem = _item.Clone();
                    aItem.MoveToFirstAttribute();
                    do
                    {
                        if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(_provider.GetLLSafeEntry(aItem.Name)))
                        {
                            _columns.Add(new XmlTableColumn(_provider, TableName, aItem, nodeType));
                        }
                    } while (aItem.MoveToNextAttribute());
                }

                if (navigator.HasChildren)
                {
                    navigator.MoveToFirstChild();

                    do
                    {
                        nodeType = LlFieldType.Unknown;
                        // Child elements with attributes are skipped here. For the others, leading
                        // comments are passed over. If the first other child is not an element,
                        // such as text, the child becomes a value column. If there is no child or
                        // only comments, it becomes an empty leaf column. If it is an element, the
                        // child holds nested structure and adds no column.
                        if (navigator.NodeType == XPathNodeType.Element && !XmlDataProvider.HasAttributes(navigator, ref nodeType, false))
                        {
                            XPathNavigator grandchildNav = navigator.Clone();

                            bool noGrandchildren = false;
                            bool hasGrandchildren = grandchildNav.HasChildren;
                            if (hasGrandchildren)
                            {
                                grandchildNav.MoveToFirstChild();

                                while (grandchildNav.NodeType == XPathNodeType.Comment)
                                {
                                    if (!grandchildNav.MoveToNext())
                                    {
                                        noGrandchildren = true;
                                        break;
                                    }
                                }

                                if (noGrandchildren == false)
                                {
                                    if (grandchildNav.NodeType != XPathNodeType.Element)
                                    {
                                        if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(navigator.Name))
                                        {
                                            _columns.Add(new XmlTableColumn(_provider, TableName, navigator, nodeType));
                                        }
                                    }
                                }
                            }

                            if (!hasGrandchildren || (hasGrandchildren && noGrandchildren))
                            {
                                if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(navigator.Name))
                                {
                                    // Without a field type from HasAttributes the untyped
                                    // constructor is used; with one, the typed constructor may
                                    // force string content.
                                    if (nodeType == LlFieldType.Unknown)
                                    {
                                        _columns.Add(new XmlTableColumn(_provider, TableName, navigator.Name, navigator));
                                    }
                                    else
                                    {
                                        _columns.Add(new XmlTableColumn(_provider, TableName, navigator, nodeType));
                                    }
                                }
                            }
                        }
                        else if (navigator.NodeType == XPathNodeType.Text)
                        {
                            // Text directly inside the row element is checked against
                            // ValueFieldName, the name that ColumnName falls back to for a
                            // nameless text node.
                            if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(_provider.ValueFieldName))
                            {
                                _columns.Add(new XmlTableColumn(_provider, TableName, navigator, nodeType));
                            }
                        }
                    } while (navigator.MoveToNext());
                }
            }

            // Row id example: table navigation id 'Customers.3' and record 2 give 'Customers.3.2',
            // the same form that GetChildTable passes on and ApplyFilter parses.
            var sb = new StringBuilder();
            sb.Append(_table.NavigationId);
            sb.Append(".");
            sb.Append(_record);

            _columns.Add(new XmlTableColumn(_provider, TableName, "__LL__ID", typeof(string), sb.ToString()));

            // VS2012 aggressively repeats accesses to _columns even during execution of this method,
            // so we have to move that code to the end.
            if (!forStructureParsing)
            {
                // Padding runs only when this row found fewer columns than the table's cache
                // holds. For example, if an earlier row registered Phone and this element has no
                // Phone child, a Phone column with the cached type and DBNull.Value is added.
                // Names are compared as NameTable references, so equal names match as the same
                // string instance.
                int outerColumnCount = _provider.ColumnCache.GetColumnCount(TableName);
                if (outerColumnCount != -1 && _columns.Count < outerColumnCount)
                {
                    foreach (ITableColumn outerColumn in _provider.ColumnCache.GetColumns(TableName))
                    {
                        string name = outerColumn.ColumnName;

                        if (_table.UsedIdentifiers == null || _table.UsedIdentifiers.Contains(name))
                        {
                            object nameRef = _provider.NameTable.Get(name);
                            ITableColumn currentColumn = null;

                            foreach (ITableColumn internalColumn in _columns)
                            {
                                if ((object)_provider.NameTable.Get(internalColumn.ColumnName) == nameRef)
                                {
                                    currentColumn = internalColumn;
                                    break;
                                }
                            }

                            if (currentColumn == null)
                            {
                                _columns.Add(new XmlTableColumn(_provider, TableName, name, outerColumn.DataType, System.DBNull.Value));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The first access builds the columns with padding; each call returns a new read-only
        /// wrapper over the same list.
        /// </summary>
        public ReadOnlyCollection<ITableColumn> Columns
        {
            get
            {
                if (_columns == null)
                {
                    InitColumns(false);
                }
                return _columns.AsReadOnly();
            }
        }

        /// <summary>
        /// Searches depth-first, in document order, for the first descendant whose name equals the
        /// table's element name. It returns the navigator of that element's parent, or null when
        /// none is found. For a Customer row holding Orders/Order, searching for Order returns the
        /// Orders node.
        /// </summary>
        private XPathNavigator GetNavigatorForTable(string tableName, XPathNavigator root)
        {
            XPathNavigator node = root.Clone();
            tableName = _provider.TryGetLLUnSafeEntry(tableName);

            if (node.HasChildren)
            {
                node.MoveToFirstChild();
                do
                {
                    if (node.Name == tableName)
                    {
                        return root;
                    }
                    else
                    {
                        // The recursive call clones the navigator it receives, so this loop can
                        // still move on to the next sibling.
                        XPathNavigator grandchild = GetNavigatorForTable(tableName, node);
                        if (grandchild != null)
                        {
                            return grandchild;
                        }
                    }
                } while (node.MoveToNext());
            }
            return null;
        }

        /// <summary>
        /// The child table's navigation id extends this table's id with this row's record number,
        /// and this row's table becomes its parent, which ApplyFilter later follows.
        /// </summary>
        public ITable GetChildTable(ITableRelation relation)
        {
            if (_provider.FlattenStructure)
            {
                // Find target table in the whole tree and not just the children of the current node
                // Necessary if normal XML to table strucutres are parsed with FlattenStructure enabled
                return new XmlTable(_provider, GetNavigatorForTable(relation.ChildTableName, _item), relation.ChildTableName, string.Format("{0}.{1}", _table.NavigationId, _record), _table);
            }
            else
            {
                // Without flattening, child rows are selected directly under this row's element.
                return new XmlTable(_provider, _item, relation.ChildTableName, string.Format("{0}.{1}", _table.NavigationId, _record), _table);
            }
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new System.NotImplementedException();
        }
    }
}
