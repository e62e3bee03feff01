/*
 * Adapts an ADO.NET DataView to the reporting table interfaces: it counts, sorts, filters,
 * enumerates rows, builds a schema row, computes native aggregates and can reduce the data to
 * distinct rows. The row filter that was present at construction is saved, and every later filter
 * is ANDed onto it. An empty filter restores that saved filter. Filters are written both to the
 * view and to its DataViewManager settings, so child views created by DataRowViewWrapper inherit
 * them. SetUsedIdentifiers decides which columns row wrappers, the schema row and the distinct
 * comparison use. TranslateFilterSyntax turns report expression parts into DataView RowFilter
 * syntax and returns null for parts it cannot express.
 */
namespace evrilix.Reporting.DataProviders
{
    using evrilix.Reporting;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Data;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    // Wraps a DataView so that it can be used as a table data source.
    [TableSetUsedIdentifierDelayedMode]
    internal class DataViewWrapper : ITable, IAdvancedFiltering, ISupportNativeAggregateFunctions, ICanHandleUsedIdentifiers, ISupportTableOptions
    {
        /// <summary>
        /// The baseline filter that all report filters are combined with and that empty filters
        /// restore.
        /// </summary>
        private string _originalRowFilter = string.Empty;
        /// <summary>
        /// Column names actually used by the report; empty means all columns.
        /// </summary>
        private List<string> _identifiersThisTable = new List<string>();

        public DataViewWrapper(DataView dataView)
        {
            this._dataView = dataView;
            this.TableName = dataView.Table.TableName;
            if (string.IsNullOrEmpty(this.TableName))
            {
                // A table name is required because filters, manager settings and field names
                // (Table.Field) are all keyed by it.
                throw new LL_BadDatabaseStructure_Exception("The passed object does not have its TableName property assigned. Make sure to assign a TableName to all used DataTable or DataView objects.");
            }

            var settings = (this._dataView.DataViewManager != null) ? this._dataView.DataViewManager.DataViewSettings[this._dataView.Table.TableName] : null;
            // When the view belongs to a DataViewManager, the manager's per-table setting is taken
            // as the baseline rather than the view's own RowFilter.
            this._originalRowFilter = (settings != null) ? settings.RowFilter : this._dataView.RowFilter;
        }

        public DataView DataView
        {
            get
            {
                return this._dataView;
            }
        }

        public bool SupportsCount
        {
            get { return true; }
        }

        public bool SupportsSorting
        {
            get { return true; }
        }

        public bool SupportsAdvancedSorting
        {
            get { return true; }
        }

        public int Count
        {
            get { return this._dataView.Count; }
        }

        public string TableName { get; private set; }

        public bool SupportsFiltering
        {
            get { return true; }
        }

        public void ApplySort(string sortDescription)
        {
            // Sort keys arrive tab-separated and are joined into DataView syntax, for example
            // "City ASC\tName DESC" becomes "City ASC, Name DESC".
            this._dataView.Sort = sortDescription.Replace("\t", ", ");
        }

        /// <summary>
        /// Filters the view on a "field=value" pair, combined with the original row filter.
        /// An empty filter restores the original row filter.
        /// </summary>
        public void ApplyFilter(string filter)
        {
            var settings = (this._dataView.DataViewManager != null) ? this._dataView.DataViewManager.DataViewSettings[this._dataView.Table.TableName] : null;

            if (string.IsNullOrEmpty(filter))
            {
                if (settings != null)
                {
                    settings.RowFilter = _originalRowFilter;
                    _dataView.RowFilter = _originalRowFilter;
                }
                else
                {
                    _dataView.RowFilter = _originalRowFilter;
                }

                return;
            }

            // Only the first two '=' parts are used: "Country=O'Brien" gives [Country]='O''Brien',
            // "a=b=c" drops "=c", and a filter with no '=' throws IndexOutOfRangeException at
            // parts[1].
            var parts = filter.Split('=');

            string newFilter = string.Format("[{0}]='{1}'", parts[0], parts[1].Replace("'", "''"));
            if (!string.IsNullOrEmpty(_originalRowFilter))
            {
                // With a saved filter "Active = true" the result is "(Active = true) AND
                // ([Country]='O''Brien')".
                newFilter = string.Format("({0}) AND ({1})", _originalRowFilter, newFilter);
            }

            _dataView.RowFilter = newFilter;
            if (settings != null)
            {
                // Mirrored into the manager settings so that views created later through the
                // manager see the same filter.
                settings.RowFilter = newFilter;
            }
        }

        private DataView _dataView;

        private List<string> _sortOrders;
        public ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                // Built once and cached; each column contributes an ascending and a descending
                // entry, such as "City [+]|City ASC|Customers.City".
                if (this._sortOrders == null)
                {
                    this._sortOrders = new List<string>();
                    foreach (DataColumn column in this._dataView.Table.Columns)
                    {
                        this._sortOrders.Add(string.Format("{0} [+]|{0} ASC|{1}.{0}", column.ColumnName, this.TableName));
                        this._sortOrders.Add(string.Format("{0} [-]|{0} DESC|{1}.{0}", column.ColumnName, this.TableName));
                    }
                }

                return this._sortOrders.AsReadOnly();
            }
        }

        /// <summary>
        /// The iterator body runs only when enumeration starts, not when the property is read.
        /// </summary>
        public IEnumerable<ITableRow> Rows
        {
            get
            {
                // The enumerator is taken first and only afterwards is the original row filter
                // restored; the row wrappers then use the current used-identifier list.
                var enumerator = this._dataView.GetEnumerator();

                ApplyAdvancedFilter(string.Empty, null); // restore the original row filter

                while (enumerator.MoveNext())
                {
                    yield return new DataRowViewWrapper(enumerator.Current as DataRowView, this._identifiersThisTable, false);
                }
            }
        }

        private ITableRow _cachedSchemaRow;
        public ITableRow SchemaRow
        {
            get
            {
                // The cache is cleared by SetUsedIdentifiers, so the schema row always reflects
                // the current identifier list.
                if (_cachedSchemaRow == null)
                {
                    DataView dv;
                    if (_dataView.DataViewManager != null && _dataView.Table != null)
                    {
                        // A separate view is used so that the pending AddNew row is not created on
                        // the report's own view.
                        dv = _dataView.DataViewManager.CreateDataView(_dataView.Table);
                    }
                    else
                    {
                        dv = new DataView(_dataView.Table, string.Empty, string.Empty, DataViewRowState.CurrentRows);
                    }

                    // AddNew supplies a row with the table's columns; passing true to the wrapper
                    // nulls every value.
                    var rowView = dv.AddNew();
                    _cachedSchemaRow = new DataRowViewWrapper(rowView, _identifiersThisTable, true);
                }
                return _cachedSchemaRow;
            }
        }

        /// <summary>
        /// Applies a row filter expression, combined with the original row filter.
        /// An empty filter restores the original row filter.
        /// </summary>
        public void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            // Same combining and restoring rules as ApplyFilter, but the filter is a ready
            // RowFilter expression and parameters is not used.
            var settings = (this._dataView.DataViewManager != null) ? this._dataView.DataViewManager.DataViewSettings[this._dataView.Table.TableName] : null;

            if (string.IsNullOrEmpty(filter))
            {
                if (settings != null)
                {
                    settings.RowFilter = _originalRowFilter;
                    _dataView.RowFilter = _originalRowFilter;
                }
                else
                {
                    _dataView.RowFilter = _originalRowFilter;
                }

                return;
            }

            string newFilter = filter;
            if (!string.IsNullOrEmpty(_originalRowFilter))
            {
                newFilter = string.Format("({0}) AND ({1})", _originalRowFilter, filter);
            }

            // The view and the manager settings are given the same combined filter; this method is
            // also what Rows calls to reset the filter.
            _dataView.RowFilter = newFilter;
            if (settings != null)
            {
                settings.RowFilter = newFilter;
            }
        }

        private static string EscapeArgumentForRowFilter(string rowFilter)
        {
            // first remove the quotes
            string parameter = rowFilter.Substring(1, rowFilter.Length - 2);
            StringBuilder sb = new StringBuilder();

            foreach (char c in parameter)
            {
                switch (c)
                {
                    case '%':
                    case '*':
                    case '[':
                    case ']':
                        // LIKE wildcards and brackets are bracketed so they match literally, for
                        // example '50%' becomes 50[%].
                        sb.Append(string.Concat(@"[", c, @"]"));
                        break;
                    default:
                        sb.Append(c);
                        break;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Called part by part with already translated sub-expressions in arguments; the returned
        /// string is a RowFilter fragment, and null marks a part that this view cannot translate.
        /// </summary>
        public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            switch (part)
            {
                case LlExpressionPart.Unknown:
                    return null;

                case LlExpressionPart.Boolean: // argumentCount = 1 > 'name' = value
                    if (arguments[0] != null)
                        return ((bool)arguments[0]) ? "true" : "false";
                    else
                        return "null";

                case LlExpressionPart.Text: // argumentCount = 1 > 'name' = value
                    // Text literals are single-quoted with embedded quotes doubled, for example
                    // it's becomes 'it''s'.
                    if (arguments[0] != null)
                        return String.Format("'{0}'", arguments[0].ToString().Replace("'", "''"));
                    else
                        return "null";

                case LlExpressionPart.Number: // argumentCount = 1 > 'name' = value
                    // Invariant formatting keeps the decimal point, for example 1.5 stays 1.5 on
                    // any culture.
                    if (arguments[0] != null)
                        return String.Format(System.Globalization.CultureInfo.InvariantCulture.NumberFormat, "{0}", arguments[0]);
                    else
                        return "null";

                case LlExpressionPart.Date: // argumentCount = 1 > 'name' = value
                    // Dates are written as #month/day/year time#, for example #03/07/2024
                    // 14:05:00.000#, independent of culture.
                    if (arguments[0] != null)
                        return String.Format("#{0}#", ((DateTime)arguments[0]).ToString("MM/dd/yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture));
                    else
                        return "null";

                case LlExpressionPart.UnaryOperatorSign: // argumentCount = 1
                    return String.Format("(-({0}))", arguments[0]);

                case LlExpressionPart.UnaryOperatorNegation: // argumentCount = 1
                    return String.Format("(NOT ({0}))", arguments[0]);

                case LlExpressionPart.BinaryOperatorAdd: // argumentCount = 2
                    return String.Format("({0}+{1})", arguments[0], arguments[1]);

                case LlExpressionPart.BinaryOperatorSubtract: // argumentCount = 2
                    return String.Format("({0}-{1})", arguments[0], arguments[1]);

                case LlExpressionPart.BinaryOperatorMultiply: // argumentCount = 2
                    return String.Format("({0}*{1})", arguments[0], arguments[1]);

                case LlExpressionPart.BinaryOperatorDivide: // argumentCount = 2
                    return String.Format("({0}/{1})", arguments[0], arguments[1]);

                case LlExpressionPart.BinaryOperatorModulo: // argumentCount = 2
                    return String.Format("({0}%{1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationXor: // argumentCount = 2
                    // a XOR b == (a && !b) || (!a && b)
                    return String.Format("(({0} AND NOT {1}) OR (NOT {0} AND {1}))", arguments[0], arguments[1]);

                case LlExpressionPart.RelationOr: // argumentCount = 2
                    return String.Format("({0} OR {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationAnd: // argumentCount = 2
                    return String.Format("({0} AND {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationEqual: // argumentCount = 2
                    // For multi-value parameters arguments[1] already holds a list, giving (field
                    // IN (list)); an empty list makes the comparison always false.
                    if (name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        if (!string.IsNullOrEmpty((string)arguments[1]))
                            return string.Format("({0} IN ({1}))", arguments[0], arguments[1]);
                        else
                            return "(1=0)";

                    else
                        return String.Format("({0} = {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationNotEqual: // argumentCount = 2
                    if (name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
                        if (!string.IsNullOrEmpty((string)arguments[1]))
                            return string.Format("(NOT ({0} IN ({1})))", arguments[0], arguments[1]);
                        else
                            return "(1=1)";

                    else
                        return String.Format("({0} <> {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationGreaterThan: // argumentCount = 2
                    return String.Format("({0} > {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationGreaterThanOrEqual: // argumentCount = 2
                    return String.Format("({0} >= {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationLessThan: // argumentCount = 2
                    return String.Format("({0} < {1})", arguments[0], arguments[1]);

                case LlExpressionPart.RelationLessThanOrEqual: // argumentCount = 2
                    return String.Format("({0} <= {1})", arguments[0], arguments[1]);


                case LlExpressionPart.Function:
                    switch (name.ToString().ToUpper())
                    {
                        case "":
                            // An unnamed function only groups its argument in parentheses.
                            return String.Format("({0})", arguments[0]);

                        // String functions:
                        case "ISNULL":
                            // A null value is replaced by the sentinel text and then compared, so
                            // the expression is true when the value is null.
                            return String.Format("(CONVERT(ISNULL({0},'CMBTNULL'), 'System.String')='CMBTNULL')", arguments[0]);

                        case "STARTSWITH":
                            // STARTSWITH, ENDSWITH and CONTAINS become LIKE patterns; the argument
                            // is unquoted and its wildcards escaped first.
                            return String.Format("({0} LIKE '{1}%')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));

                        case "ENDSWITH":
                            return String.Format("({0} LIKE '%{1}')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));

                        case "CONTAINS":
                            return String.Format("({0} LIKE '%{1}%')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));

                        case "MID$":
                            // The start is zero-based in the report and one-based in SUBSTRING, so
                            // start 2 becomes SUBSTRING(x,3,n); a negative start returns null and
                            // a call with no length returns an empty string.
                            Int64 negativeTester = Convert.ToInt64(arguments[1]);
                            if (negativeTester < 0)
                                return null;
                            else
                                if (argumentCount == 3)
                                    return String.Format("(SUBSTRING({0},{1},{2}))", arguments[0], negativeTester + 1, arguments[2]);
                                else
                                    return String.Empty;

                        case "LEFT$":
                            return String.Format("(SUBSTRING({0},1,{1}))", arguments[0], arguments[1]);

                        case "LEN":
                            return String.Format("(LEN({0}))", arguments[0]);

                        case "EMPTY":
                            // With one argument only the raw length is tested; with more arguments
                            // the value is trimmed first.
                            if (argumentCount == 1) // length only
                                return String.Format("(LEN({0})=0)", arguments[0]);
                            else                     // trimmed
                                return String.Format("(LEN(TRIM({0}))=0)", arguments[0]);

                        case "ATRIM$":
                            return String.Format("(TRIM({0}))", arguments[0]);

                        case "COND":
                            return String.Format("(IIF({0},{1},{2}))", arguments[0], arguments[1], arguments[2]);

                        case "DATEINRANGE":
                            // DATEINRANGE and NUMINRANGE both become inclusive bounds checks.
                            return String.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);

                        case "NUMINRANGE":
                            return String.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);

                        default:
                            return null;
                    }

                case LlExpressionPart.Field:
                    if (arguments[0] == null)
                        return null;
                    string fieldEvaluatedName = arguments[0].ToString();
                    // only evaluate fields in our own table and not nested fields (User variables)
                    if (!fieldEvaluatedName.StartsWith(TableName + @".") || fieldEvaluatedName.Contains(@"@"))
                        return null;
                    // return just the field name escaped in brackets
                    return String.Format(@"[{0}]", fieldEvaluatedName.Substring(TableName.Length + 1));
            }

            return null;
        }

        /// <summary>
        /// Execution of a native aggregate function, e.g. for a ListLabel Cross Data Table Aggregation
        /// </summary>
        public object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args)
        {
            // The enum name is used as the Compute function name except for the sample deviation
            // and variance, which map to STDEV and VAR, for example Sum with expression Amount
            // gives "Sum(Amount)".
            string function = args.Function.ToString();
            switch (args.Function)
            {
                case NativeAggregateFunction.StdDevSamp:
                    function = "STDEV";
                    break;
                case NativeAggregateFunction.VarSamp:
                    function = "VAR";
                    break;
            }
            var aggregateExpression = string.Format("{0}({1})", function, args.Expression);
            // Compute runs on the underlying DataTable, so the view's row filter is not applied
            // and only args.Filter restricts the rows.
            return _dataView.Table.Compute(aggregateExpression, args.Filter);
        }

        public bool SupportsNativeAggregateFunction(NativeAggregateFunction functionInstance)
        {
            switch (functionInstance)
            {
                // Population deviation and variance are reported as unsupported; every other
                // aggregate is reported as supported.
                case NativeAggregateFunction.StdDevPop:
                case NativeAggregateFunction.VarPop:
                    return false;
            }
            return true;
        }

        public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args)
        {
            // Rejects any expression with an operator after at least one character, so "Amount*2"
            // fails while "Amount" and "-Amount" pass.
            var r = new Regex(@"(.+?)\s*[%+\-*/>=<!]");
            var match = r.Match(args.Expression);
            if (match.Success)
            {
                args.ErrorId = 3846;
                return false;
            }
            return true;
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            // Clearing the cache forces SchemaRow to rebuild with the new columns; the list is
            // copied, so later changes to the passed collection do not affect it.
            this._cachedSchemaRow = null;
            this._identifiersThisTable = new List<string>(identifiers);
        }

        public bool SetOption(TableOption option, object value)
        {
            if (option == TableOption.QueryIsDistinct)
            {
                // Projects the view, including its current filter and sort, onto the used columns;
                // with no identifiers the empty array keeps all columns.
                var dataTable = this._dataView.ToTable(false, _identifiersThisTable.ToArray());
                // With no identifiers the comparer uses every column of the projected table, so
                // distinctness always covers the columns that are present.
                var comparer = new DistinctRowComparer<DataRow>(_identifiersThisTable.Count == 0 ? 
                    dataTable.Columns.OfType<DataColumn>().Select(c=>c.ColumnName).ToList() : _identifiersThisTable);
                // CopyToDataTable throws on an empty sequence, so empty tables skip deduplication.
                if (dataTable.Rows.Count > 0)
                {
                    var newDataTable = dataTable.Rows.OfType<DataRow>().Distinct(comparer).CopyToDataTable();
                    // The distinct rows are merged back into the cleared projected table, which
                    // keeps its schema and name.
                    dataTable.Rows.Clear();
                    dataTable.Merge(newDataTable);
                }
                // From here on, Count, Rows, sorting and filtering act on the deduplicated copy
                // and no longer on the original view.
                _dataView = dataTable.DefaultView;
                return true;
            }
            return false;
        }

        public bool GetOption(TableOption option, ref object value)
        {
            // No option can be read; the value is left unchanged.
            return false;
        }

        /// <summary>
        /// A Distinct Row comparer class.
        /// </summary>
        /// <typeparam name="TRow"></typeparam>
        private sealed class DistinctRowComparer<TRow> : IEqualityComparer<TRow> where TRow : DataRow
        {
            /// <summary>
            /// Columns compared by Equals and hashed by GetHashCode; both must use the same list
            /// for Distinct to work.
            /// </summary>
            private List<string> _identifiersThisTable;

            public DistinctRowComparer(List<string> distinctIdentifiers)
            {
                _identifiersThisTable = distinctIdentifiers;
            }

            public bool Equals(TRow left, TRow right)
            {
                if (object.ReferenceEquals(left, right))
                    return true;

                if (left == null || right == null)
                    return false;

                // Rows from tables with different column counts are never equal.
                if (left.Table.Columns.Count != right.Table.Columns.Count)
                    return false;

                foreach (var column in _identifiersThisTable)
                {
                    if (!AreEqual(left[column], right[column]))
                        return false;
                }
                return true;
            }

            public int GetHashCode(TRow row)
            {
                var hashUsedIdentifieds = 0;
                unchecked
                {
                    hashUsedIdentifieds = 13;
                    foreach (var column in _identifiersThisTable)
                    {
                        // Seed 13, multiplier 7; unchecked lets the running hash wrap around on
                        // overflow instead of throwing.
                        hashUsedIdentifieds = (hashUsedIdentifieds * 7) + row[column].GetHashCode();
                    }
                }
                return hashUsedIdentifieds;
            }


            internal bool AreEqual(object left, object right)
            {
                // Two DBNull values are the same instance and match here, but null or DBNull
                // against any other value is unequal.
                if (left == right)
                    return true;
                if (left == null || left == DBNull.Value || right == null || right == DBNull.Value)
                    return false;
                // Values that differ under Equals can still match when both are rank-1 arrays with
                // equal elements.
                return left.Equals(right) || left.GetType().IsArray && CompareArrays((Array)left, right as Array);
            }

            private static bool AreElementEqual(object left, object right)
            {
                if (left == right)
                    return true;
                if (left == null || left == DBNull.Value || right == null || right == DBNull.Value)
                    return false;
                return left.Equals(right);
            }

            private bool CompareArrays(Array left, Array right)
            {
                // Only one-dimensional arrays of equal length are compared.
                if (right == null || 1 != right.Rank || 1 != left.Rank || left.Length != right.Length)
                    return false;
                int lowerBound1 = left.GetLowerBound(0);
                int lowerBound2 = right.GetLowerBound(0);
                // Zero-based arrays of identical type with byte, short, int, long or string
                // elements take the typed path; UInt16, UInt32 and all other types use the general
                // loop.
                if (left.GetType() == right.GetType() && lowerBound1 == 0 && lowerBound2 == 0)
                {
                    switch (Type.GetTypeCode(left.GetType().GetElementType()))
                    {
                        case TypeCode.UInt16:
                        case TypeCode.UInt32:
                            break;
                        case TypeCode.Byte:
                            return this.CompareEquatableArray((byte[])left, (byte[])right);
                        case TypeCode.Int16:
                            return this.CompareEquatableArray((short[])left, (short[])right);
                        case TypeCode.Int32:
                            return this.CompareEquatableArray((int[])left, (int[])right);
                        case TypeCode.Int64:
                            return this.CompareEquatableArray((long[])left, (long[])right);
                        case TypeCode.String:
                            return this.CompareEquatableArray((string[])left, (string[])right);
                    }
                }
                // The general loop walks both arrays from their own lower bounds and compares
                // boxed elements with the same null and DBNull rules.
                int num1 = lowerBound1 + left.Length;
                while (lowerBound1 < num1)
                {
                    if (!DistinctRowComparer<TRow>.AreElementEqual(left.GetValue(lowerBound1), right.GetValue(lowerBound2)))
                        return false;
                    ++lowerBound1;
                    ++lowerBound2;
                }
                return true;
            }

            private bool CompareEquatableArray<TElement>(
              TElement[] left,
              TElement[] right)
              where TElement : IEquatable<TElement>
            {
                if (left == right)
                    return true;
                if (left == null || right == null)
                    return false;
                if (left.Length != right.Length)
                    return false;
                for (int index = 0; index < left.Length; ++index)
                {
                    // Elements are compared with their IEquatable Equals in index order, stopping
                    // at the first mismatch.
                    if (!left[index].Equals(right[index]))
                        return false;
                }
                return true;
            }
        }
    }
}
