/*
 * One column: its name, its .NET type, its content as an object, and its report field type.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    public interface ITableColumn
    {
        string ColumnName { get; }
        Type DataType { get; }
        object Content { get; }
        LlFieldType FieldType { get; }
    }
}
