/*
 * Types that describe OData metadata and turn it into report tables. TypeDescription holds one
 * entity type's key, its column map from name to EDM type string, its path and base type.
 * SelectExpandNode folds dotted column paths into one nested $expand/$select string. ODataTableRow
 * builds one ODataTableColumn per entry of a column map, using the given values or, when none are
 * given, design default values. GetChildTable hands this row's key values to the provider's child
 * table, so the child rows come from the parent query.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>An entity type of the OData metadata: key, columns (name to EDM type) and navigation properties.</summary>
    [DebuggerDisplay("{EntityType} Key: {PrimaryKey}")]
    internal class TypeDescription
    {
        /// <summary>
        /// The columns dictionary is stored by reference, so later changes to it by the caller show
        /// up here. The two lists always start empty and are filled after construction.
        /// </summary>
        public TypeDescription(string entityType, string primaryKey, Dictionary<string, string> columns, string tablePath, string baseType)
        {
            EntityType = entityType;
            PrimaryKey = primaryKey;
            Columns = columns;
            TablePath = tablePath;
            BaseType = baseType;
            NavigationProperties = new List<NavigationProperty>();
            ExpandedColumns = new List<string>();
        }

        public string EntityType { get; }
        public string PrimaryKey { get; }
        public Dictionary<string, string> Columns { get; }
        public string TablePath { get; }
        public string BaseType { get; }
        /// <summary>
        /// Settable after construction, unlike the other scalar properties; Clone carries it over.
        /// </summary>
        public string HasStreamColumnName { get; set; }
        public List<NavigationProperty> NavigationProperties { get; }
        public List<string> ExpandedColumns { get; }

        /// <summary>Copy of this type reached under another path.</summary>
        public TypeDescription Clone(string tablePath)
        {
            // The clone gets its own copy of the Columns dictionary, so adding columns to one type
            // does not touch the other.
            var clone = new TypeDescription(EntityType, PrimaryKey, new Dictionary<string, string>(Columns), tablePath, BaseType)
            {
                HasStreamColumnName = HasStreamColumnName
            };
            // Only the references are copied, so both types share the same NavigationProperty
            // objects; changing a settable member such as ChildTable on one shows up on both.
            clone.NavigationProperties.AddRange(NavigationProperties);
            clone.ExpandedColumns.AddRange(ExpandedColumns);
            return clone;
        }

        /// <summary>True if the type named <paramref name="typeName"/> derives (directly or further down) from this type.</summary>
        public bool IsAncestorOf(string typeName, Dictionary<string, TypeDescription> entityTypes)
        {
            // Walks the base-type chain upward from typeName. The visited set ends the loop if the
            // chain forms a cycle, and the loop also ends on a name missing from entityTypes. For
            // example, with A based on B and B based on C, C.IsAncestorOf("A") checks A (base B),
            // then B (base C), and returns true. A type is never its own ancestor.
            var visited = new HashSet<string>();
            while (typeName != null && entityTypes.TryGetValue(typeName, out TypeDescription type) && visited.Add(typeName))
            {
                // A type with no base ends the chain without reaching this type.
                if (string.IsNullOrEmpty(type.BaseType))
                {
                    return false;
                }
                if (type.BaseType == EntityType)
                {
                    return true;
                }
                typeName = type.BaseType;
            }
            return false;
        }

        public override string ToString()
        {
            return EntityType + " (" + Columns.Count + " columns, key " + PrimaryKey + ")";
        }
    }

    /// <summary>A property of a complex type.</summary>
    internal class EntityProperty
    {
        public EntityProperty(string name, string type)
        {
            Name = name;
            Type = type;
        }

        public string Name { get; }
        public string Type { get; }
    }

    /// <summary>A navigation property of an entity type.</summary>
    internal class NavigationProperty
    {
        public NavigationProperty(string childTable, string childType, bool targetsCollection)
        {
            ChildTable = childTable;
            ChildType = childType;
            TargetsCollection = targetsCollection;
        }

        public string Name { get; set; }
        public string ChildTable { get; set; }
        public string ChildType { get; }
        public bool TargetsCollection { get; }
        public string Relationship { get; set; }
        public bool ContainsTarget { get; set; }
    }

    /// <summary>Builds the OData v4 $expand value with nested $select for dotted column paths ("Nav.Sub.Column").</summary>
    internal class SelectExpandNode
    {
        private readonly ODataDataProvider _provider;
        private readonly string _name;
        private readonly List<string> _select = new List<string>();
        private readonly List<SelectExpandNode> _expand = new List<SelectExpandNode>();

        public SelectExpandNode(ODataDataProvider provider) : this(provider, null)
        {
        }

        private SelectExpandNode(ODataDataProvider provider, string name)
        {
            _provider = provider;
            _name = name;
        }

        /// <summary>
        /// Every segment except the last becomes a nested expand node, and the last becomes a
        /// select in the deepest node. AddItem("Orders.Customer.Name") followed by
        /// AddItem("Orders.Id") renders as "Orders($select=Id;$expand=Customer($select=Name))". A
        /// path without a dot lands in the root's select list, which ToString does not output.
        /// </summary>
        public void AddItem(string path)
        {
            string[] parts = path.Split('.');
            SelectExpandNode node = this;
            for (int i = 0; i < parts.Length - 1; i++)
            {
                // When a segment is a complex type, the segment itself is selected in the current
                // node and the rest of the path is dropped.
                if (_provider.IsComplexType(parts[i]))
                {
                    node.AddSelect(parts[i]);
                    return;
                }
                // Reusing a child with the same name merges paths that share a prefix into one
                // expand entry.
                SelectExpandNode child = node._expand.FirstOrDefault(n => n._name == parts[i]);
                if (child == null)
                {
                    child = new SelectExpandNode(_provider, parts[i]);
                    node._expand.Add(child);
                }
                node = child;
            }
            node.AddSelect(parts[parts.Length - 1]);
        }

        private void AddSelect(string column)
        {
            // Duplicates are skipped and first-seen order is kept, so the rendered $select list
            // has no repeats.
            if (!_select.Contains(column))
            {
                _select.Add(column);
            }
        }

        public override string ToString()
        {
            string expand = string.Join(",", _expand.Select(n => n.ToString()));
            // The unnamed root renders only the comma-joined list of its children, without an
            // option name around it.
            if (_name == null)
            {
                return expand;
            }
            var options = new List<string>();
            if (_select.Count > 0)
            {
                options.Add("$select=" + string.Join(",", _select));
            }
            if (expand.Length > 0)
            {
                options.Add("$expand=" + expand);
            }
            // Options are joined with ";" inside parentheses. A node with neither selects nor
            // children renders as its bare name.
            return options.Count == 0 ? _name : _name + "(" + string.Join(";", options) + ")";
        }
    }

    /// <summary>A value of an OData row.</summary>
    [DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}")]
    internal class ODataTableColumn : ITableColumn
    {
        public ODataTableColumn(string columnName, Type dataType, object content)
        {
            ColumnName = columnName;
            DataType = dataType;
            Content = content;
        }

        public string ColumnName { get; }
        public Type DataType { get; }
        public object Content { get; }
        /// <summary>
        /// Always Unknown; the field type is not derived from the EDM type.
        /// </summary>
        public LlFieldType FieldType => LlFieldType.Unknown;
    }

    /// <summary>A row of an OData table; without values it is the schema row with design values.</summary>
    internal class ODataTableRow : ITableRow
    {
        private readonly ODataDataProvider _provider;
        private readonly List<ITableColumn> _columns = new List<ITableColumn>();

        /// <summary>
        /// The schema row: the columns come from the provider's type description and no values are
        /// passed, so every column gets a design default.
        /// </summary>
        public ODataTableRow(string tableName, ODataDataProvider provider)
            : this(tableName, provider, null, provider.GetTypeDescription(tableName).Columns)
        {
        }

        public ODataTableRow(string tableName, ODataDataProvider provider, Dictionary<string, object> values, Dictionary<string, string> columns)
        {
            TableName = tableName;
            _provider = provider;
            foreach (KeyValuePair<string, string> column in columns)
            {
                object content;
                if (values == null)
                {
                    // The default is derived from the column's EDM type string.
                    content = ODataHelpers.GetDefaultValueForEdmType(column.Value, string.Empty);
                }
                else
                {
                    // A column missing from values gets null content. Keys in values that are not
                    // columns are ignored.
                    values.TryGetValue(column.Key, out content);
                }
                // Columns follow the enumeration order of the columns dictionary. DataType is
                // mapped from the EDM type even when the content is null.
                _columns.Add(new ODataTableColumn(column.Key, ODataHelpers.GetClrDataType(column.Value), content));
            }
        }

        public string TableName { get; }
        public bool SupportsGetParentRow => false;
        public ReadOnlyCollection<ITableColumn> Columns => _columns.AsReadOnly();

        /// <summary>
        /// Linear search by exact name; returns null for an unknown column.
        /// </summary>
        public ITableColumn this[string columnName] => _columns.FirstOrDefault(c => c.ColumnName == columnName);

        /// <summary>The child table limited to the rows of this row's key; it is read with the parent query ($expand).</summary>
        public ITable GetChildTable(ITableRelation relation)
        {
            // ParentColumnName may hold several key columns separated by tabs, for example
            // "OrderId\tLine", which gives two values in the same order. A key that is missing
            // from this row, or has null content, becomes a null string.
            string[] keys = relation.ParentColumnName.Split('\t');
            var values = new string[keys.Length];
            for (int i = 0; i < keys.Length; i++)
            {
                values[i] = this[keys[i]]?.Content?.ToString();
            }
            // The child table is fetched with the second argument true and then limited to this
            // row through the relation and the key values.
            ODataTable table = _provider.GetTable(relation.ChildTableName, true);
            table.SetTablePath(relation, values);
            return table;
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            // Always null, which matches SupportsGetParentRow being false.
            return null;
        }
    }
}
