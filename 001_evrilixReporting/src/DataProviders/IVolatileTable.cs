/*
 * A read-write flag saying whether a table's data must be refreshed; hidden from property grids
 * and IntelliSense.
 */
using System.ComponentModel;

namespace evrilix.Reporting.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IVolatileTable
    {
        bool NeedsRefresh { get; set; }
    }
}
