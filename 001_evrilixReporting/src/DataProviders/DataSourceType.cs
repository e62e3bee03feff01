/*
 * Five kinds of database source, stored as consecutive integers starting at zero.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum DataSourceType
    {
        OleDb = 0,
        Sql = 1,
        SqlFile = 2,
        Oracle = 3,
        Odbc = 4,
    }
}
