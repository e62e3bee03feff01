/*
 * Splits a SQL SELECT statement into its select list, FROM, joins, WHERE, GROUP BY, HAVING, ORDER
 * BY, UNION text and row limit, in one of two ways. SqlGrammarTokenizer parses with an Irony
 * parser for the given LanguageData and cuts each clause out of the original query by its node's
 * span. SqlRegexTokenizer scans the characters for clause keywords that are outside quotes,
 * brackets, parentheses and "--" comments, and takes the text between them. Each tokenizer returns
 * its own TokenizedSqlQuery subclass, which keeps its constructor arguments for Clone and reads
 * select-list aliases in its own way. GetTokenizedQuery returns null when the grammar rejects the
 * query or no leading SELECT is found, and leaves the reasons in ParseErrors.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using Irony;
using Irony.Parsing;

namespace evrilix.Reporting.DataProviders.SqlTokenizer
{
    /// <summary>A query split into its clauses, with the aliases of its select list (alias to column or expression).</summary>
    internal class GrammarTokenizedSqlQuery : TokenizedSqlQuery
    {
        /// <summary>
        /// The constructor arguments in parameter order. Clone passes them to
        /// Activator.CreateInstance, so their order and types must keep matching the constructor.
        /// </summary>
        private readonly object[] _args;
        /// <summary>
        /// Pairs of alias and column or expression text, in select-list order.
        /// </summary>
        private readonly List<KeyValuePair<string, string>> _aliases;

        public GrammarTokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, string having, string orderBy, int? topNLimit, string union, List<KeyValuePair<string, string>> aliases)
            : base(originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topNLimit, union, true)
        {
            _args = new object[] { originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topNLimit, union, aliases };
            _aliases = aliases;
        }

        public override ITokenizedSqlQuery Clone()
        {
            // This rebuilds an equal query from the saved arguments. LimitOverride and the members
            // copied by CloneOptionalMembersFrom are set after construction and are not in _args,
            // so they are copied across afterwards.
            var clone = (GrammarTokenizedSqlQuery)Activator.CreateInstance(typeof(GrammarTokenizedSqlQuery), _args);
            clone.LimitOverride = LimitOverride;
            return clone.CloneOptionalMembersFrom(this);
        }

        public override void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary)
        {
            foreach (KeyValuePair<string, string> alias in _aliases)
            {
                // The indexer overwrites existing keys. An alias already in the target, or
                // repeated later in the list, ends up with the last value.
                targetDictionary[alias.Key] = alias.Value;
            }
        }
    }

    /// <summary>Splits a SELECT statement by the <see cref="SqlGrammar"/>.</summary>
    internal class SqlGrammarTokenizer : ISqlTokenizer
    {
        private readonly string _query;
        private readonly LanguageData _language;

        public SqlGrammarTokenizer(string query, LanguageData language)
        {
            _query = query;
            _language = language;
        }

        /// <summary>The parser's messages of the last <see cref="GetTokenizedQuery"/>.</summary>
        public LogMessageList ParseErrors { get; private set; } = new LogMessageList();

        /// <summary>Returns the split query, or null if the grammar does not accept it.</summary>
        public ITokenizedSqlQuery GetTokenizedQuery()
        {
            // A new Parser is built on each call from the shared LanguageData. Failure is read
            // from the returned tree rather than from an exception.
            ParseTree tree = new Parser(_language).Parse(_query);
            if (tree.HasErrors() || tree.Root == null)
            {
                // ParseErrors is replaced only here. A successful call keeps the messages of an
                // earlier failed call.
                ParseErrors = tree.ParserMessages;
                return null;
            }

            // Child returns null for a missing node, and Text and ClauseText accept null, so an
            // absent optional clause comes out as null.
            ParseTreeNode select = Child(tree.Root, "selectStmt");
            var aliases = new List<KeyValuePair<string, string>>();
            // Each select item has the expression as its first child and may have an "alias"
            // child. That child is empty when no alias was written, and such items are skipped.
            foreach (ParseTreeNode item in Child(select, "selList").ChildNodes)
            {
                ParseTreeNode alias = Child(item, "alias");
                if (alias == null || alias.ChildNodes.Count == 0)
                {
                    continue;
                }
                ParseTreeNode expression = item.ChildNodes[0];
                ParseTreeNode id = Child(Child(expression, "term"), "id");
                // A lone term that holds an id yields the id's last part, unquoted: "t.[Name]"
                // gives Name. Any other expression yields its own text as written in the query.
                string value = id != null && expression.ChildNodes.Count == 1 ? Unquote(Text(id.ChildNodes[id.ChildNodes.Count - 1])) : Text(expression);
                // The alias name is the last child of the alias node, unquoted: "AS [Total]" gives
                // Total.
                aliases.Add(new KeyValuePair<string, string>(Unquote(Text(alias.ChildNodes[alias.ChildNodes.Count - 1])), value));
            }

            ParseTreeNode restriction = Child(select, "restriction");
            // The statement is DISTINCT when the first token under "restriction" reads DISTINCT in
            // any case. An empty restriction means it is not.
            bool distinct = restriction.ChildNodes.Count > 0 && string.Equals(restriction.ChildNodes[0].FindTokenAndGetText(), "DISTINCT", StringComparison.OrdinalIgnoreCase);
            // TOP wins when both TOP and LIMIT give a number. For example, "TOP 10" gives 10.
            int? limit = Number(Child(select, "top")) ?? Number(Child(select, "limit"));
            // The union list hangs off the root rather than selectStmt, so the union string covers
            // every UNION part together.
            ParseTreeNode unions = Child(tree.Root, "unionList");

            // The lists keep their full text, while ClauseText drops the WHERE, GROUP BY, HAVING
            // and ORDER BY keywords.
            return new GrammarTokenizedSqlQuery(_query, Text(Child(select, "selList")), distinct, Text(Child(select, "fromList")), Text(Child(select, "joinList")),
                ClauseText(Child(select, "where")), ClauseText(Child(select, "groupBy")), ClauseText(Child(select, "having")), ClauseText(Child(select, "orderBy")),
                limit, Text(unions), aliases);
        }

        /// <summary>
        /// Returns the first direct child whose grammar term has the given name, or null. Because
        /// null passes through, lookups chain safely, as in Child(Child(x, "term"), "id").
        /// </summary>
        private static ParseTreeNode Child(ParseTreeNode node, string termName)
        {
            if (node == null)
            {
                return null;
            }
            foreach (ParseTreeNode child in node.ChildNodes)
            {
                if (child.Term.Name == termName)
                {
                    return child;
                }
            }
            return null;
        }

        private string Text(ParseTreeNode node)
        {
            if (node == null || node.Span.Length == 0)
            {
                return null;
            }
            // The text is read from the query rather than from tokens, so the original spacing,
            // casing and quoting inside the span are kept. An empty span returns null, so an empty
            // optional node counts as absent.
            return _query.Substring(node.Span.Location.Position, node.Span.Length).Trim();
        }

        /// <summary>The text of an optional clause without its keywords (the last child is the clause body).</summary>
        private string ClauseText(ParseTreeNode clause)
        {
            // The last child is the clause body, so "WHERE a = 1" yields "a = 1".
            return clause == null || clause.ChildNodes.Count == 0 ? null : Text(clause.ChildNodes[clause.ChildNodes.Count - 1]);
        }

        private static int? Number(ParseTreeNode clause)
        {
            if (clause == null || clause.ChildNodes.Count < 2)
            {
                return null;
            }
            // The count is the second child's token value, as in "TOP 10" or "LIMIT 10". A node
            // with fewer than two children gives null.
            return Convert.ToInt32(clause.ChildNodes[1].Token.Value, CultureInfo.InvariantCulture);
        }

        internal static string Unquote(string identifier)
        {
            // Drops the first and last character when the first is a double quote, "[" or a
            // backtick: "[Order]" gives Order. Strings shorter than two characters and null come
            // back unchanged.
            if (identifier != null && identifier.Length >= 2 && "\"[`".IndexOf(identifier[0]) >= 0)
            {
                return identifier.Substring(1, identifier.Length - 2);
            }
            return identifier;
        }
    }

    /// <summary>A query split by <see cref="SqlRegexTokenizer"/>; <see cref="QueryUntilWhere"/> is the text before the (possible) WHERE clause.</summary>
    internal class RegexTokenizedSqlQuery : TokenizedSqlQuery
    {
        private readonly object[] _args;
        /// <summary>
        /// The pattern for a delimited identifier, whose group 1 is the bare name. It is anchored
        /// with ^ and $ when used.
        /// </summary>
        private readonly string _identifierPattern;

        public RegexTokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, string having, string orderBy, int? topNLimit, string union, bool successfullyParsed, string queryUntilWhere, string identifierPattern)
            : base(originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topNLimit, union, successfullyParsed)
        {
            _args = new object[] { originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topNLimit, union, successfullyParsed, queryUntilWhere, identifierPattern };
            // The query text up to the first top-level WHERE, GROUP BY, HAVING, ORDER BY, UNION or
            // LIMIT keyword.
            QueryUntilWhere = queryUntilWhere;
            _identifierPattern = identifierPattern;
        }

        public string QueryUntilWhere { get; }

        public override ITokenizedSqlQuery Clone()
        {
            var clone = (RegexTokenizedSqlQuery)Activator.CreateInstance(typeof(RegexTokenizedSqlQuery), _args);
            clone.LimitOverride = LimitOverride;
            return clone.CloneOptionalMembersFrom(this);
        }

        /// <summary>Reads "expression AS alias" items of the select list; a delimited alias is read by the identifier pattern.</summary>
        public override void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary)
        {
            if (string.IsNullOrEmpty(Select))
            {
                return;
            }
            // The select list is split only at top-level commas, so "COALESCE(a, b) AS c" stays
            // one item.
            foreach (string item in SqlRegexTokenizer.SplitTopLevel(Select, ','))
            {
                // The lazy first group ends at the first " AS ", so "a AS b" gives value a and
                // alias b. Singleline lets an item span lines, and items without AS give no alias.
                Match match = Regex.Match(item, @"^\s*(.+?)\s+AS\s+(.+?)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (!match.Success)
                {
                    continue;
                }
                string alias = match.Groups[2].Value;
                Match delimited = Regex.Match(alias, "^" + _identifierPattern + "$");
                if (delimited.Success)
                {
                    // A whole-alias match of the identifier pattern is replaced by its bare name.
                    // Any other alias is kept exactly as written.
                    alias = delimited.Groups[1].Value;
                }
                string value = match.Groups[1].Value.Trim();
                int dot = value.LastIndexOf('.');
                // For a plain dotted column reference only the part after the last dot is kept:
                // "t.[Name]" becomes "[Name]", and Unquote then gives Name. Expressions such as "a
                // + 1" keep their full text.
                if (Regex.IsMatch(value, @"^[\w.\[\]""`]+$") && dot >= 0)
                {
                    value = value.Substring(dot + 1);
                }
                targetDictionary[alias] = SqlGrammarTokenizer.Unquote(value);
            }
        }
    }

    /// <summary>The older tokenizer: finds the clause keywords outside parentheses, quotes and comments.</summary>
    internal class SqlRegexTokenizer : ISqlTokenizer
    {
        /// <summary>
        /// Keywords tried at each word start, in this order. The first match wins, and a space in a
        /// two-word keyword matches any run of whitespace.
        /// </summary>
        private static readonly string[] _clauses = { "SELECT", "FROM", "WHERE", "GROUP BY", "HAVING", "ORDER BY", "UNION", "LIMIT" };
        private readonly string _query;
        private readonly string _identifierPattern;

        public SqlRegexTokenizer(string query, string identifierPattern)
        {
            _query = query;
            _identifierPattern = identifierPattern;
        }

        public List<string> ParseErrors { get; } = new List<string>();

        public ITokenizedSqlQuery GetTokenizedQuery()
        {
            // Errors are collected per call. An error does not stop the split, but it marks the
            // result as not successfully parsed.
            ParseErrors.Clear();
            bool balanced;
            List<KeyValuePair<int, string>> keywords = FindTopLevelKeywords(_query, out balanced);
            if (!balanced)
            {
                ParseErrors.Add("Unbalanced parentheses or quotes");
            }
            var clauses = new Dictionary<string, string>();
            for (int i = 0; i < keywords.Count; i++)
            {
                int start = keywords[i].Key + keywords[i].Value.Length;
                // A clause runs from the end of its keyword to the next keyword. For "SELECT a
                // FROM t WHERE x=1" that gives SELECT "a", FROM "t" and WHERE "x=1". UNION instead
                // runs to the end of the query, keyword included.
                int end = keywords[i].Value == "UNION" ? _query.Length : (i + 1 < keywords.Count ? keywords[i + 1].Key : _query.Length);
                // Only the first top-level occurrence of each keyword is kept.
                if (!clauses.ContainsKey(keywords[i].Value))
                {
                    clauses[keywords[i].Value] = (keywords[i].Value == "UNION" ? _query.Substring(keywords[i].Key, end - keywords[i].Key) : _query.Substring(start, end - start)).Trim();
                }
                if (keywords[i].Value == "UNION")
                {
                    // Keywords after UNION belong to the later statements and are not split.
                    break;
                }
            }
            // The first keyword found must be SELECT. Short-circuiting reads keywords[0] only when
            // SELECT is in clauses, so the list is not empty at that point.
            if (!clauses.ContainsKey("SELECT") || keywords[0].Value != "SELECT")
            {
                ParseErrors.Add("No SELECT statement found");
                return null;
            }
            if (!clauses.ContainsKey("FROM"))
            {
                // A missing FROM is recorded, but the split query is still returned.
                ParseErrors.Add("No FROM clause found");
            }

            string select = clauses["SELECT"];
            bool distinct = false;
            int? limit = null;
            // Both groups are optional, so the match always succeeds; Length tells whether
            // anything was found. "DISTINCT TOP 5 a, b" gives distinct, a limit of 5 and "a, b".
            // "TOP 5 DISTINCT a" gives a limit of 5 and keeps "DISTINCT a".
            Match head = Regex.Match(select, @"^(DISTINCT\s+)?(TOP\s+(\d+)\s+)?", RegexOptions.IgnoreCase);
            if (head.Success && head.Length > 0)
            {
                distinct = head.Groups[1].Success;
                if (head.Groups[3].Success)
                {
                    limit = int.Parse(head.Groups[3].Value, CultureInfo.InvariantCulture);
                }
                select = select.Substring(head.Length);
            }
            // A LIMIT made only of digits overrides TOP. "LIMIT 10 OFFSET 5" is not only digits,
            // so it is ignored.
            if (clauses.TryGetValue("LIMIT", out string limitText) && Regex.IsMatch(limitText, @"^\d+$"))
            {
                limit = int.Parse(limitText, CultureInfo.InvariantCulture);
            }

            clauses.TryGetValue("FROM", out string from);
            string join = null;
            if (from != null)
            {
                // The first join keyword ends the table part: "t1 LEFT JOIN t2 ON …" gives from
                // "t1" and join "LEFT JOIN t2 ON …".
                Match joinStart = Regex.Match(from, @"\b(INNER|LEFT|RIGHT|FULL|CROSS|JOIN)\b", RegexOptions.IgnoreCase);
                if (joinStart.Success)
                {
                    join = from.Substring(joinStart.Index).Trim();
                    from = from.Substring(0, joinStart.Index).Trim();
                }
            }

            int untilWhere = _query.Length;
            foreach (KeyValuePair<int, string> keyword in keywords)
            {
                if (keyword.Value == "WHERE" || keyword.Value == "GROUP BY" || keyword.Value == "HAVING" || keyword.Value == "ORDER BY" || keyword.Value == "UNION" || keyword.Value == "LIMIT")
                {
                    // The first such keyword ends the prefix. For "SELECT a FROM t WHERE x=1" that
                    // prefix is "SELECT a FROM t". With none of them, it is the whole query.
                    untilWhere = keyword.Key;
                    break;
                }
            }

            clauses.TryGetValue("WHERE", out string where);
            clauses.TryGetValue("GROUP BY", out string groupBy);
            clauses.TryGetValue("HAVING", out string having);
            clauses.TryGetValue("ORDER BY", out string orderBy);
            clauses.TryGetValue("UNION", out string union);
            return new RegexTokenizedSqlQuery(_query, select, distinct, from, join, where, groupBy, having, orderBy, limit, union,
                ParseErrors.Count == 0, _query.Substring(0, untilWhere).TrimEnd(), _identifierPattern);
        }

        /// <summary>Positions of the clause keywords on the top level of the query.</summary>
        private static List<KeyValuePair<int, string>> FindTopLevelKeywords(string query, out bool balanced)
        {
            var result = new List<KeyValuePair<int, string>>();
            int depth = 0;
            for (int i = 0; i < query.Length; i++)
            {
                char c = query[i];
                // These characters open a quoted span: a single quote, double quote or backtick
                // closes with the same character, and "[" closes with "]". A doubled quote such as
                // 'it''s' works, because it just opens a new span.
                char close = c == '\'' ? '\'' : c == '"' ? '"' : c == '[' ? ']' : c == '`' ? '`' : '\0';
                if (close != '\0')
                {
                    int end = query.IndexOf(close, i + 1);
                    if (end < 0)
                    {
                        // An unclosed quote stops the scan and keeps the keywords found before it.
                        balanced = false;
                        return result;
                    }
                    i = end;
                    continue;
                }
                if (c == '-' && i + 1 < query.Length && query[i + 1] == '-')
                {
                    int end = query.IndexOf('\n', i);
                    // A "--" comment is skipped to the end of its line, or to the end of the
                    // query.
                    i = end < 0 ? query.Length : end;
                    continue;
                }
                if (c == '(')
                {
                    depth++;
                }
                else if (c == ')')
                {
                    depth--;
                }
                else if (depth == 0 && char.IsLetter(c) && (i == 0 || !(char.IsLetterOrDigit(query[i - 1]) || query[i - 1] == '_')))
                {
                    foreach (string clause in _clauses)
                    {
                        // The trailing \b keeps "SELECTED" or "FROMAGE" from matching a keyword.
                        Match match = Regex.Match(query.Substring(i), "^" + clause.Replace(" ", @"\s+") + @"\b", RegexOptions.IgnoreCase);
                        if (match.Success)
                        {
                            result.Add(new KeyValuePair<int, string>(i, clause));
                            // This moves past the keyword; the minus one allows for the loop's own
                            // i++.
                            i += match.Length - 1;
                            break;
                        }
                    }
                }
            }
            // Any depth other than 0, including a negative one from an extra ")", marks the query
            // as unbalanced.
            balanced = depth == 0;
            return result;
        }

        /// <summary>Splits a list at the separator where it is outside parentheses and quotes.</summary>
        internal static List<string> SplitTopLevel(string text, char separator)
        {
            var result = new List<string>();
            int depth = 0, start = 0;
            char quote = '\0';
            // Quotes and brackets are tracked the same way as in FindTopLevelKeywords. Inside
            // them, separators and parentheses are ignored.
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (quote != '\0')
                {
                    if (c == quote)
                    {
                        quote = '\0';
                    }
                }
                else if (c == '\'' || c == '"' || c == '`')
                {
                    quote = c;
                }
                else if (c == '[')
                {
                    quote = ']';
                }
                else if (c == '(')
                {
                    depth++;
                }
                else if (c == ')')
                {
                    depth--;
                }
                else if (c == separator && depth == 0)
                {
                    result.Add(text.Substring(start, i - start));
                    start = i + 1;
                }
            }
            // The last piece is always added and no piece is trimmed. "a, f(b, c)" gives "a" and "
            // f(b, c)"; empty text gives one empty item, and a trailing comma gives an empty last
            // item.
            result.Add(text.Substring(start));
            return result;
        }
    }
}
