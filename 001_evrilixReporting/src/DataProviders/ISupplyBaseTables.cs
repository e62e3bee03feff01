/*
 * Lists the names of tables usable as base tables, as a read-only collection.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface ISupplyBaseTables
    {
        ReadOnlyCollection<string> GetBaseTableList();
    }
}
