/*
 * Three ways to locate namespaces: not at all, in the first element only, or everywhere.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum AutoResolveNamespacesMode
    {
        None = 0,
        SearchInFirstElement = 1,
        SearchEverywhere = 2,
    }
}
