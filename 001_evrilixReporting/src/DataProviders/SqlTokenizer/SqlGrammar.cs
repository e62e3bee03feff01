/*
 * An Irony grammar for SELECT statements with optional UNION, INTERSECT or EXCEPT parts. Because
 * base(false) makes it case-insensitive, keywords match in any case. Comments are skipped as
 * non-grammar terminals. Clauses must appear in the fixed order of selectStmt, and FROM is
 * required. Expression precedence comes from the registered operator levels, not from the shape of
 * the rules.
 */
using Irony.Parsing;

namespace evrilix.Reporting.DataProviders.SqlTokenizer
{
    /// <summary>
    /// Grammar of the SELECT statements a <see cref="DbCommandSetDataProvider"/> accepts. It only has to find the
    /// clauses of a query (select list, FROM, JOINs, WHERE, GROUP BY, HAVING, ORDER BY, TOP/LIMIT, UNION);
    /// queries it does not understand go to the <see cref="SqlRegexTokenizer"/>.
    /// </summary>
    internal class SqlGrammar : Grammar
    {
        public SqlGrammar() : base(false)
        {
            // Block and line comments are dropped by the scanner wherever they appear, so they
            // never reach the rules.
            NonGrammarTerminals.Add(new CommentTerminal("block_comment", "/*", "*/"));
            NonGrammarTerminals.Add(new CommentTerminal("line_comment", "--", "\n", "\r\n"));

            var number = new NumberLiteral("number");
            // A doubled quote inside a string, as in 'it''s', stands for one quote character.
            var text = new StringLiteral("string", "'", StringOptions.AllowsDoubledQuote);
            var plainId = new IdentifierTerminal("plain_id");
            // Quoted identifiers are accepted in three styles, "name", [name] and `name`, none of
            // them with escape sequences.
            var quotedId = new StringLiteral("quoted_id");
            quotedId.AddStartEnd("\"", StringOptions.NoEscapes);
            quotedId.AddStartEnd("[", "]", StringOptions.NoEscapes);
            quotedId.AddStartEnd("`", StringOptions.NoEscapes);
            // Matches named parameters with an @, : or $ prefix and the bare positional ?. The
            // listed prefix characters let the scanner try this terminal only when one of them
            // comes next.
            var parameter = new RegexBasedTerminal("param", @"[@:$][A-Za-z_][A-Za-z0-9_]*|\?", "@", ":", "$", "?");
            var comma = ToTerm(",");
            var not = ToTerm("NOT");

            var stmt = new NonTerminal("stmt");
            var selectStmt = new NonTerminal("selectStmt");
            var unionList = new NonTerminal("unionList");
            var unionPart = new NonTerminal("unionPart");
            var unionKind = new NonTerminal("unionKind");
            var restriction = new NonTerminal("restriction");
            var top = new NonTerminal("top");
            var selList = new NonTerminal("selList");
            var selItem = new NonTerminal("selItem");
            var alias = new NonTerminal("alias");
            var idPart = new NonTerminal("idPart");
            var id = new NonTerminal("id");
            var fromList = new NonTerminal("fromList");
            var fromItem = new NonTerminal("fromItem");
            var joinList = new NonTerminal("joinList");
            var joinItem = new NonTerminal("joinItem");
            var joinKind = new NonTerminal("joinKind");
            var outer = new NonTerminal("outer");
            var joinCondition = new NonTerminal("joinCondition");
            var where = new NonTerminal("where");
            var groupBy = new NonTerminal("groupBy");
            var having = new NonTerminal("having");
            var orderBy = new NonTerminal("orderBy");
            var orderList = new NonTerminal("orderList");
            var orderItem = new NonTerminal("orderItem");
            var direction = new NonTerminal("direction");
            var limit = new NonTerminal("limit");
            var expr = new NonTerminal("expr");
            var exprList = new NonTerminal("exprList");
            var term = new NonTerminal("term");
            var parExpr = new NonTerminal("parExpr");
            var subQuery = new NonTerminal("subQuery");
            var funCall = new NonTerminal("funCall");
            var funName = new NonTerminal("funName");
            var funArgs = new NonTerminal("funArgs");
            var unExpr = new NonTerminal("unExpr");
            var unOp = new NonTerminal("unOp");
            var binExpr = new NonTerminal("binExpr");
            var binOp = new NonTerminal("binOp");
            var notExpr = new NonTerminal("notExpr");
            var isNullExpr = new NonTerminal("isNullExpr");
            var betweenExpr = new NonTerminal("betweenExpr");
            var existsExpr = new NonTerminal("existsExpr");
            var caseExpr = new NonTerminal("caseExpr");
            var caseOperand = new NonTerminal("caseOperand");
            var whenList = new NonTerminal("whenList");
            var whenItem = new NonTerminal("whenItem");
            var elsePart = new NonTerminal("elsePart");
            var castExpr = new NonTerminal("castExpr");
            var typeName = new NonTerminal("typeName");
            var typeArgs = new NonTerminal("typeArgs");

            stmt.Rule = selectStmt + unionList;
            unionList.Rule = MakeStarRule(unionList, unionPart);
            unionPart.Rule = unionKind + selectStmt;
            // "UNION ALL" is its own alternative so that ALL is not read as the start of the next
            // select.
            unionKind.Rule = ToTerm("UNION") | ToTerm("UNION") + "ALL" | "INTERSECT" | "EXCEPT";
            selectStmt.Rule = ToTerm("SELECT") + restriction + top + selList + "FROM" + fromList + joinList + where + groupBy + having + orderBy + limit;
            restriction.Rule = Empty | "DISTINCT" | "ALL";
            // TOP accepts only a bare number literal, not a parenthesized expression.
            top.Rule = Empty | "TOP" + number;
            selList.Rule = MakePlusRule(selList, comma, selItem);
            // A select item is an expression with an optional alias, a qualified star such as t.*,
            // or a plain star.
            selItem.Rule = expr + alias | id + "." + "*" | "*";
            // An alias may follow without AS, which is why keywords are reserved below; otherwise
            // FROM after a column could be read as its alias.
            alias.Rule = Empty | idPart | "AS" + idPart;
            idPart.Rule = plainId | quotedId;
            // Dotted names such as schema.table.column are one id.
            id.Rule = MakePlusRule(id, ToTerm("."), idPart);

            fromList.Rule = MakePlusRule(fromList, comma, fromItem);
            // A FROM item is a named table or a parenthesized statement, each with an optional
            // alias; comma-separated items are allowed besides JOINs.
            fromItem.Rule = id + alias | "(" + stmt + ")" + alias;
            joinList.Rule = MakeStarRule(joinList, joinItem);
            joinItem.Rule = joinKind + "JOIN" + fromItem + joinCondition;
            // An empty kind is a plain JOIN. LEFT, RIGHT and FULL may add OUTER.
            joinKind.Rule = Empty | "INNER" | "LEFT" + outer | "RIGHT" + outer | "FULL" + outer | "CROSS";
            outer.Rule = Empty | "OUTER";
            // The condition is optional, so CROSS JOIN and other joins without ON or USING parse.
            joinCondition.Rule = Empty | "ON" + expr | "USING" + "(" + exprList + ")";

            where.Rule = Empty | "WHERE" + expr;
            groupBy.Rule = Empty | ToTerm("GROUP") + "BY" + exprList;
            having.Rule = Empty | "HAVING" + expr;
            orderBy.Rule = Empty | ToTerm("ORDER") + "BY" + orderList;
            orderList.Rule = MakePlusRule(orderList, comma, orderItem);
            orderItem.Rule = expr + direction;
            direction.Rule = Empty | "ASC" | "DESC";
            // Three LIMIT forms: LIMIT n, LIMIT n OFFSET m, and LIMIT m, n.
            limit.Rule = Empty | "LIMIT" + number | "LIMIT" + number + "OFFSET" + number | "LIMIT" + number + comma + number;

            expr.Rule = term | unExpr | binExpr | notExpr | isNullExpr | betweenExpr | existsExpr;
            exprList.Rule = MakePlusRule(exprList, comma, expr);
            term.Rule = id | text | number | parameter | "NULL" | funCall | parExpr | subQuery | caseExpr | castExpr;
            // A parenthesized expression takes a list, so "IN (1, 2, 3)" parses as IN followed by
            // one term.
            parExpr.Rule = "(" + exprList + ")";
            subQuery.Rule = "(" + stmt + ")";
            funCall.Rule = funName + "(" + funArgs + ")";
            // LEFT and RIGHT are reserved for joins, so they are listed here explicitly to still
            // allow LEFT(...) and RIGHT(...) as function calls.
            funName.Rule = id | "LEFT" | "RIGHT";
            funArgs.Rule = Empty | "*" | exprList | "DISTINCT" + exprList;
            unExpr.Rule = unOp + term;
            unOp.Rule = ToTerm("-") | "+" | "~";
            binExpr.Rule = expr + binOp + expr;
            binOp.Rule = ToTerm("+") | "-" | "*" | "/" | "%" | "||" | "&" | "|" | "^"
                       | "=" | ">" | "<" | ">=" | "<=" | "<>" | "!=" | "AND" | "OR"
                       | "LIKE" | not + "LIKE" | "IN" | not + "IN";
            notExpr.Rule = not + expr;
            isNullExpr.Rule = expr + "IS" + "NULL" | expr + "IS" + not + "NULL";
            // The bounds are terms, not expressions, so in "a BETWEEN 1 AND 2 AND b = 3" the first
            // AND belongs to BETWEEN and the second is the logical operator.
            betweenExpr.Rule = expr + "BETWEEN" + term + "AND" + term | expr + not + "BETWEEN" + term + "AND" + term;
            existsExpr.Rule = "EXISTS" + subQuery;
            caseExpr.Rule = "CASE" + caseOperand + whenList + elsePart + "END";
            caseOperand.Rule = Empty | expr;
            whenList.Rule = MakePlusRule(whenList, whenItem);
            whenItem.Rule = "WHEN" + expr + "THEN" + expr;
            elsePart.Rule = Empty | "ELSE" + expr;
            castExpr.Rule = ToTerm("CAST") + "(" + expr + "AS" + typeName + ")";
            typeName.Rule = id + typeArgs;
            typeArgs.Rule = Empty | "(" + exprList + ")";

            // A higher number binds tighter: "a + b * c" groups b * c first (10 over 9), and in "x
            // OR y AND z" the AND (5) groups before the OR (4). Comparisons (8) bind tighter than
            // the bitwise operators (7).
            RegisterOperators(10, "*", "/", "%");
            RegisterOperators(9, "+", "-", "||");
            RegisterOperators(8, "=", ">", "<", ">=", "<=", "<>", "!=", "LIKE", "IN", "IS", "BETWEEN");
            RegisterOperators(7, "^", "&", "|");
            RegisterOperators(6, not);
            RegisterOperators(5, "AND");
            RegisterOperators(4, "OR");
            // binExpr reaches its operator only through the binOp non-terminal; this flag gives
            // that non-terminal the precedence of the operator it matched.
            binOp.SetFlag(TermFlags.InheritPrecedence);
            // The unOp node is replaced by its only child in the parse tree.
            MarkTransient(unOp);
            // Reserved words cannot be plain identifiers; used as names they must be quoted.
            MarkReservedWords("SELECT", "FROM", "WHERE", "GROUP", "BY", "HAVING", "ORDER", "UNION", "ALL", "INTERSECT", "EXCEPT",
                "DISTINCT", "TOP", "AS", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "ON", "USING", "ASC", "DESC",
                "LIMIT", "OFFSET", "AND", "OR", "NOT", "LIKE", "IN", "IS", "NULL", "BETWEEN", "EXISTS", "CASE", "WHEN", "THEN",
                "ELSE", "END", "CAST");

            // Parsing starts at stmt, so the input must be a full statement, optionally followed
            // by set operations.
            Root = stmt;
        }
    }
}
