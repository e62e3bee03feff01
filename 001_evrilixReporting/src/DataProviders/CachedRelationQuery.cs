/*
 * Holds one relation's tokenized SQL together with the command text generated from it.
 */
namespace evrilix.Reporting.DataProviders {
  internal class CachedRelationQuery {
    public SqlTokenizer.ITokenizedSqlQuery TokenizedSql { get; set; }
    public string CommandText { get; set; }
  }
}
