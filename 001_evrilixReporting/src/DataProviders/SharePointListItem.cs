/*
 * Presents one SharePoint list item, held as parsed JSON, as a table row whose columns are built
 * from the list's field definitions on the first read and then cached. For each field, the JSON
 * key is derived from the field's metadata. Single values are converted: DateTime fields are
 * parsed, and object values yield their Url or, for image fields, an image fetched through the
 * provider. Multi-value fields are joined into one comma-separated string, with lookup IDs
 * resolved against the provider's other lists, and fields missing from the JSON get a type
 * default. GetChildTable builds a filtered child list from a relation column's value, and
 * SharePointField carries each column's content, metadata and report field type.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System;
using System.Drawing;

namespace evrilix.Reporting.DataProviders
{
    internal class SharePointListItem : ITableRow
    {
        JsonData _data;
        SharePointDataProvider _provider;
        /// <summary>
        /// Field definitions keyed by entity property name; each key is passed on as the column's
        /// EntityPropertyName.
        /// </summary>
        Dictionary<string, SharePointField> _fields;
        /// <summary>
        /// Filled by the first Columns read and returned from then on.
        /// </summary>
        List<ITableColumn> _columns;
        
        public SharePointListItem(JsonData data, Dictionary<string, SharePointField> columns, string tableName, SharePointDataProvider provider)
        {
            _data = data;
            _fields = columns;
            this.TableName = tableName;
            _provider = provider;
        }

        /// <summary>
        /// Parent rows are not supported, and GetParentRow throws.
        /// </summary>
        public bool SupportsGetParentRow => false;
        public string TableName { get; private set; }

        public ReadOnlyCollection<ITableColumn> Columns
        {
            get
            {
                if (_columns != null)
                    return _columns.AsReadOnly();
                _columns = new List<ITableColumn>();
                foreach (var field in _fields)
                {
                    // The JSON key for a relationship field is StaticName plus Id, e.g. Author
                    // becomes AuthorId; other fields use EntityPropertyName. A field with a lookup
                    // list gets a further Id suffix.
                    string fName = string.Empty;
                    if (field.Value.IsRelationship == "true")
                        fName = string.Format("{0}Id", field.Value.StaticName);
                    else
                        fName = field.Value.EntityPropertyName;
                    if (!string.IsNullOrEmpty(field.Value.LookupList))
                        fName = fName + "Id";

                    // A field missing from the JSON, or every field when _data is null, falls
                    // through to the default value added at the end of the loop.
                    if (_data != null && _data.ContainsKey(fName))
                    {
                        if (field.Value.AllowMultipleValues != "true")
                        {
                            string content = string.Empty;
                            object val = null;
                            // A JSON null leaves val null, and the column is still added with that
                            // null content.
                            if (_data[fName] != null)
                            {
                                if (_data[fName].IsObject)
                                {
                                    // An object value is read through its Url member. For image
                                    // fields the image is loaded through the provider; otherwise
                                    // the Url value itself is stored.
                                    val = field.Value.DataType == typeof(System.Drawing.Image) ? _provider.GetImage(_data[fName]["Url"].ToString()) : (object)_data[fName]["Url"];
                                }
                                else
                                {
                                    content = _data[fName] != null ? _data[fName].ToString() : string.Empty;

                                    // Non-object values go through their string form, so only
                                    // DateTime fields are converted and every other type is stored
                                    // as text.
                                    val = DateTimeParse(field.Value.DataType, content);
                                }
                            }
                            _columns.Add(new SharePointField(field.Value.ColumnName, field.Key, field.Value.DataType, val, field.Value.StaticName, field.Value.IsRelationship, field.Value.AllowMultipleValues, field.Value.LookupList, field.Value.LookupField, field.Value.IsHiddenLookup));
                            continue;
                        }
                        else
                        {
                            //this is for multi value fields which are akin to n:m relations           
                            string val = string.Empty;
                            // Only a results array is read. Its elements are appended with a comma
                            // and space between them, e.g. 1, 4, 7.
                            if (_data[fName] != null && _data[fName]["results"] != null && _data[fName]["results"].IsArray)
                            {
                                foreach (var item in _data[fName]["results"])
                                {
                                    if (!string.IsNullOrEmpty(val))
                                        val += ", ";
                                    string content = string.Empty;
                                    if (!string.IsNullOrEmpty(field.Value.LookupList))
                                    {
                                        string lookupListName = string.Empty;
                                        // The lookup list's GUID is matched in _listIds with its
                                        // surrounding braces removed.
                                        if (_provider._listIds.TryGetValue(field.Value.LookupList.TrimStart('{').TrimEnd('}'), out lookupListName))
                                        {
                                            // Resolves the item through the lookup list: it finds
                                            // the row whose ID column's content equals the item,
                                            // then that row's column whose StaticName equals
                                            // LookupField, and appends that column's content.
                                            var field2 = ((IDataProvider)_provider).Tables.Where(t => t.TableName == lookupListName).FirstOrDefault().Rows.Where(r => r.Columns.Where(c => c.ColumnName == "ID").FirstOrDefault().Content.ToString() == item.ToString()).FirstOrDefault().Columns.Where(c => (c as SharePointField).StaticName == field.Value.LookupField).FirstOrDefault();
                                            content = field2.Content.ToString();
                                            val += DateTimeParse(field2.DataType, content);
                                        }
                                    }
                                    else
                                    {
                                        val += DateTimeParse(field.Value.DataType, item.ToString());
                                    }
                                }
                            }
                            _columns.Add(new SharePointField(field.Value.ColumnName, field.Key, field.Value.DataType, val, field.Value.StaticName, field.Value.IsRelationship, field.Value.AllowMultipleValues, field.Value.LookupList, field.Value.LookupField, field.Value.IsHiddenLookup));
                            continue;
                        }
                    }
                    //We do not have any data to replace the field, therefore using default values.
                    _columns.Add(new SharePointField(field.Value.ColumnName, field.Key, field.Value.DataType, ODataHelpers.GetDefaultValueForEdmType(field.Value.DataType.ToString().Replace("System", "Edm"), string.Empty), field.Value.StaticName, field.Value.IsRelationship, field.Value.AllowMultipleValues, field.Value.LookupList, field.Value.LookupField, field.Value.IsHiddenLookup));
                }
                return _columns.AsReadOnly();
            }
        }

        /// <summary>
        /// Parses content only when the type is DateTime, using RoundtripKind so that a trailing Z
        /// or offset sets the Kind. Empty content gives null, and every other type returns the
        /// string unchanged.
        /// </summary>
        private static object DateTimeParse(Type dataType, string content)
        {
            object val = null;
            if (typeof(DateTime).IsAssignableFrom(dataType))
            {
                if (!string.IsNullOrEmpty(content))
                    val = DateTime.Parse(content, null, System.Globalization.DateTimeStyles.RoundtripKind);
                else
                    val = null;
            }
            else
            {
                val = content;
            }

            return val;
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            try
            {
                // The content of the column named by the relation's parent column supplies the
                // keys of the child rows. Null content means the row has no child table.
                var parentColumn = this.Columns.Where(c => c.ColumnName.ToString() == relation.ParentColumnName).FirstOrDefault().Content;
                // A row without a value in the relation column has no child rows.
                if (parentColumn == null) return null;
                List<string> parentValues = new List<string>();
                // Content stored as List<string> supplies several keys. Any other value supplies
                // its string form as the single key.
                if (parentColumn.GetType() == typeof(List<string>))
                    parentValues = parentColumn as List<string>;
                else
                    parentValues.Add(parentColumn.ToString());
                // The cached table for the child name provides the field definitions and JSON data
                // that the filtered list reuses.
                SharePointList list = ((IDataProvider)_provider).GetTable(relation.ChildTableName) as SharePointList;

                return new SharePointList(relation.ChildTableName, _provider, list._fields, list._data, parentValues);
            }
            catch (KeyNotFoundException)
            {
                // A KeyNotFoundException from any of these steps yields null instead of
                // propagating.
                return null;
            }
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Column content plus the SharePoint field metadata that SharePointListItem uses to pick JSON
    /// keys and resolve lookups.
    /// </summary>
    internal class SharePointField : ITableColumn
    {
        public string ColumnName { get; private set; }
        public string EntityPropertyName { get; private set; }
        public Type DataType { get; private set; }
        public object Content { get; private set; }
        /// <summary>
        /// Maps exactly bool, int, decimal and DateTime to report field types. Every other type,
        /// including nullable value types and strings, gives Unknown.
        /// </summary>
        public LlFieldType FieldType
        {
            get
            {
                if (typeof(bool).IsAssignableFrom(DataType))
                    return LlFieldType.Boolean;
                if (typeof(int).IsAssignableFrom(DataType))
                    return LlFieldType.Numeric_Integer;
                if (typeof(decimal).IsAssignableFrom(DataType))
                    return LlFieldType.Numeric;
                if (typeof(DateTime).IsAssignableFrom(DataType))
                    return LlFieldType.Date;
                return LlFieldType.Unknown;
            }
        }
        public string StaticName { get; private set; }
        /// <summary>
        /// Kept as the metadata strings; SharePointListItem compares them against "true".
        /// </summary>
        public string IsRelationship { get; private set; }
        public string AllowMultipleValues { get; private set; } 
        public string FieldTypeKind { get; private set; }
        public string LookupList { get; private set; }
        public string LookupField { get; private set; } 
        public bool IsHiddenLookup { get; private set; }  

        /// <summary>
        /// This short form leaves all the lookup and relationship metadata null and IsHiddenLookup
        /// false.
        /// </summary>
        public SharePointField(string columnName, string entityPropertyName, Type dataType, object content)
        {
            this.ColumnName = columnName;
            this.EntityPropertyName = entityPropertyName;
            this.DataType = dataType;
            this.Content = content;
        }

        public SharePointField(string columnName, string entityPropertyName, Type dataType, object content, string staticName, string isRelationship, string allowMultipleValues, string lookupList, string lookupField, bool isHiddenLookup)
        {
            this.ColumnName = columnName;
            this.EntityPropertyName = entityPropertyName;
            this.DataType = dataType;
            this.Content = content;
            StaticName = staticName;
            IsRelationship = isRelationship;
            AllowMultipleValues = allowMultipleValues;
            LookupList = lookupList;
            // A LookupField of ImnName is stored as UserName, so lookups compare StaticName
            // against UserName instead.
            LookupField = lookupField == "ImnName" ? "UserName" :   lookupField;
            IsHiddenLookup = isHiddenLookup;
        }
    }
}
