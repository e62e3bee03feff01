/*
 * Kinds of data source parameter value; numbering starts at one, so zero matches no member.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum DatasourceParameterType
    {
        Text = 1,
        Number = 2,
        Date = 3,
    }
}
