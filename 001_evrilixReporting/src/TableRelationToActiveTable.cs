/*
 * Where a table sits relative to the active table: above it, the same table, below it, or outside
 * the hierarchy.
 */
namespace evrilix.Reporting
{
    internal enum TableRelationToActiveTable
    {
        Above = 0,
        Current = 1,
        Below = 2,
        NotInHierarchy = 3,
    }
}
