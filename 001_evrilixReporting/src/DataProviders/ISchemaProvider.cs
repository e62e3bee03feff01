/*
 * Supplies schema names and physical table names for both sides of a parent-child relation; hidden
 * from property grids and IntelliSense.
 */
using System.ComponentModel;

namespace evrilix.Reporting.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface ISchemaProvider
    {
        string ParentTableSchema { get; }
        string ChildTableSchema { get; }
        string PhysicalParentTableName { get; }
        string PhysicalChildTableName { get; }
    }
}
