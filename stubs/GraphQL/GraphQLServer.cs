// Stand-in for a GraphQL endpoint (GraphQLDataProvider): POST {"query": "{...}"} answered by a small executor over the
// object types and query fields it is given. It understands selection sets, field arguments (used as equality filters
// on list results) and the introspection field __schema, whose answer it builds from the same type definitions.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace StandIns
{
    public sealed class GraphQLServer : StandInServer
    {
        private static readonly string[] Scalars = { "String", "Int", "Float", "Boolean", "ID" };

        /// <summary>Object type name → field name → type ("String", "Int", "Float", "Boolean", "ID", "Tour", "[Tour]").</summary>
        public Dictionary<string, Dictionary<string, string>> Types { get; } = new Dictionary<string, Dictionary<string, string>>();

        /// <summary>Query field name → its type ("[Fahrer]") and the records it returns.</summary>
        public Dictionary<string, KeyValuePair<string, List<Dictionary<string, object>>>> Queries { get; } = new Dictionary<string, KeyValuePair<string, List<Dictionary<string, object>>>>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            string query = LitJson.JsonMapper.ToObject(body)["query"].ToString();
            List<string> tokens = Regex.Matches(query, "\"(?:[^\"\\\\]|\\\\.)*\"|-?\\d+(?:\\.\\d+)?|[_A-Za-z][_0-9A-Za-z]*|[{}():,\\[\\]]").Cast<Match>().Select(m => m.Value).ToList();
            var root = new Dictionary<string, object> { { "__schema", Schema() } };
            foreach (var q in Queries)
            {
                root[q.Key] = q.Value.Value;
            }
            int pos = 0;
            object data;
            try
            {
                // Parsing expects '{' as the first token, so only the query shorthand is
                // understood; a leading query keyword or operation name, which GraphQL servers
                // accept, ends in a syntax error.
                data = Execute(tokens, ref pos, root);
            }
            catch (Exception e) when (e is ArgumentException || e is KeyNotFoundException)
            {
                Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "errors", new[] { new Dictionary<string, object> { { "message", e.Message } } } } }));
                return;
            }
            Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "data", data } }));
        }

        /// <summary>Runs the selection set at tokens[pos] ('{') against one object.</summary>
        private Dictionary<string, object> Execute(List<string> t, ref int pos, object source)
        {
            Expect(t, ref pos, "{");
            var result = new Dictionary<string, object>();
            while (t[pos] != "}")
            {
                string name = t[pos++];
                var args = new Dictionary<string, string>();
                if (t[pos] == "(")
                {
                    pos++;
                    while (t[pos] != ")")
                    {
                        string argName = t[pos++];
                        Expect(t, ref pos, ":");
                        args[argName] = t[pos++].Trim('"');
                        if (t[pos] == ",") pos++;
                    }
                    pos++;
                }
                var map = source as Dictionary<string, object>;
                // A field the source does not have yields null instead of the validation error a
                // GraphQL server returns.
                object value = map != null && map.TryGetValue(name, out object v) ? v : null;
                if (value is IEnumerable<Dictionary<string, object>> list && args.Count > 0)
                {
                    value = list.Where(r => args.All(a => r.ContainsKey(a.Key) && Convert.ToString(r[a.Key], System.Globalization.CultureInfo.InvariantCulture) == a.Value)).ToList();
                }
                if (pos < t.Count && t[pos] == "{")
                {
                    int start = pos;
                    if (value is System.Collections.IEnumerable items && !(value is string) && !(value is Dictionary<string, object>))
                    {
                        var executed = new List<object>();
                        int end = pos;
                        foreach (object item in items)
                        {
                            int p = start;
                            executed.Add(Execute(t, ref p, item));
                            end = p;
                        }
                        pos = end == start ? Skip(t, start) : end;
                        value = executed;
                    }
                    else if (value == null)
                    {
                        pos = Skip(t, start);
                    }
                    else
                    {
                        value = Execute(t, ref pos, value);
                    }
                }
                else if (value is Dictionary<string, object> typeObject && typeObject.ContainsKey("kind"))
                {
                    // GraphQL rejects an object or list field that has no selection set. Here a
                    // __schema type object becomes null, and a record list is returned whole.
                    value = null; // a type without a selection set: nothing to write
                }
                result[name] = value;
                if (t[pos] == ",") pos++;
            }
            pos++;
            return result;
        }

        private static int Skip(List<string> t, int pos)
        {
            int depth = 0;
            do
            {
                if (t[pos] == "{") depth++;
                else if (t[pos] == "}") depth--;
                pos++;
            }
            while (depth > 0);
            return pos;
        }

        private static void Expect(List<string> t, ref int pos, string token)
        {
            if (t[pos] != token)
            {
                throw new ArgumentException("Syntax Error: Expected " + token + ", found " + t[pos]);
            }
            pos++;
        }

        /// <summary>The introspection answer for the given types: object types, the Query type and the scalars.</summary>
        private Dictionary<string, object> Schema()
        {
            var types = new Dictionary<string, Dictionary<string, object>>();
            foreach (string scalar in Scalars)
            {
                types[scalar] = new Dictionary<string, object> { { "name", scalar }, { "kind", "SCALAR" } };
            }
            foreach (string name in Types.Keys.Concat(new[] { "Query" }))
            {
                types[name] = new Dictionary<string, object> { { "name", name }, { "kind", "OBJECT" }, { "interfaces", new object[0] } };
            }
            Func<string, Dictionary<string, object>> reference = null;
            reference = type => type.StartsWith("[")
                ? new Dictionary<string, object> { { "kind", "LIST" }, { "name", null }, { "ofType", reference(type.Trim('[', ']')) } }
                : types[type];
            // Every field is listed with no arguments and with plain types, without NON_NULL
            // wrappers or descriptions, and the built-in introspection types are absent from the
            // type list.
            Func<Dictionary<string, string>, List<object>> fields = definition => definition
                .Select(f => (object)new Dictionary<string, object> { { "name", f.Key }, { "args", new object[0] }, { "type", reference(f.Value) } }).ToList();
            foreach (var type in Types)
            {
                types[type.Key]["fields"] = fields(type.Value);
            }
            types["Query"]["fields"] = fields(Queries.ToDictionary(q => q.Key, q => q.Value.Key));
            return new Dictionary<string, object> { { "queryType", new Dictionary<string, object> { { "name", "Query" } } }, { "types", types.Values.Cast<object>().ToList() } };
        }
    }
}
