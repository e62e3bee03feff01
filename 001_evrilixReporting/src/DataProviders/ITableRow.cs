/*
 * A row with its columns; it opens child tables through a relation, and parent rows where
 * SupportsGetParentRow allows.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface ITableRow
    {
        bool SupportsGetParentRow { get; }
        string TableName { get; }
        ReadOnlyCollection<ITableColumn> Columns { get; }
        ITable GetChildTable(ITableRelation relation);
        ITableRow GetParentRow(ITableRelation relation);
    }
}
