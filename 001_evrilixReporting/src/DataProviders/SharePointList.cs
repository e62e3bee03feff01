/*
 * Loads one SharePoint list as a table and enumerates its items as rows. The main constructor asks
 * the provider for the list's fields as XML and keeps the supported ones, keyed by
 * EntityPropertyName. It collects lookup list ids for the provider and turns relationship fields
 * into provider relations instead of columns, then loads all items as JSON. GetEnumerator wraps
 * the item array in SharePointListItemEnumerator, which builds a SharePointListItem per item from
 * the same field map.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml;

namespace evrilix.Reporting.DataProviders
{
    internal class SharePointList : ITable, IEnumerable<ITableRow>
    {
        private readonly SharePointDataProvider _provider;

        internal Dictionary<string, SharePointField> _fields;

        internal JsonData _data;

        /// <summary>
        /// Ids of lists referenced by lookup fields, with braces removed; the provider reads them
        /// after construction to add the missing lookup tables.
        /// </summary>
        internal List<string> _lookupLists;


        public ITableRow SchemaRow { get; private set; }

        public string OriginalTableName { get; private set; }

        public SharePointList(string listName, SharePointDataProvider provider, bool isHiddenLookup)
        {
            this.OriginalTableName = listName;
            // Replaces /, [ and ] with underscores, so A/B [C] becomes A_B _C_; OriginalTableName
            // keeps the raw title used in requests.
            this.TableName = listName.Replace('/', '_').Replace('[', '_').Replace(']', '_');

            _provider = provider;

            _lookupLists = new List<string>();

            // Fetch list fields & types
            var fieldsResult = _provider.SendRestRequest(string.Format("lists/getByTitle('{0}')/fields", listName.Replace("'", "''")), SharePointResponseType.Xml);
            // The request above doubles single quotes, so a title like It's becomes the OData
            // literal 'It''s'.
            _fields = new Dictionary<string, SharePointField>();

            if (fieldsResult.StartsWith("<"))
            {
                var xDoc = new XmlDocument { XmlResolver = null };
                XmlReader reader = XmlReader.Create(new StringReader(fieldsResult),new XmlReaderSettings().SetToDefaultXmlReaderSettings());
                xDoc.Load(reader);

                var nsmgr = new XmlNamespaceManager(xDoc.NameTable);
                nsmgr.AddNamespace("ns", "http://www.w3.org/2005/Atom");
                nsmgr.AddNamespace("d", "http://schemas.microsoft.com/ado/2007/08/dataservices");
                nsmgr.AddNamespace("m", "http://schemas.microsoft.com/ado/2007/08/dataservices/metadata");

                var xnList = xDoc.GetElementsByTagName("entry");
                foreach (XmlNode node in xnList)
                {
                    var props = node.SelectSingleNode("ns:content", nsmgr);
                    var hiddenNode = props.SelectSingleNode("m:properties/d:Hidden", nsmgr);
                    var readOnlyNode = props.SelectSingleNode("m:properties/d:ReadOnlyField", nsmgr);
                    var typeNode = props.SelectSingleNode("m:properties/d:TypeAsString", nsmgr);
                    var ignoredFieldtypes = new string[] { "Computed", "Attachments", "RelatedItems" };

                    var titleNode = props.SelectSingleNode("m:properties/d:Title", nsmgr);
                    // Skips a field whose title equals the ColumnName of a field already stored.
                    if (!_fields.Values.Any(f => f.ColumnName == titleNode.InnerText))
                    {
                        // A regular field must be visible and writable, and its type must not be
                        // Computed, Attachments or RelatedItems.
                        var supportedFieldtype = hiddenNode != null && hiddenNode.InnerText == "false" && readOnlyNode.InnerText == "false" && !ignoredFieldtypes.Contains(typeNode.InnerText);
                        // Hidden lookup lists keep every field, and the ID field is always kept.
                        if (isHiddenLookup || titleNode.InnerText == "ID" || supportedFieldtype)
                        {
                            var internalNameNode = props.SelectSingleNode("m:properties/d:EntityPropertyName", nsmgr);
                            var fieldTypeNode = props.SelectSingleNode("m:properties/d:FieldTypeKind", nsmgr);
                            var lookupListNode = props.SelectSingleNode("m:properties/d:LookupList", nsmgr);
                            var lookupValueNode = props.SelectSingleNode("m:properties/d:LookupField", nsmgr);
                            var multipleValuesNode = props.SelectSingleNode("m:properties/d:AllowMultipleValues", nsmgr);
                            var isRelationshipNode = props.SelectSingleNode("m:properties/d:IsRelationship", nsmgr);
                            var staticNameNode = props.SelectSingleNode("m:properties/d:StaticName", nsmgr);
                            var urlTypeNode = props.SelectSingleNode("m:properties/d:DisplayFormat", nsmgr);
                            // A missing DisplayFormat counts as 0; the format only changes the
                            // result for URL fields.
                            SharePointUrlFieldFormatType format = (SharePointUrlFieldFormatType)(urlTypeNode != null ? int.Parse(urlTypeNode.InnerText) : 0);

                            if (titleNode != null)
                            {
                                if (lookupListNode != null)
                                {
                                    // Ids come wrapped in braces, which are stripped so they match
                                    // the keys of the provider's _listIds.
                                    string lookupId = lookupListNode.InnerText.TrimStart('{').TrimEnd('}');
                                    if (!string.IsNullOrWhiteSpace(lookupId))
                                    {
                                        _lookupLists.Add(lookupId);
                                    }
                                }
                                // A relationship field becomes a relation, not a column. A field
                                // titled Customer yields CustomerRelation, with this table as
                                // parent through column CustomerId and the lookup table's Id as
                                // child column. If the target is not in _listIds, the field is
                                // dropped.
                                if (isRelationshipNode != null && isRelationshipNode.InnerText == "true")
                                {
                                    string lookupListTitle = string.Empty;
                                    if (lookupListNode != null && provider._listIds.TryGetValue(lookupListNode.InnerText.TrimStart('{').TrimEnd('}'), out lookupListTitle))
                                    {
                                        string lookupListTitle_Sanitized = lookupListTitle.Replace('/', '_').Replace('[', '_').Replace(']', '_');
                                        var relation = new SharePointListRelation(titleNode.InnerText + "Relation", TableName, lookupListTitle_Sanitized, "Id", titleNode.InnerText + "Id");
                                        provider._relations.Add(relation);
                                    }
                                }
                                else
                                {
                                    // The column type comes from FieldTypeKind together with the
                                    // display format.
                                    _fields.Add(internalNameNode.InnerText, new SharePointField(titleNode.InnerText, internalNameNode.InnerText, GetSharePointFieldType((SharePointFieldType)int.Parse(fieldTypeNode.InnerText), format), null, staticNameNode.InnerText, "false", multipleValuesNode != null ? multipleValuesNode.InnerText : string.Empty, lookupListNode != null ? lookupListNode.InnerText : string.Empty, lookupValueNode != null ? lookupValueNode.InnerText : string.Empty, isHiddenLookup));
                                }
                            }
                        }
                    }
                }
            }

            // Get list data
            var response = JsonMapper.ToObject(_provider.SendRestRequest(string.Format("lists/getByTitle('{0}')/items", listName.Replace("'", "''")), SharePointResponseType.Json));

            // The verbose OData reply wraps the items as d.results; any other shape leaves _data
            // null.
            if (response.IsObject && response.ContainsKey("d") && response["d"].ContainsKey("results"))
            {
                _data = response["d"]["results"] as JsonData;
            }
            else
            {
                _data = null;
            }

            // A row without item data that describes the columns.
            SchemaRow = new SharePointListItem(null, _fields, TableName, _provider);
        }

        // http://msdn.microsoft.com/en-us/library/office/jj902455(v=office.15).aspx
        public static Type GetSharePointFieldType(SharePointFieldType fieldType, SharePointUrlFieldFormatType urlTypeValue = SharePointUrlFieldFormatType.HyperLink)
        {
            // Kinds not listed return null. A URL field maps to Image only with the Image display
            // format; the default argument gives string when no format is passed.
            switch (fieldType)
            {
                case SharePointFieldType.Integer:
                    return typeof(Int32);
                case SharePointFieldType.Counter:
                case SharePointFieldType.Number:
                case SharePointFieldType.Currency:
                    return typeof(decimal);
                case SharePointFieldType.Invalid:
                case SharePointFieldType.Text:
                case SharePointFieldType.Note:
                case SharePointFieldType.Choice:
                case SharePointFieldType.Lookup:
                case SharePointFieldType.Computed:
                case SharePointFieldType.Threading:
                case SharePointFieldType.Guid:
                case SharePointFieldType.MultiChoice:
                case SharePointFieldType.GridChoice:
                case SharePointFieldType.Calculated:
                case SharePointFieldType.File:
                case SharePointFieldType.User:
                case SharePointFieldType.CrossProjectLink:
                case SharePointFieldType.ModStat:
                case SharePointFieldType.Error:
                case SharePointFieldType.ContentTypeId:
                case SharePointFieldType.PageSeparator:
                case SharePointFieldType.ThreadIndex:
                case SharePointFieldType.WorkflowStatus:
                case SharePointFieldType.WorkflowEventType:
                case SharePointFieldType.Geolocation:
                case SharePointFieldType.OutcomeChoice:
                    return typeof(string);
                case SharePointFieldType.URL:
                    switch (urlTypeValue)
                    {
                        case SharePointUrlFieldFormatType.Image:
                            return typeof(Image);
                        default:
                            return typeof(string);
                    }
                case SharePointFieldType.DateTime:
                    return typeof(DateTime);
                case SharePointFieldType.Boolean:
                case SharePointFieldType.Attachments:
                case SharePointFieldType.Recurrence:
                case SharePointFieldType.AllDayEvent:
                    return typeof(bool);
            }

            return null;
        }

        /// <summary>
        /// Uses listName as given, without the character replacement, and makes no request;
        /// SchemaRow, OriginalTableName and _lookupLists are left unset.
        /// </summary>
        public SharePointList(string listName, SharePointDataProvider provider, Dictionary<string, SharePointField> fields, JsonData data, List<string> parentValues)
        {
            TableName = listName;
            _provider = provider;
            _fields = fields;
            _data = data;
        }

        public int Count
        {
            get { return (_data.Count); }
        }

        /// <summary>
        /// Only counting is supported; the sorting and filtering flags report false.
        /// </summary>
        public bool SupportsCount
        {
            get { return (true); }
        }

        public bool SupportsSorting
        {
            get { return (false); }
        }

        public bool SupportsAdvancedSorting
        {
            get { return (false); }
        }

        public bool SupportsFiltering
        {
            get { return (false); }
        }

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException();
        }

        public string TableName { get; private set; }

        public IEnumerable<ITableRow> Rows
        {
            get
            {
                // Returns the list itself, so each enumeration of Rows starts a fresh enumerator
                // over _data.
                return (this);
            }
        }

        public ReadOnlyCollection<string> SortDescriptions
        {
            get { throw new NotImplementedException(); }
        }

        public IEnumerator<ITableRow> GetEnumerator()
        {
            return (new SharePointListItemEnumerator(_data, _fields, this, _provider));
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>
    /// Steps through the JSON item array and wraps each item as a row that shares the table's field
    /// map.
    /// </summary>
    internal class SharePointListItemEnumerator : IEnumerator<ITableRow>
    {
        private JsonData _data;
        private Dictionary<string, SharePointField> _fields;

        private IEnumerator _enumerator;

        private SharePointList _table;
        private SharePointDataProvider _provider;

        private bool disposed = false;
        public bool _hasMoved = false;

        public SharePointListItemEnumerator(JsonData data, Dictionary<string, SharePointField> fields, SharePointList table, SharePointDataProvider provider)
        {
            _data = data;
            _fields = fields;
            _table = table;
            _provider = provider;
            _enumerator = ((IEnumerable)data).GetEnumerator();
        }

        public ITableRow Current
        {
            get
            {
                // Each read of Current builds a new SharePointListItem. Without an inner
                // enumerator, the row comes from the first item of _data.
                return _enumerator != null ? new SharePointListItem(_enumerator.Current as JsonData, _fields, _table.TableName, _provider) : new SharePointListItem(((IList)_data)[0] as JsonData, _fields, _table.TableName, _provider);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~SharePointListItemEnumerator()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
            }
        }


        object IEnumerator.Current
        {
            get { return Current; }
        }

        /// <summary>
        /// Without an inner enumerator, _hasMoved lets MoveNext return true exactly once, which
        /// produces a single row.
        /// </summary>
        public bool MoveNext()
        {
            if (_enumerator != null)
            {
                return _enumerator.MoveNext();
            }
            if (_hasMoved)
            {
                return (false);
            }

            _hasMoved = true;
            return (true);
        }

        public void Reset()
        {
            throw new NotImplementedException();
        }
    }

}
