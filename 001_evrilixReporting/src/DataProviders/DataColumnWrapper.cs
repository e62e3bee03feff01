/*
 * Holds one column's name, .NET type and current value for a row wrapper. The name and type are
 * fixed at construction, while Content can still be replaced afterwards.
 */
namespace evrilix.Reporting.DataProviders
{
    using System;
    using System.Diagnostics;

    /// <summary>
    /// A DataColumn is a field of a table.
    /// </summary>
    [DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}")]
    internal class DataColumnWrapper : ITableColumn
    {
        public object Content { get; set; }

        public Type DataType { get; private set; }

        public string ColumnName { get; private set; }

        public LlFieldType FieldType
        {
            // Every column reports the unknown field type, whatever its DataType is.
            get { return LlFieldType.Unknown; }
        }

        public DataColumnWrapper(string columnName, Type dataType, object content)
        {
            Content = content;
            DataType = dataType;
            ColumnName = columnName;
        }
    }
}
