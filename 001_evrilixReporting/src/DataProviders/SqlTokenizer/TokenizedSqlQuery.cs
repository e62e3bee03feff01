/*
 * Holds the clauses of a parsed SQL SELECT as read-only strings plus settable overrides, and ToSql
 * reassembles them into query text for a given database command type. Each override that is set
 * replaces its parsed clause, and AndWhere is combined with the effective WHERE. The row limit is
 * written as TOP, as LIMIT or as an Oracle ROWNUM wrapper depending on the command type. Derived
 * classes supply cloning and alias extraction, and CloneOptionalMembersFrom lets a clone take over
 * a source's override values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace evrilix.Reporting.DataProviders.SqlTokenizer
{
    internal abstract class TokenizedSqlQuery : ITokenizedSqlQuery
    {
        private readonly bool _successfullyParsed;

        private readonly string _originalQuery;
        private readonly string _select;
        /// <summary>
        /// Row limit taken from the parsed query; null means none.
        /// </summary>
        private readonly Int32? _topNLimit;
        private readonly bool _isDistinct;
        private readonly string _from;
        private readonly string _join;
        private readonly string _where;
        private readonly string _groupBy;
        private readonly string _having;
        private readonly string _orderBy;
        private readonly string _union;

        public abstract ITokenizedSqlQuery Clone();
        public abstract void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary);

        public TokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, string having, string orderBy, int? topNLimit, string union, bool successfullyParsed)
        {
            this._successfullyParsed = successfullyParsed;
            this._originalQuery = originalQuery;
            this._select = select;
            this._isDistinct = isDistinct;
            this._from = from;
            this._join = join;
            this._where = where;
            this._groupBy = groupBy;
            this._having = having;
            this._orderBy = orderBy;
            this._union = union;
            this._topNLimit = topNLimit;
        }

        public string ToSql(DbCommandType dbComandType)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine();
            sb.Append("SELECT ");
            Int32? limit;

            // When DistinctOverride is set it decides either way, so false removes a parsed
            // DISTINCT.
            if (DistinctOverride != null ? DistinctOverride.GetValueOrDefault() : Distinct)
            {
                sb.Append("DISTINCT ");
            }

            // LimitOverride takes precedence over the parsed limit whenever it is not null.
            limit = LimitOverride ?? Limit;
            if (limit != null)
            {
                // SQL Server and Access take TOP right after SELECT and DISTINCT, e.g. SELECT
                // DISTINCT TOP 10 followed by the column list.
                if (dbComandType == DbCommandType.SqlCommand ||
                    dbComandType == DbCommandType.AccessCommand)
                {
                    sb.Append("TOP ");
                    sb.Append(limit.Value.ToString());
                    sb.Append(" ");
                }
            }

            // An empty SelectOverride falls back to the parsed list. For FromOverride and
            // JoinOverride, by contrast, any non-null value wins, even an empty one.
            if (!string.IsNullOrEmpty(SelectOverride))
                sb.AppendLine(SelectOverride);
            else if (!string.IsNullOrEmpty(Select))
                sb.AppendLine(Select);

            if (FromOverride != null)
                sb.Append("FROM ").AppendLine(FromOverride);
            else if (!string.IsNullOrEmpty(From))
                sb.Append("FROM ").AppendLine(From);

            if (JoinOverride != null)
                sb.AppendLine(JoinOverride);
            else if (!string.IsNullOrEmpty(Join))
                sb.AppendLine(Join);

            // For example, Where a=1 and AndWhere b=2 give WHERE (a=1) AND (b=2). With no WHERE,
            // AndWhere stands alone. WhereOverride replaces the parsed WHERE whenever it is not
            // null.
            bool hasAndWhere = !string.IsNullOrEmpty(AndWhere);
            string where = WhereOverride != null ? WhereOverride : Where;
            if (hasAndWhere)
            {
                if (string.IsNullOrEmpty(where))
                {
                    sb.Append("WHERE ").AppendLine(AndWhere);
                }
                else
                {
                    sb.Append("WHERE (").Append(where).Append(") AND (").Append(AndWhere).Append(')');
                }
            }
            else if (!string.IsNullOrEmpty(where))
            {
                sb.Append("WHERE ").AppendLine(where);
            }

            if (!string.IsNullOrEmpty(GroupBy))
                sb.Append("GROUP BY ").AppendLine(GroupBy);

            if (!string.IsNullOrEmpty(Having))
                sb.Append("HAVING ").AppendLine(Having);

            if (!string.IsNullOrEmpty(Union))
                sb.AppendLine(Union);

            // An empty OrderByOverride drops ORDER BY entirely; only a null override falls back to
            // the parsed clause.
            if (OrderByOverride != null)
            {
                if (OrderByOverride.Length > 0)
                    sb.Append("ORDER BY ").AppendLine(OrderByOverride);
            }
            else if (!string.IsNullOrEmpty(OrderBy))
            {
                sb.Append("ORDER BY ").AppendLine(OrderBy);
            }

            // Oracle wraps the whole text, so a limit of 10 gives SELECT * FROM( ... ) WHERE
            // ROWNUM <= 10. Command types other than those handled here get no limit in the text.
            if (limit != null)
            {
                // PostgreSQL and MySQL => add limit at the end
                if (dbComandType == DbCommandType.PostgresSQLCommand ||
                    dbComandType == DbCommandType.MySqlCommand)
                {
                    sb.Append("LIMIT ");
                    sb.Append(limit.Value.ToString());
                    sb.Append(" ");
                }
                else if (dbComandType == DbCommandType.OracleCommand)
                {
                    sb.Insert(0, "SELECT * FROM( ");
                    sb.Append(" ) WHERE ROWNUM <= ");
                    sb.Append(limit.Value.ToString());
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Copies SelectOverride, AndWhere and the OrderBy, From, Join, Where and Distinct
        /// overrides from source, then returns this instance. LimitOverride keeps its own value.
        /// </summary>
        protected ITokenizedSqlQuery CloneOptionalMembersFrom(ITokenizedSqlQuery source)
        {
            this.SelectOverride = source.SelectOverride;
            this.AndWhere = source.AndWhere;
            this.OrderByOverride = source.OrderByOverride;
            this.FromOverride = source.FromOverride;
            this.JoinOverride = source.JoinOverride;
            this.WhereOverride = source.WhereOverride;
            this.DistinctOverride = source.DistinctOverride;

            return this;
        }

        public string OriginalSql
        {
            get { return _originalQuery; }
        }

        public string Select
        {
            get { return _select; }
        }

        public Int32? Limit
        {
            get { return _topNLimit; }
        }

        public bool Distinct
        {
            get { return _isDistinct; }
        }

        public string From
        {
            get { return _from; }
        }

        public string Join
        {
            get { return _join; }
        }

        public string Where
        {
            get { return _where; }
        }

        public string GroupBy
        {
            get { return _groupBy; }
        }

        public string Having
        {
            get { return _having; }
        }

        public string Union
        {
            get { return _union; }
        }

        public string OrderBy
        {
            get { return _orderBy; }
        }

        public bool SuccessfullyParsed
        {
            get { return _successfullyParsed; }
        }

        /// <summary>
        /// Settable members read by ToSql; null means the parsed clause is used.
        /// </summary>
        public string SelectOverride { get; set; }
        public string AndWhere { get; set; }
        public string WhereOverride { get; set; }
        public string OrderByOverride { get; set; }
        public string FromOverride { get; set; }
        public string JoinOverride { get; set; }
        public bool? DistinctOverride { get; set; }
        public Int32? LimitOverride { get; set; }
    }
}
