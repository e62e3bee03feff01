/*
 * Two node shapes: a flat node or a table node.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum NodeType
    {
        Flat = 0,
        Table = 1,
    }
}
