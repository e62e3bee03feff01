// Stand-in for an OData v4 service (ODataDataProvider): $metadata (EDMX) built from the entity sets it is given, and
// entity-set queries with $select, $filter (eq ne gt ge lt le, and, or, not, parentheses), $orderby, $top, $expand with
// nested options, key access Set(key) and navigation Set(key)/Nav, answered as JSON (odata.metadata=none).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace StandIns
{
    /// <summary>
    /// Only $filter, $orderby, $top, $select and $expand are read here; other options such as
    /// $skip, $count or $search are ignored, where an OData v4 service applies them, and $filter
    /// knows no functions such as contains or startswith and no arithmetic operators.
    /// </summary>
    public sealed class ODataServer : StandInServer
    {
        public const string Namespace = "Fuhrpark";

        /// <summary>An entity set: its rows, its entity type name and key column.</summary>
        public sealed class EntitySet
        {
            public StandInTable Table;
            public string TypeName;
            public string Key;
            /// <summary>The set whose entity type this one derives from (BaseType), or null.</summary>
            public EntitySet Base;
        }

        /// <summary>A collection navigation: parent set, name, child set and the child's column holding the parent key.</summary>
        public sealed class Navigation
        {
            public string Parent;
            public string Name;
            public string Child;
            public string ForeignKey;
        }

        public List<EntitySet> Sets { get; } = new List<EntitySet>();
        public List<Navigation> Navigations { get; } = new List<Navigation>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            string path = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).Trim('/');
            if (path.EndsWith("$metadata", StringComparison.Ordinal))
            {
                Reply(context, 200, "application/xml", Metadata());
                return;
            }
            Match m = Regex.Match(path, @"(?:^|/)(\w+)(?:\(([^)]*)\)(?:/(\w+))?)?$");
            EntitySet set = m.Success ? Sets.FirstOrDefault(s => s.Table.Name == m.Groups[1].Value) : null;
            if (set == null)
            {
                Reply(context, 404, "application/json", Json(new Dictionary<string, object> { { "error", new Dictionary<string, object> { { "code", "404" }, { "message", "Resource not found for the segment '" + path + "'." } } } }));
                return;
            }
            IEnumerable<Dictionary<string, object>> records = Records(set);
            // A request by key, Set(key), is answered here with a one-row collection under
            // "value", where an OData v4 service answers with the single entity object itself.
            if (m.Groups[2].Success)
            {
                object key = Literal(m.Groups[2].Value);
                records = records.Where(r => Equal(r[set.Key], key)).ToList();
                if (m.Groups[3].Success)
                {
                    Navigation nav = Navigations.First(n => n.Parent == set.Table.Name && n.Name == m.Groups[3].Value);
                    EntitySet child = Sets.First(s => s.Table.Name == nav.Child);
                    records = records.SelectMany(parent => Records(child).Where(c => Equal(c[nav.ForeignKey], parent[set.Key]))).ToList();
                    set = child;
                }
            }
            var query = new Dictionary<string, string>();
            foreach (string name in context.Request.QueryString.AllKeys)
            {
                query[name] = context.Request.QueryString[name];
            }
            var result = Apply(set, records, query);
            // This stub always writes @odata.context, which an OData v4 service leaves out of a
            // response asked for with odata.metadata=none.
            Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "@odata.context", BaseUrl + "$metadata#" + set.Table.Name }, { "value", result } }));
        }

        private IEnumerable<Dictionary<string, object>> Records(EntitySet set) => set.Table.Rows.Select(set.Table.Record);

        private List<Dictionary<string, object>> Apply(EntitySet set, IEnumerable<Dictionary<string, object>> records, Dictionary<string, string> options)
        {
            if (options.TryGetValue("$filter", out string filter) && !string.IsNullOrEmpty(filter))
            {
                var tokens = Tokenize(filter);
                records = records.Where(r => { int pos = 0; return Convert.ToBoolean(Or(tokens, ref pos, r)); }).ToList();
            }
            if (options.TryGetValue("$orderby", out string orderBy) && !string.IsNullOrEmpty(orderBy))
            {
                IOrderedEnumerable<Dictionary<string, object>> ordered = null;
                foreach (string part in orderBy.Split(','))
                {
                    string[] words = part.Trim().Split(' ');
                    Func<Dictionary<string, object>, object> keyOf = r => r[words[0]];
                    bool desc = words.Length > 1 && words[1].ToLowerInvariant() == "desc";
                    ordered = ordered == null ? (desc ? records.OrderByDescending(keyOf) : records.OrderBy(keyOf)) : (desc ? ordered.ThenByDescending(keyOf) : ordered.ThenBy(keyOf));
                }
                records = ordered;
            }
            if (options.TryGetValue("$top", out string top))
            {
                records = records.Take(int.Parse(top, CultureInfo.InvariantCulture));
            }
            string[] select = options.TryGetValue("$select", out string s) && !string.IsNullOrEmpty(s) ? s.Split(',') : set.Table.Columns;
            var expand = new Dictionary<string, Dictionary<string, string>>();
            if (options.TryGetValue("$expand", out string e) && !string.IsNullOrEmpty(e))
            {
                foreach (string item in SplitTopLevel(e, ','))
                {
                    int open = item.IndexOf('(');
                    var nested = new Dictionary<string, string>();
                    if (open > 0)
                    {
                        foreach (string option in SplitTopLevel(item.Substring(open + 1, item.Length - open - 2), ';').Where(o => o.Length > 0))
                        {
                            nested[option.Substring(0, option.IndexOf('='))] = option.Substring(option.IndexOf('=') + 1);
                        }
                    }
                    expand[open > 0 ? item.Substring(0, open) : item] = nested;
                }
            }
            var result = new List<Dictionary<string, object>>();
            foreach (Dictionary<string, object> record in records)
            {
                var projected = select.ToDictionary(c => c, c => record[c]);
                foreach (var x in expand)
                {
                    Navigation nav = Navigations.First(n => n.Parent == set.Table.Name && n.Name == x.Key);
                    EntitySet child = Sets.First(c => c.Table.Name == nav.Child);
                    projected[x.Key] = Apply(child, Records(child).Where(c => Equal(c[nav.ForeignKey], record[set.Key])), x.Value);
                }
                result.Add(projected);
            }
            return result;
        }

        private string Metadata()
        {
            var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?><edmx:Edmx Version=\"4.0\" xmlns:edmx=\"http://docs.oasis-open.org/odata/ns/edmx\"><edmx:DataServices>");
            sb.Append("<Schema Namespace=\"" + Namespace + "\" xmlns=\"http://docs.oasis-open.org/odata/ns/edm\">");
            foreach (EntitySet set in Sets)
            {
                // A derived type here repeats none of its base set's columns and takes its key
                // from the base type through BaseType, as EDMX expects; a type whose column holds
                // only nulls is typed Edm.String in this stub.
                sb.Append("<EntityType Name=\"" + set.TypeName + "\"" + (set.Base == null ? "><Key><PropertyRef Name=\"" + set.Key + "\"/></Key>" : " BaseType=\"" + Namespace + "." + set.Base.TypeName + "\">"));
                for (int i = 0; i < set.Table.Columns.Length; i++)
                {
                    if (set.Base != null && set.Base.Table.Columns.Contains(set.Table.Columns[i])) continue;
                    sb.Append("<Property Name=\"" + set.Table.Columns[i] + "\" Type=\"" + EdmType(set.Table.Rows.Select(r => r[i]).FirstOrDefault(v => v != null)) + "\"/>");
                }
                foreach (Navigation nav in Navigations.Where(n => n.Parent == set.Table.Name))
                {
                    sb.Append("<NavigationProperty Name=\"" + nav.Name + "\" Type=\"Collection(" + Namespace + "." + Sets.First(c => c.Table.Name == nav.Child).TypeName + ")\"/>");
                }
                sb.Append("</EntityType>");
            }
            sb.Append("<EntityContainer Name=\"Container\">");
            foreach (EntitySet set in Sets)
            {
                sb.Append("<EntitySet Name=\"" + set.Table.Name + "\" EntityType=\"" + Namespace + "." + set.TypeName + "\"/>");
            }
            sb.Append("</EntityContainer></Schema></edmx:DataServices></edmx:Edmx>");
            return sb.ToString();
        }

        private static string EdmType(object sample)
        {
            return sample is int ? "Edm.Int32" : sample is long ? "Edm.Int64" : sample is double ? "Edm.Double" : sample is decimal ? "Edm.Decimal"
                : sample is bool ? "Edm.Boolean" : sample is DateTime ? "Edm.DateTimeOffset" : "Edm.String";
        }

        private static bool Equal(object a, object b) => Compare(a, b) == 0;

        private static int Compare(object a, object b)
        {
            if (a == null || b == null)
            {
                return a == null && b == null ? 0 : a == null ? -1 : 1;
            }
            if (a is string || b is string)
            {
                return string.CompareOrdinal(a.ToString(), b.ToString());
            }
            return Convert.ToDouble(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(b, CultureInfo.InvariantCulture));
        }

        private static object Literal(string text)
        {
            if (text.StartsWith("'", StringComparison.Ordinal))
            {
                return text.Substring(1, text.Length - 2).Replace("''", "'");
            }
            if (text == "null") return null;
            if (text == "true" || text == "false") return text == "true";
            return double.Parse(text, CultureInfo.InvariantCulture);
        }

        private static List<string> Tokenize(string filter)
        {
            return Regex.Matches(filter, @"'(?:[^']|'')*'|\(|\)|[\w.\-]+").Cast<Match>().Select(t => t.Value).ToList();
        }

        private static object Or(List<string> t, ref int pos, Dictionary<string, object> r)
        {
            object left = And(t, ref pos, r);
            while (pos < t.Count && t[pos] == "or") { pos++; bool right = Convert.ToBoolean(And(t, ref pos, r)); left = Convert.ToBoolean(left) || right; }
            return left;
        }

        private static object And(List<string> t, ref int pos, Dictionary<string, object> r)
        {
            object left = Comparison(t, ref pos, r);
            while (pos < t.Count && t[pos] == "and") { pos++; bool right = Convert.ToBoolean(Comparison(t, ref pos, r)); left = Convert.ToBoolean(left) && right; }
            return left;
        }

        private static object Comparison(List<string> t, ref int pos, Dictionary<string, object> r)
        {
            object left = Operand(t, ref pos, r);
            if (pos < t.Count && new[] { "eq", "ne", "gt", "ge", "lt", "le" }.Contains(t[pos]))
            {
                string op = t[pos++];
                int c = Compare(left, Operand(t, ref pos, r));
                return op == "eq" ? c == 0 : op == "ne" ? c != 0 : op == "gt" ? c > 0 : op == "ge" ? c >= 0 : op == "lt" ? c < 0 : c <= 0;
            }
            return left;
        }

        private static object Operand(List<string> t, ref int pos, Dictionary<string, object> r)
        {
            string token = t[pos++];
            if (token == "(") { object inner = Or(t, ref pos, r); pos++; return inner; }
            if (token == "not") return !Convert.ToBoolean(Operand(t, ref pos, r));
            if (r.ContainsKey(token)) return r[token];
            return Literal(token);
        }

        private static List<string> SplitTopLevel(string text, char separator)
        {
            var parts = new List<string>();
            int depth = 0, start = 0;
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '(') depth++;
                else if (text[i] == ')') depth--;
                else if (text[i] == separator && depth == 0) { parts.Add(text.Substring(start, i - start)); start = i + 1; }
            }
            parts.Add(text.Substring(start));
            return parts;
        }
    }
}
