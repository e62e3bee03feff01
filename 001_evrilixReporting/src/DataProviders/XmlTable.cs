/*
 * Exposes the child elements of one XML node as a table of rows. Rows are found by an XPath built
 * from the table name and an optional filter predicate, evaluated relative to the stored parent
 * node _item, and XmlEnumerator turns each match into an XmlTableRow. ApplyFilter moves _item to
 * the node a navigation id points at, such as the ids that XmlTableRow.GetChildTable builds, by
 * walking down from the root through the chain of ParentTable names. TranslateFilterSyntax renders
 * filter expression parts as XPath 1.0 fragments, and ApplyAdvancedFilter stores a predicate
 * string that GetEnumerator appends.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    [System.Diagnostics.DebuggerDisplay("XmlTable '{TableName} (Navigation: {NavigationId})'")]
    internal class XmlTable : ITable, IEnumerable<ITableRow>, ICanHandleUsedIdentifiers, IAdvancedFiltering, IVolatileTable
    {
        /// <summary>
        /// Link to the table this one was opened from; ApplyFilter follows the chain upward to get
        /// the table names from the root down.
        /// </summary>
        internal XmlTable ParentTable { get; set; }

        /// <summary>
        /// The node under which rows are selected; ApplyFilter replaces it and an empty filter
        /// restores it.
        /// </summary>
        private XPathNavigator _item;
        /// <summary>
        /// Copies of _item and NavigationId, taken just before a non-empty filter moves them.
        /// </summary>
        private XPathNavigator _itemBackup;
        internal string NavigationId { get; private set; }
        private string _navigationIdBackup;
        private XmlDataProvider _provider;

        /// <summary>
        /// When this is null, rows include every column; otherwise XmlTableRow adds only the
        /// columns whose names are listed.
        /// </summary>
        internal ReadOnlyCollection<string> UsedIdentifiers { get; private set; }
        public string TableName { get; private set; }

        /// <summary>
        /// Of these capabilities, only filtering is reported as supported.
        /// </summary>
        public bool SupportsCount { get { return false; } }
        public bool SupportsSorting { get { return false; } }
        public bool SupportsAdvancedSorting { get { return false; } }
        public bool SupportsFiltering { get { return true; } }

        /// <summary>
        /// The navigator is cloned, so later moves by the caller do not shift this table's parent
        /// node.
        /// </summary>
        public XmlTable(XmlDataProvider provider, XPathNavigator item, string tableName, string navigationId, XmlTable parentTable)
        {
            _item = item.Clone();
            TableName = tableName;
            _provider = provider;
            NavigationId = navigationId;
            ParentTable = parentTable;
        }

        internal XPathNavigator ParentItem
        {
            get
            {
                return _item;
            }
        }

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// An empty filter restores the saved node and navigation id. Any other filter is read as
        /// 'name=navigation id', and _item moves to the node that id points at.
        /// </summary>
        public void ApplyFilter(string filter)
        {
            if (string.IsNullOrEmpty(filter))
            {
                // Each non-empty filter overwrites the backups with the state at that moment, so
                // this restores the state from just before the latest non-empty filter.
                if (_itemBackup != null)
                {
                    _item = _itemBackup;
                }

                if (!string.IsNullOrEmpty(_navigationIdBackup))
                {
                    NavigationId = _navigationIdBackup;
                }
            }
            else
            {
                // Only the text after the first '=' is used; a filter with no '=' fails at index
                // 1.
                string targetTable = filter.Split('=')[1];
                // The first part of the id is never read; part i+1 is the 1-based row number used
                // at level i of the hierarchy.
                string[] navigationParts = targetTable.Split('.');

                // Collects table names from the root table down to this one, for example Customers
                // then Orders for an Orders table opened from Customers.
                List<string> parentHierarchy = new List<string>();
                parentHierarchy.Insert(0, TableName);
                XmlTable table = this.ParentTable;
                while (table != null)
                {
                    parentHierarchy.Insert(0, table.TableName);
                    table = table.ParentTable;
                }

                string[] parents = parentHierarchy.ToArray();

                _itemBackup = _item.Clone();
                _navigationIdBackup = NavigationId;

                // Default to root navigator
                XPathNavigator node = _provider.RootNavigator;

                // Try to find the given table when navigation with default datasets (Artikel.2) is in place
                for (int i = 0; i < parents.GetUpperBound(0); i++)
                {
                    // Every level except the last, which is this table, is resolved by selecting
                    // the children named after that ancestor table and stepping to the one the id
                    // names. Trace for parents Customers, Orders and the id 'Customers.3': one
                    // pass selects ./Customers under the root and moves three times to the third
                    // Customers element. That element becomes _item, and the Orders rows are later
                    // selected under it.
                    XPathNodeIterator iter = node.Select("./" + parents[i]);
                    
                    // Move to given node instead of just returning first child node
                    for (int x = 0; x < Convert.ToInt32(navigationParts[i + 1]); x++)
                    {
                        // Each MoveNext advances one match, so the count equals the 1-based record
                        // number that XmlEnumerator assigned.
                        iter.MoveNext();
                    }

                    node = iter.Current;
                }

                // Keeping the filtered id lets child tables built from these rows extend it.
                NavigationId = targetTable;
                _item = node;
            }
        }

        public int Count
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public ITableRow SchemaRow
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// The table is its own row sequence, and each enumeration runs the XPath selection again.
        /// </summary>
        public IEnumerable<ITableRow> Rows
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// Builds './[prefix:]name[filter]' and selects it from _item through the provider's
        /// expression cache. For example, prefix 'ns', table 'Order' (left unchanged by
        /// TryGetLLUnSafeEntry) and filter '(Qty&gt;5)' give './ns:Order[(Qty&gt;5)]'.
        /// </summary>
        public IEnumerator<ITableRow> GetEnumerator()
        {
            var xpath = new System.Text.StringBuilder();
            xpath.Append("./");
            if (!String.IsNullOrEmpty(_provider.DefaultNamespacePrefix))
            {
                xpath.Append(_provider.DefaultNamespacePrefix);
                xpath.Append(":");
            }
            xpath.Append(_provider.TryGetLLUnSafeEntry(TableName));

            // Filtering once was already done on the root node, but here we have to do it again.
            // Otherwise we would not be able to correctly identify the children of our node during a second iteration
            if (!string.IsNullOrEmpty(FilterString))
            {
                xpath.Append(string.Format("[{0}]", FilterString));
            }
            string xpathString = xpath.ToString();
            return new XmlEnumerator(_provider, _item.Select(_provider.ExpressionCache.GetExpression(xpathString)), this);
        }
        
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            UsedIdentifiers = identifiers;
        }

        /// <summary>
        /// Raw XPath predicate that ApplyAdvancedFilter sets and GetEnumerator appends in brackets.
        /// </summary>
        private string FilterString { get; set; }
        bool IVolatileTable.NeedsRefresh { get; set; }

        /// <summary>
        /// Stores the predicate as given. The parameters array is not read here, and a null or
        /// empty filter turns filtering off.
        /// </summary>
        public void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            FilterString = filter;
        }

        /// <summary>
        /// Renders a comparison value for XPath. Empty text becomes the empty literal '', and
        /// anything else is inserted as its ToString text without added quotes. So 5 stays 5, and
        /// an operand built by the Text case keeps the quotes XPathLiteral gave it.
        /// </summary>
        private static string XPathSaveValue(object value)
        {
            string retval = value.ToString();
            if (string.IsNullOrEmpty(retval))
            {
                return "''";
            }
            return retval;
        }

        /// <summary>
        /// XPath 1.0 has no escape sequences, so this uses single quotes when possible, then double
        /// quotes, and otherwise concat of pieces. Example: It's "x" becomes concat('It',"'",'s
        /// "x"').
        /// </summary>
        private static string XPathLiteral(string value)
        {
            if (value.IndexOf('\'') < 0)
            {
                return "'" + value + "'";
            }
            if (value.IndexOf('"') < 0)
            {
                return "\"" + value + "\"";
            }
            return "concat('" + value.Replace("'", "',\"'\",'") + "')";
        }

        /// <summary>
        /// Returns the XPath fragment for one expression part, or null for any part it has no XPath
        /// form for. Operands in arguments are formatted into the result unchanged, so they must
        /// already be XPath text, as this method's own results are. Compound results are wrapped in
        /// parentheses so precedence holds when fragments are nested.
        /// </summary>
        public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            switch (part)
            {
                // abstract syntax       --> XML notation (c# string.Format)
                case LlExpressionPart.Unknown:
                    return null;
                case LlExpressionPart.Boolean:
                    {
                        // A missing value gives null rather than a boolean fragment.
                        if (arguments[0] != null)
                        {
                            if ((bool)arguments[0] == false)
                            {
                                // XML doesn't know a boolean primitive type, but it knows booleans as signal types. 
                                return "false()";
                            }
                            else
                            {
                                return "true()";
                            }
                        }

                        return null;
                    }
                case LlExpressionPart.Text:
                    if (arguments[0] != null)
                    {
                        // Going through XPathLiteral keeps embedded quotes inside the literal.
                        return XPathLiteral(arguments[0].ToString());
                    }
                    else
                    {
                        return null;
                    }
                case LlExpressionPart.Number:
                    if (arguments[0] != null)
                    {
                        // The invariant culture keeps '.' as the decimal separator, which XPath
                        // numbers need. The value 1.5 renders as 1.5 even where the current
                        // culture would write 1,5.
                        return (arguments[0] as IConvertible).ToString(System.Globalization.CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        return null;
                    }
                case LlExpressionPart.Date:
                    if (arguments[0] != null)
                    {
                        // Dates or local numeric
                        return (arguments[0] as IConvertible).ToString(System.Globalization.CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        return null;
                    }
                case LlExpressionPart.UnaryOperatorSign:
                    // The outer parentheses keep the sign on the whole operand: the operand (x-1)
                    // becomes (-((x-1))).
                    return string.Format("(-({0}))", arguments[0]);
                case LlExpressionPart.UnaryOperatorNegation:
                    return string.Format("(not({0}))", arguments[0]);
                case LlExpressionPart.BinaryOperatorAdd:
                    {
                        return string.Format("({0}+{1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.BinaryOperatorSubtract:
                    {
                        return string.Format("({0}-{1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.BinaryOperatorMultiply:
                    {
                        return string.Format("({0}*{1})", arguments[0], arguments[1]);
                    }
                // XPath uses div and mod as operator names because '/' is the path separator.
                case LlExpressionPart.BinaryOperatorDivide:
                    {
                        return string.Format("({0} div {1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.BinaryOperatorModulo:
                    {
                        return string.Format("({0} mod {1})", arguments[0], arguments[1]);
                    }
                // XPath 1.0 has no xor, so it is expanded: operands a and b give ((a and not b) or
                // (not a and b)).
                case LlExpressionPart.RelationXor:
                    {
                        // xor --select * from XYZ where (column1 & ~column2) | (~column1 & column2) 
                        return string.Format("(({0} and not {1}) or (not {0} and {1}))", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationOr:
                    {
                        return string.Format("({0} or {1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationAnd:
                    {
                        return string.Format("({0} and {1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationEqual:
                    {
                        // With the name '@ARG:MULTIVALUE', arguments[1] is a comma-separated list,
                        // and the field must equal any entry. Status with '1,2' gives (Status=1)
                        // or (Status=2), and an empty list matches nothing (false()). Entries go
                        // through XPathSaveValue, so they are not quoted.
                        if (name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        {
                            if (!string.IsNullOrEmpty((string)arguments[1]))
                            {
                                string[] values = arguments[1].ToString().Split(',');
                                var sb = new System.Text.StringBuilder();
                                foreach (string s in values)
                                {
                                    if (sb.Length == 0)
                                    {
                                        sb.AppendFormat("({0}={1})", arguments[0], XPathSaveValue(s));
                                    }
                                    else
                                    {
                                        sb.AppendFormat(" or ({0}={1})", arguments[0], XPathSaveValue(s));
                                    }
                                }

                                return sb.ToString();
                            }
                            else
                            {
                                return "false()";
                            }
                        }
                        else
                        {
                            return string.Format("({0}={1})", arguments[0], XPathSaveValue(arguments[1]));
                        }
                    }
                case LlExpressionPart.RelationNotEqual:
                    {
                        // For not-equal the field must differ from every entry, so the parts are
                        // joined with and. Status with ',4' gives (Status!='') and (Status!=4),
                        // and an empty list excludes nothing (true()).
                        if (name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        {
                            if (!string.IsNullOrEmpty((string)arguments[1]))
                            {
                                string[] values = arguments[1].ToString().Split(',');
                                var sb = new System.Text.StringBuilder();

                                if (string.IsNullOrEmpty(values[0]))
                                {
                                    // Workaround for MULTIVALUE tag markup e.g. "", "1", "2" instead of "NULL", "1", "2"
                                    // can be necessary because of programmically multivalue filter setting ("artikel", new ReportParamter("artikel", new String[] { "", "4", "11" });) or MULTIVALUECONTENT Hyperlink Action
                                    values[0] = "''";
                                }

                                foreach (string s in values)
                                {
                                    if (sb.Length == 0)
                                    {
                                        sb.AppendFormat("({0}!={1})", arguments[0], XPathSaveValue(s));
                                    }
                                    else
                                    {
                                        sb.AppendFormat(" and ({0}!={1})", arguments[0], XPathSaveValue(s));
                                    }
                                }

                                return sb.ToString();
                            }
                            else
                            {
                                return "true()";
                            }
                        }
                        else
                        {
                            return string.Format("({0}!={1})", arguments[0], XPathSaveValue(arguments[1]));
                        }
                    }
                case LlExpressionPart.RelationGreaterThan:
                    {
                        return string.Format("({0}>{1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationGreaterThanOrEqual:
                    {
                        return string.Format("({0}>={1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationLessThan:
                    {
                        return string.Format("({0}<{1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.RelationLessThanOrEqual:
                    {
                        return string.Format("({0}<={1})", arguments[0], arguments[1]);
                    }
                case LlExpressionPart.Function:
                    {
                        // Function names are matched case-insensitively by upper-casing. An empty
                        // name is a bracketed group and only adds parentheses.
                        string function = name.ToString().ToUpperInvariant();

                        switch (function)
                        {
                            case "":
                                return string.Format("({0})", arguments[0]);
                            case "STARTSWITH":
                                return string.Format("starts-with({0},{1})", arguments[0], arguments[1]);
                            case "CONTAINS":
                                return string.Format("contains({0},{1})", arguments[0], arguments[1]);
                            // MID$ takes a 0-based start and XPath substring a 1-based one, so 1
                            // is added: MID$(x,2,3) becomes substring(x,3,3).
                            case "MID$":
                                {
                                    long start = Convert.ToInt64(arguments[1]);
                                    if (start < 0)
                                    {
                                        // INSTR returns 0 instead of -1 if the searched text is not found.
                                        // With XPath filters, this leads to a negative start value, causing an exception, that can be expected.
                                        return null;
                                    }

                                    if (argumentCount == 3)
                                    {
                                        return string.Format("substring({0},{1},{2})", arguments[0], start + 1, arguments[2]);
                                    }
                                    else
                                    {
                                        return string.Format("substring({0},{1})", arguments[0], Convert.ToInt64(arguments[1]) + 1);
                                    }
                                }
                            case "LEN":
                                {
                                    return string.Format("string-length({0})", arguments[0]);
                                }
                            // Only the one-argument form is translated; any other argument count
                            // gives null.
                            case "EMPTY":
                                {
                                    if (argumentCount == 1)
                                    {
                                        return string.Format("string-length({0})=0", arguments[0]);
                                    }
                                    return null;
                                }
                            // The replacement argument goes through XPathSaveValue, so an empty
                            // replacement becomes ''.
                            case "STRSUBST$":
                                {
                                    return string.Format("translate({0},{1},{2})", arguments[0], arguments[1], XPathSaveValue(arguments[2]));
                                }
                            case "CEIL":
                                {
                                    return string.Format("ceiling({0})", arguments[0]);
                                }
                            case "FLOOR":
                                {
                                    return string.Format("floor({0})", arguments[0]);
                                }
                            // Both range checks include their bounds: a, b, c give ((a >= b) and
                            // (a <= c)).
                            case "DATEINRANGE":
                                {
                                    // DATEINRANGE(executionDate, begDate, endDate)
                                    return string.Format("(({0} >= {1}) and ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);
                                }
                            case "NUMINRANGE":
                                {
                                    // NUMINRANGE(value, beg, end)
                                    return string.Format("(({0} >= {1}) and ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);
                                }
                            // Functions not listed here give null.
                            default:
                                return null;
                        }
                    }
                case LlExpressionPart.Field:
                    {
                        // "Table.Column"
                        if (arguments[0] == null)
                        {
                            return null;
                        }

                        // The field arrives as 'Table.Column'. Only fields of this table without
                        // '@' are translated, with the table prefix cut off. In table Orders,
                        // 'Orders.Qty' becomes Qty, while 'Customers.Name' gives null.
                        string table_name_to_lower = arguments[0].ToString();
                        if ((table_name_to_lower.StartsWith(TableName + ".") == false) || table_name_to_lower.Contains("@"))
                        {
                            // @ST is not supported for XmlTable
                            return null;
                        }

                        return table_name_to_lower.Substring(TableName.Length + 1);
                    }
                default:
                    return null;
            }
        }
    }
}
