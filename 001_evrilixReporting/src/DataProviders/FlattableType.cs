/*
 * How far a structure can be flattened: not at all, one level, or entirely.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum FlattableType
    {
        NotFlattable = 0,
        FirstLevelFlattable = 1,
        EntirelyFlattable = 2,
    }
}
