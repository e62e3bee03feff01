/*
 * Kinds of cell content, numbered zero to five, which keep empty, blank and error cells apart from
 * number, string and boolean values.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum CellType
    {
        CELLTYPE_EMPTY = 0,
        CELLTYPE_NUMBER = 1,
        CELLTYPE_STRING = 2,
        CELLTYPE_BOOLEAN = 3,
        CELLTYPE_BLANK = 4,
        CELLTYPE_ERROR = 5,
    }
}
