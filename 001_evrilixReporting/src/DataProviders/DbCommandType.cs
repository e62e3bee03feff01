/*
 * Tags the command family a query targets; ITokenizedSqlQuery.ToSql takes one of these values to
 * render its SQL.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum DbCommandType
    {
        Generic = 0,
        SqlCommand = 1,
        AdomdCommand = 2,
        AccessCommand = 3,
        PostgresSQLCommand = 4,
        OracleCommand = 5,
        MySqlCommand = 6,
        OleDbCommand = 7,
        OdbcCommand = 8,
    }
}
