/*
 * A SQL statement split into clauses. Read-only properties hold the parsed parts and record
 * whether parsing succeeded. Settable overrides and AndWhere sit beside those parts. ToSql renders
 * the statement for a given DbCommandType, and Clone returns another ITokenizedSqlQuery.
 */
using System.Collections.Generic;

namespace evrilix.Reporting.DataProviders.SqlTokenizer
{
    internal interface ITokenizedSqlQuery
    {
        bool SuccessfullyParsed { get; }
        string OriginalSql { get; }
        string Select { get; }
        bool Distinct { get; }
        int? Limit { get; }
        string From { get; }
        string Join { get; }
        string Where { get; }
        string GroupBy { get; }
        string Having { get; }
        string OrderBy { get; }
        /// <summary>
        /// The nullable int and bool types let these overrides stay unset, as distinct from any
        /// chosen value.
        /// </summary>
        int? LimitOverride { get; set; }
        string SelectOverride { get; set; }
        string AndWhere { get; set; }
        string WhereOverride { get; set; }
        string FromOverride { get; set; }
        string JoinOverride { get; set; }
        string OrderByOverride { get; set; }
        bool? DistinctOverride { get; set; }
        string ToSql(DbCommandType dbType);
        ITokenizedSqlQuery Clone();
        void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary);
    }
}
