/*
 * Turns one XPath node into a table cell: a column name, a CLR data type and converted content.
 * The per-table column cache keeps types consistent across rows. The first row that meets a column
 * decides its type, from a pre-parse hook, from schema type information or by trial conversion,
 * and registers the column. Later rows convert their text to that cached type; when conversion
 * fails, they keep the raw string and switch the cached type to string. The constructors taking an
 * LlFieldType chain to the node constructor and may then replace the content with the plain string
 * value.
 */
using System;
using System.Diagnostics;
using System.Xml.Schema;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    [DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}; DataType: {DataType}; FieldType: {FieldType}")]
    internal class XmlTableColumn : ITableColumn
    {
        private object _content;
        /// <summary>
        /// The column name comes from the node's own name. For field types other than Unknown,
        /// Boolean, Date, Date_Localized and Numeric, node.Value replaces the typed content from
        /// the chained constructor. The table's cached column also becomes string, so rows built
        /// afterwards read it as text, while this instance's DataType stays as the chained
        /// constructor set it.
        /// </summary>
        public XmlTableColumn(XmlDataProvider provider, string tableName, XPathNavigator node, LlFieldType fieldType)
            : this(provider, tableName, node.Name, node)
        {
            FieldType = fieldType;
            if (fieldType != LlFieldType.Unknown)
            {
                /*
                 * The following types have to be hard typed to result if numbers are written in UTF8 XML:
                 * Boolean, Date, Date_Localized, Numeric, (DEFAUL, HYPERLINK, IMAGE is still fine)
                 */
                switch (fieldType)
                {
                    case LlFieldType.Boolean:
                    case LlFieldType.Date:
                    case LlFieldType.Date_Localized:
                    case LlFieldType.Numeric:
                        break;
                    default:
                        _content = node.Value;
                        provider.ColumnCache.ChangeColumnType(tableName, ColumnName, typeof(string));
                        break;
                }
            }
        }

        /// <summary>
        /// Same rule as the constructor above, but for an explicit column name. Unknown is listed
        /// among the kept types, so it also keeps the typed content.
        /// </summary>
        public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, XPathNavigator node, LlFieldType fieldType)
            : this(provider, tableName, columnName, node)
        {
            FieldType = fieldType;

            switch (fieldType)
            {
                case LlFieldType.Unknown:
                case LlFieldType.Boolean:
                case LlFieldType.Date:
                case LlFieldType.Date_Localized:
                case LlFieldType.Numeric:
                    break;
                default:
                    _content = node.Value;
                    provider.ColumnCache.ChangeColumnType(tableName, ColumnName, typeof(string));
                    break;
            }
        }

        /// <summary>
        /// Builds a column from a ready type and value without reading a node; the row id, DBNull
        /// padding and re-typing in the cache use it. It registers itself unless the table already
        /// has a column of that name.
        /// </summary>
        public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, Type dataType, object content)
        {
            ColumnName = provider.GetLLSafeEntry(columnName);
            DataType = dataType;
            _content = content;

            FieldType = LlFieldType.Unknown;

            if (provider.ColumnCache.GetColumnForTable(tableName, ColumnName) == null)
            {
                provider.ColumnCache.AddColumn(tableName, this);
            }
        }

        public XmlTableColumn(XmlDataProvider provider, string tableName, string columnName, XPathNavigator node)
        {
            ColumnName = provider.GetLLSafeEntry(columnName);
            FieldType = LlFieldType.Unknown;

            // Nodes with an empty name, such as text nodes, are stored under the provider's
            // ValueFieldName.
            if (string.IsNullOrEmpty(ColumnName))
            {
                ColumnName = provider.ValueFieldName;
            }

            // A cached column fixes the type for every later row of the table. For example, after
            // a first row registered Amount as Int64, a row with '12' gets 12, an empty value gets
            // null, and 'n/a' throws FormatException. That value is then kept as the string 'n/a',
            // and the cached type switches to string.
            var cachedColumn = provider.ColumnCache.GetColumnForTable(tableName, ColumnName);
            if (cachedColumn != null)
            {
                DataType = cachedColumn.DataType;
                if (DataType == typeof(string))
                {
                    _content = node.Value;
                }
                else
                {
                    try
                    {
                        if (string.IsNullOrEmpty(node.Value) && DataType != typeof(string))
                        {
                            _content = null;
                        }
                        else
                        {
                            _content = node.ValueAs(DataType);
                        }
                    }
                    // HACK: Swallow runtime type conversion errors to prevent crashes in LL16.
                    catch (FormatException)
                    {
                        // All three conversion failures end the same way. This instance still
                        // reports the cached DataType read above, while its content is now a
                        // string.
                        _content = node.ValueAs(typeof(string));
                        provider.ColumnCache.ChangeColumnType(tableName, ColumnName, typeof(string));
                    }
                    catch (InvalidCastException)
                    {
                        _content = node.ValueAs(typeof(string));
                        provider.ColumnCache.ChangeColumnType(tableName, ColumnName, typeof(string));
                    }
                    catch (OverflowException)
                    {
                        _content = node.ValueAs(typeof(string));
                        provider.ColumnCache.ChangeColumnType(tableName, ColumnName, typeof(string));
                    }
                }
            }
            else
            {
                // pType starts as null because DataType is not yet set. When the provider's
                // pre-parse hook returns true, the type and content it wrote through the ref
                // arguments are registered as given.
                Type pType = DataType;
                if (provider.OnPreParseXPathNavigator(node, ref pType, ref _content))
                {
                    DataType = pType;
                    provider.ColumnCache.AddColumn(tableName, this);
                }
                else
                {
                    // With schema type information, the XSD type code picks the conversion. Every
                    // integer code maps to Int64, decimal to decimal, float and double to double,
                    // date and time codes to DateTime, boolean to bool, and any other code to the
                    // string value.
                    if (node.SchemaInfo != null && node.SchemaInfo.SchemaType != null)
                    {
                        var XSITypeCode = node.SchemaInfo.SchemaType.Datatype.TypeCode;
                        switch (XSITypeCode)
                        {
                            // integers
                            case XmlTypeCode.Integer:
                            case XmlTypeCode.NonPositiveInteger:
                            case XmlTypeCode.NegativeInteger:
                            case XmlTypeCode.Long:
                            case XmlTypeCode.Int:
                            case XmlTypeCode.Short:
                            case XmlTypeCode.Byte:
                            case XmlTypeCode.NonNegativeInteger:
                            case XmlTypeCode.PositiveInteger:

                            //unsigned
                            case XmlTypeCode.UnsignedInt:
                            case XmlTypeCode.UnsignedLong:
                            case XmlTypeCode.UnsignedShort:
                            case XmlTypeCode.UnsignedByte:
                                _content = node.ValueAsLong;
                                DataType = typeof(Int64);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;

                            case XmlTypeCode.Decimal:
                                _content = node.ValueAs(typeof(decimal));
                                DataType = typeof(decimal);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;

                            // floats
                            case XmlTypeCode.Float:
                            case XmlTypeCode.Double:
                                _content = node.ValueAsDouble;
                                DataType = typeof(double);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;

                            // dates
                            case XmlTypeCode.DateTime:
                            case XmlTypeCode.Time:
                            case XmlTypeCode.Date:
                                _content = node.ValueAsDateTime;
                                DataType = typeof(DateTime);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;

                            // booleans
                            case XmlTypeCode.Boolean:
                                _content = node.ValueAsBoolean;
                                DataType = typeof(bool);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;

                            default:
                                _content = node.Value;
                                DataType = typeof(string);
                                provider.ColumnCache.AddColumn(tableName, this);
                                break;
                        }
                    }
                    else
                    {
                        // Without schema information, the text is tried as long, then double, then
                        // DateTime, then boolean, and the first success fixes the column type.
                        // '42' gives Int64, '4.5' gives double and 'true' gives bool, while '1'
                        // gives Int64 rather than bool because long is tried first. Text that fits
                        // none of these, including an empty value, falls through to TypedValue,
                        // whose runtime type becomes DataType.
                        try
                        {
                            _content = node.ValueAsLong;
                            DataType = typeof(Int64);
                            provider.ColumnCache.AddColumn(tableName, this);
                        }
                        catch (Exception longException) when (longException is FormatException || longException is OverflowException)
                        {
                            try
                            {
                                _content = node.ValueAsDouble;
                                DataType = typeof(double);
                                provider.ColumnCache.AddColumn(tableName, this);
                            }
                            catch (Exception doubleException) when (doubleException is FormatException || doubleException is OverflowException)
                            {
                                try
                                {
                                    // From here on only FormatException is caught, while the two
                                    // outer levels also catch OverflowException.
                                    _content = node.ValueAsDateTime;
                                    DataType = typeof(DateTime);
                                    provider.ColumnCache.AddColumn(tableName, this);
                                }
                                catch (FormatException)
                                {
                                    try
                                    {
                                        _content = node.ValueAsBoolean;
                                        DataType = typeof(bool);
                                        provider.ColumnCache.AddColumn(tableName, this);
                                    }
                                    catch (FormatException)
                                    {
                                        // HACK: Fall back to string format.
                                        _content = node.TypedValue;
                                        DataType = node.TypedValue.GetType();
                                        provider.ColumnCache.AddColumn(tableName, this);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// ColumnName is always the GetLLSafeEntry form or ValueFieldName, and it is the key used
        /// in the column cache.
        /// </summary>
        public string ColumnName { get; private set; }
        public Type DataType { get; private set; }
        public LlFieldType FieldType { get; private set; }
        /// <summary>
        /// Content can be null for an empty value of a non-string cached type, or DBNull.Value for
        /// padding columns added by XmlTableRow.
        /// </summary>
        public object Content { get { return _content; } }
    }
}
