/*
 * Holds one column's name, .NET type, content and LlFieldType, all set once by the constructor and
 * exposed as read-only ITableColumn properties.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>A column with fixed name, type and content.</summary>
    internal class TrivialTableColumn : ITableColumn
    {
        public TrivialTableColumn(string columnName, Type dataType, object content, LlFieldType fieldType)
        {
            ColumnName = columnName;
            DataType = dataType;
            Content = content;
            FieldType = fieldType;
        }

        public string ColumnName { get; }
        public Type DataType { get; }
        public object Content { get; }
        public LlFieldType FieldType { get; }
    }
}
