/*
 * Produces a tokenized form of a SQL query as an ITokenizedSqlQuery.
 */
namespace evrilix.Reporting.DataProviders.SqlTokenizer
{
    internal interface ISqlTokenizer
    {
        ITokenizedSqlQuery GetTokenizedQuery();
    }
}
