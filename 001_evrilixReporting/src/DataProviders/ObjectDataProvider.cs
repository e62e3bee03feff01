/*
 * Turns an object graph into report tables in one pass in the constructor: starting from the root
 * item type, property descriptors are walked recursively into ObjectTableDefinitions, and each
 * collection property becomes a child definition with a relation. Tables and GetTable then create
 * new ObjectTable instances on every call, and their rows are enumerated from the root items only
 * when read. A child table used as a base table contains the child items of all parent rows, while
 * ObjectTableRow.GetChildTable returns only the items of that one row. Relations carry no column
 * names; parent and child are linked only by object nesting, and each child row keeps a reference
 * to its parent row.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Serves an object, a list of objects or a data-bound list (DataView, ITypedList) as tables: the simple
    /// properties of the items are the columns (properties of a nested object as "Property.SubProperty"),
    /// every property holding a collection becomes a child table with a relation from the item's table.
    /// </summary>
    public class ObjectDataProvider : IDataProvider
    {
        /// <summary>
        /// Filled by AddDefinition in creation order: the root first, then each child before its
        /// own children, depth-first.
        /// </summary>
        private readonly List<ObjectTableDefinition> _definitions = new List<ObjectTableDefinition>();
        private readonly List<ITableRelation> _relations = new List<ITableRelation>();
        private readonly ObjectTableDefinition _root;
        private readonly IEnumerable _rootItems;

        /// <summary>Initializes a new instance of the <see cref="ObjectDataProvider"/> class for an object or a list of objects.</summary>
        public ObjectDataProvider(object obj) : this(obj, 10)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="ObjectDataProvider"/> class; child collections are followed <paramref name="maximumRecursionDepth"/> levels deep.</summary>
        public ObjectDataProvider(object obj, int maximumRecursionDepth)
        {
            if (obj == null)
            {
                throw new ArgumentNullException(nameof(obj));
            }
            MaximumRecursionDepth = maximumRecursionDepth;
            // A string is enumerable but is treated as a single object. Any other non-enumerable
            // object is wrapped in a one-element array, so it becomes a table with one row.
            _rootItems = obj is IEnumerable enumerable && !(obj is string) ? enumerable : new[] { obj };
            PropertyDescriptorCollection properties;
            string name;
            // A data-bound list such as a DataView supplies its own property descriptors and list
            // name.
            if (_rootItems is ITypedList typedList)
            {
                properties = typedList.GetItemProperties(null);
                name = typedList.GetListName(null);
            }
            else
            {
                // The item type comes from an implemented IEnumerable<T>, otherwise from the
                // runtime type of the first item, otherwise it is object. It is used here for the
                // table name and for the properties only when the list is empty.
                Type itemType = GetItemType(_rootItems.GetType()) ?? _rootItems.Cast<object>().FirstOrDefault()?.GetType() ?? typeof(object);
                object first = _rootItems.Cast<object>().FirstOrDefault();
                // Properties are taken from an actual item when one exists, so descriptors that a
                // type supplies per instance are included.
                properties = first != null ? TypeDescriptor.GetProperties(first) : TypeDescriptor.GetProperties(itemType);
                name = itemType.Name;
            }
            // An empty list name falls back to "Table". The root is created at depth 0.
            _root = AddDefinition(string.IsNullOrEmpty(name) ? "Table" : name, properties, null, 0);
        }

        /// <summary>Gets how many levels of child collections become tables.</summary>
        public int MaximumRecursionDepth { get; }

        public bool SupportsAnyBaseTable => true;

        /// <summary>
        /// Nothing is cached: each access builds new tables, and their rows are enumerated again
        /// when read.
        /// </summary>
        public ReadOnlyCollection<ITable> Tables => _definitions.Select(d => (ITable)new ObjectTable(d, AllItems(d))).ToList().AsReadOnly();

        public ReadOnlyCollection<ITableRelation> Relations => _relations.AsReadOnly();

        public ITable GetTable(string tableName)
        {
            ObjectTableDefinition definition = _definitions.Find(d => d.Name == tableName);
            return definition == null ? null : new ObjectTable(definition, AllItems(definition));
        }

        public ITableRelation GetRelation(string relationName)
        {
            return _relations.Find(r => r.RelationName == relationName);
        }

        /// <summary>The rows of a table as base table: for a child table the items of all parents.</summary>
        private IEnumerable<ObjectTableRow> AllItems(ObjectTableDefinition definition)
        {
            if (definition.Parent == null)
            {
                // Root rows have no parent row, so GetParentRow returns null for them.
                return _rootItems.Cast<object>().Select(item => new ObjectTableRow(definition, item, null));
            }
            // Builds the rows of each ancestor table and flattens their child rows. For Customer
            // items with an Orders collection, the Orders base table holds the orders of every
            // customer, and each order row keeps its customer row as parent.
            return AllItems(definition.Parent).SelectMany(parentRow => parentRow.ChildRows(definition));
        }

        private ObjectTableDefinition AddDefinition(string name, PropertyDescriptorCollection properties, ObjectTableDefinition parent, int depth)
        {
            string uniqueName = name;
            // Repeated names get a counter suffix: if "Items" exists, the next one is "Items1",
            // then "Items2", and so on.
            for (int i = 1; _definitions.Exists(d => d.Name == uniqueName); i++)
            {
                uniqueName = name + i;
            }
            var definition = new ObjectTableDefinition(uniqueName, parent);
            // The definition is added before its children are created, so its name already takes
            // part in their uniqueness check and it comes before them in the list.
            _definitions.Add(definition);
            foreach (PropertyDescriptor property in properties)
            {
                // Simple types are checked first, so string and byte[] become columns even though
                // they are enumerable. Other collections become child tables. Any other object
                // contributes its simple properties as "Property.Sub" columns, one level deep; its
                // non-simple properties are dropped.
                if (IsSimple(property.PropertyType))
                {
                    definition.Columns.Add(new ObjectColumnDefinition(property.Name, property, null));
                }
                else if (typeof(IEnumerable).IsAssignableFrom(property.PropertyType))
                {
                    // Collections below the depth limit are skipped entirely and produce neither a
                    // column nor a table. With a limit of 0 only the root table exists.
                    if (depth < MaximumRecursionDepth)
                    {
                        Type childType = GetItemType(property.PropertyType) ?? typeof(object);
                        // A collection that is ITypedList, or whose element type is unknown, gets
                        // a child table with no columns. Otherwise the columns come from the
                        // static element type, not from the runtime type of the items.
                        PropertyDescriptorCollection childProperties = typeof(ITypedList).IsAssignableFrom(property.PropertyType) || childType == typeof(object) ? null : TypeDescriptor.GetProperties(childType);
                        ObjectTableDefinition child = AddDefinition(property.Name, childProperties ?? new PropertyDescriptorCollection(null), definition, depth + 1);
                        definition.Children.Add(new KeyValuePair<PropertyDescriptor, ObjectTableDefinition>(property, child));
                        // The relation name is the parent name, "2" and the child name, for
                        // example "Customer2Orders".
                        _relations.Add(new ObjectTableRelation(definition.Name + "2" + child.Name, definition.Name, child.Name));
                    }
                }
                else
                {
                    foreach (PropertyDescriptor sub in TypeDescriptor.GetProperties(property.PropertyType))
                    {
                        if (IsSimple(sub.PropertyType))
                        {
                            definition.Columns.Add(new ObjectColumnDefinition(property.Name + "." + sub.Name, sub, property));
                        }
                    }
                }
            }
            return definition;
        }

        private static bool IsSimple(Type type)
        {
            // Nullable types count as their underlying type. Object counts as simple, so
            // object-typed properties become columns. Image is compared by exact type, so a
            // derived image type does not match.
            type = Nullable.GetUnderlyingType(type) ?? type;
            return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime)
                || type == typeof(DateTimeOffset) || type == typeof(TimeSpan) || type == typeof(Guid) || type == typeof(byte[]) || type == typeof(System.Drawing.Image) || type == typeof(object);
        }

        private static Type GetItemType(Type listType)
        {
            // Arrays give their element type. Otherwise the type itself or the first
            // IEnumerable<T> interface returned by GetInterfaces gives T. A non-generic collection
            // gives null.
            if (listType.IsArray)
            {
                return listType.GetElementType();
            }
            Type enumerable = listType.IsGenericType && listType.GetGenericTypeDefinition() == typeof(IEnumerable<>)
                ? listType : listType.GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            return enumerable?.GetGenericArguments()[0];
        }
    }

    internal sealed class ObjectTableDefinition
    {
        public ObjectTableDefinition(string name, ObjectTableDefinition parent)
        {
            Name = name;
            Parent = parent;
        }

        public string Name { get; }
        public ObjectTableDefinition Parent { get; }
        public List<ObjectColumnDefinition> Columns { get; } = new List<ObjectColumnDefinition>();
        public List<KeyValuePair<PropertyDescriptor, ObjectTableDefinition>> Children { get; } = new List<KeyValuePair<PropertyDescriptor, ObjectTableDefinition>>();
    }

    internal sealed class ObjectColumnDefinition
    {
        private readonly PropertyDescriptor _property;
        private readonly PropertyDescriptor _owner;

        /// <summary>
        /// The owner is set only for flattened "Property.Sub" columns; the property is then read
        /// from the owner's value rather than from the item.
        /// </summary>
        public ObjectColumnDefinition(string name, PropertyDescriptor property, PropertyDescriptor owner)
        {
            Name = name;
            _property = property;
            _owner = owner;
        }

        public string Name { get; }
        /// <summary>
        /// Nullable is unwrapped, so an int? property reports int.
        /// </summary>
        public Type DataType => Nullable.GetUnderlyingType(_property.PropertyType) ?? _property.PropertyType;

        public object GetValue(object item)
        {
            object target = _owner == null ? item : _owner.GetValue(item);
            // A null owner value yields null instead of reading the sub-property.
            return target == null ? null : _property.GetValue(target);
        }
    }

    internal sealed class ObjectTableRelation : ITableRelation
    {
        public ObjectTableRelation(string relationName, string parentTableName, string childTableName)
        {
            RelationName = relationName;
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
        }

        public string RelationName { get; }
        /// <summary>
        /// Both column names are always empty because the link is object nesting;
        /// ObjectTableRow.GetChildTable resolves it by child table name alone.
        /// </summary>
        public string ParentColumnName => string.Empty;
        public string ChildColumnName => string.Empty;
        public string ParentTableName { get; }
        public string ChildTableName { get; }
    }

    internal sealed class ObjectTable : ITable
    {
        private readonly ObjectTableDefinition _definition;
        private readonly IEnumerable<ObjectTableRow> _rows;
        private string _sort;

        public ObjectTable(ObjectTableDefinition definition, IEnumerable<ObjectTableRow> rows)
        {
            _definition = definition;
            _rows = rows;
        }

        public bool SupportsCount => true;
        public bool SupportsSorting => true;
        public bool SupportsAdvancedSorting => false;
        public bool SupportsFiltering => false;
        /// <summary>
        /// Counting enumerates every row; for a child base table this rebuilds all parent rows too.
        /// </summary>
        public int Count => _rows.Count();
        public string TableName => _definition.Name;

        /// <summary>
        /// Each column appears twice, once as "Name ASC" and once as "Name DESC".
        /// </summary>
        public ReadOnlyCollection<string> SortDescriptions =>
            _definition.Columns.SelectMany(c => new[] { c.Name + " ASC", c.Name + " DESC" }).ToList().AsReadOnly();

        public ITableRow SchemaRow => new ObjectTableRow(_definition, null, null);

        public IEnumerable<ITableRow> Rows
        {
            get
            {
                IEnumerable<ObjectTableRow> rows = _rows;
                if (!string.IsNullOrEmpty(_sort))
                {
                    // The column name is the text before the last space, so "Name DESC" gives
                    // "Name"; text without a space is taken whole and sorted ascending. An unknown
                    // column name leaves the rows unsorted.
                    bool descending = _sort.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase);
                    string columnName = _sort.Substring(0, _sort.LastIndexOf(' ') < 0 ? _sort.Length : _sort.LastIndexOf(' '));
                    ObjectColumnDefinition column = _definition.Columns.Find(c => c.Name == columnName);
                    if (column != null)
                    {
                        // Sorting happens at enumeration with the default comparer on the raw
                        // values, so the values of one column must be comparable with each other;
                        // null values sort first.
                        rows = descending ? rows.OrderByDescending(r => r.Item == null ? null : column.GetValue(r.Item)) : rows.OrderBy(r => r.Item == null ? null : column.GetValue(r.Item));
                    }
                }
                return rows.Cast<ITableRow>();
            }
        }

        /// <summary>Sorts by one of <see cref="SortDescriptions"/> ("Column ASC" or "Column DESC").</summary>
        public void ApplySort(string sortDescription)
        {
            _sort = sortDescription;
        }

        public void ApplyFilter(string filter)
        {
            // Always throws, which matches SupportsFiltering being false.
            throw new NotSupportedException();
        }
    }

    internal sealed class ObjectTableRow : ITableRow
    {
        private readonly ObjectTableDefinition _definition;
        private readonly ObjectTableRow _parent;

        /// <summary>
        /// A null item makes this the schema row: its column values are null and it has no child
        /// rows.
        /// </summary>
        public ObjectTableRow(ObjectTableDefinition definition, object item, ObjectTableRow parent)
        {
            _definition = definition;
            Item = item;
            _parent = parent;
        }

        public object Item { get; }
        public string TableName => _definition.Name;
        public bool SupportsGetParentRow => _parent != null;

        /// <summary>
        /// Values are read through the descriptors each time Columns is accessed, so they reflect
        /// the item's current state.
        /// </summary>
        public ReadOnlyCollection<ITableColumn> Columns =>
            _definition.Columns.Select(c => (ITableColumn)new TrivialTableColumn(c.Name, c.DataType, Item == null ? null : c.GetValue(Item), LlFieldType.Unknown)).ToList().AsReadOnly();

        internal IEnumerable<ObjectTableRow> ChildRows(ObjectTableDefinition child)
        {
            if (Item == null)
            {
                return Enumerable.Empty<ObjectTableRow>();
            }
            // The definition must be one of this row's children; First throws otherwise.
            PropertyDescriptor property = _definition.Children.First(c => c.Value == child).Key;
            var items = property.GetValue(Item) as IEnumerable;
            // A null collection yields no rows. The list is materialized so that each child row is
            // created once per call and points back to this row.
            return items == null ? Enumerable.Empty<ObjectTableRow>() : items.Cast<object>().Select(i => new ObjectTableRow(child, i, this)).ToList();
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            // The child is found by table name among this definition's children; null if none
            // matches.
            ObjectTableDefinition child = _definition.Children.Select(c => c.Value).FirstOrDefault(d => d.Name == relation.ChildTableName);
            return child == null ? null : new ObjectTable(child, ChildRows(child));
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            // Only the immediate parent is returned, and only when its table name matches the
            // relation's parent table.
            return _parent != null && _parent.TableName == relation.ParentTableName ? _parent : null;
        }
    }
}
