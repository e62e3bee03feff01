/*
 * A table column that also exposes its original data type as a string, besides the .NET Type.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ISqlTableColumn : ITableColumn
    {
        string OriginalDataType { get; }
    }
}
