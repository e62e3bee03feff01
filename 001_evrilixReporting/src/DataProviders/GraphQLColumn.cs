/*
 * Holds one named cell of a GraphQL result row, with its declared GraphQL type turned into a .NET
 * type through GraphQLHelper.GetDataType and a content value that can be replaced later. CompareTo
 * orders cells: null contents come first, values that both parse as decimals compare numerically,
 * and anything else compares in ordinal string order.
 */
using System;
using System.Diagnostics;

namespace evrilix.Reporting.DataProviders
{
    [DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}")]
    internal class GraphQLColumn : ITableColumn, IComparable<GraphQLColumn>
    {
        public string ColumnName { get; private set; }
        public Type DataType { get; private set; }
        public object Content { get; set; }
        /// <summary>
        /// FieldType is Unknown for every column, whatever DataType holds.
        /// </summary>
        public LlFieldType FieldType => LlFieldType.Unknown;

        public GraphQLColumn(string columnName, string dataType, object content)
        {
            ColumnName = columnName;
            DataType = GraphQLHelper.GetDataType(dataType);
            Content = content;
        }


        /// <summary>
        /// Example: "10" against "9" parses both as decimals and returns 1, where an ordinal string
        /// comparison would have put "10" first; "10" against "abc" falls through to the ordinal
        /// comparison.
        /// </summary>
        public int CompareTo(GraphQLColumn that)
        {
            if (that.Content == null)
            {
                return Content == null ? 0 : 1;
            }

            if (Content == null)
            {
                return -1;
            }

            decimal result, thatResult;
            // decimal.TryParse uses the current culture here, so whether a text such as "1,5"
            // counts as a number depends on that culture.
            if (decimal.TryParse(Content.ToString(), out result) && decimal.TryParse(that.Content.ToString(), out thatResult))
            {
                if (result < thatResult)
                {
                    return -1;
                }
                else if (result == thatResult)
                {
                    return 0;
                }
                else
                {
                    return 1;
                }
            }

            if (string.Compare(Content.ToString(), that.Content.ToString(), StringComparison.Ordinal) < 0)
                return -1;
            else if (string.Compare(Content.ToString(), that.Content.ToString(), StringComparison.Ordinal) == 0)
                return 0;
            else
                return 1;
        }
    }
}
