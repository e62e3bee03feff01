/*
 * A named table exposes its rows, its sort descriptions and a schema row. Capability flags for
 * count, sorting, advanced sorting and filtering sit beside Count, ApplySort and ApplyFilter, so
 * callers can test a flag before using the matching member.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface ITable
    {
        bool SupportsCount { get; }
        bool SupportsSorting { get; }
        bool SupportsAdvancedSorting { get; }
        bool SupportsFiltering { get; }
        void ApplySort(string sortDescription);
        void ApplyFilter(string filter);
        int Count { get; }
        string TableName { get; }
        IEnumerable<ITableRow> Rows { get; }
        ReadOnlyCollection<string> SortDescriptions { get; }
        ITableRow SchemaRow { get; }
    }
}
