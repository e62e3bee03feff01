/*
 * Kinds of property: a plain column, several collection shapes, or a class.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum PropertyType
    {
        Column = 0,
        Enumerable = 1,
        Array = 2,
        GenericEnumerable = 3,
        ListSource = 4,
        Class = 5,
    }
}
