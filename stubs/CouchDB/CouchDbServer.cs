// Stand-in for a CouchDB server (CouchDbDataProvider): one database with design documents whose views are given
// as C# map functions over the stored documents (CouchDB runs JavaScript; here the test hands over the function).
// Answers _all_docs for the design documents and _view queries (key order, limit, descending) like CouchDB's HTTP API.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web;

namespace StandIns
{
    public sealed class CouchDbServer : StandInServer
    {
        public CouchDbServer(string database)
        {
            Database = database;
        }

        public string Database { get; }

        /// <summary>Port part of <see cref="StandInServer.BaseUrl"/>, as CouchDbDataProvider takes it separately.</summary>
        public string Port => new Uri(BaseUrl).Port.ToString();

        public List<Dictionary<string, object>> Documents { get; } = new List<Dictionary<string, object>>();

        /// <summary>design document name → view name → map (document → emitted key/value pairs).</summary>
        public Dictionary<string, Dictionary<string, Func<Dictionary<string, object>, IEnumerable<KeyValuePair<object, object>>>>> Views { get; } =
            new Dictionary<string, Dictionary<string, Func<Dictionary<string, object>, IEnumerable<KeyValuePair<object, object>>>>>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            string[] path = context.Request.Url.AbsolutePath.Trim('/').Split('/').Select(HttpUtility.UrlDecode).ToArray();
            if (path[0] != Database)
            {
                Reply(context, 404, "application/json", Json(new Dictionary<string, object> { { "error", "not_found" }, { "reason", "Database does not exist." } }));
                return;
            }
            if (path.Length == 2 && path[1] == "_all_docs")
            {
                var rows = Views.Select(design => new Dictionary<string, object>
                {
                    { "id", "_design/" + design.Key },
                    { "key", "_design/" + design.Key },
                    { "doc", new Dictionary<string, object>
                        {
                            { "_id", "_design/" + design.Key },
                            { "_rev", "1-" + design.Key.Length },
                            { "views", design.Value.Keys.ToDictionary(v => v, v => (object)new Dictionary<string, object> { { "map", "(stand-in map " + v + ")" } }) }
                        }
                    }
                }).ToList();
                Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "total_rows", rows.Count }, { "offset", 0 }, { "rows", rows } }));
                return;
            }
            if (path.Length == 5 && path[1] == "_design" && path[3] == "_view" && Views.TryGetValue(path[2], out var views) && views.TryGetValue(path[4], out var map))
            {
                // Keys are sorted by their ordinal string form, so 10 comes before 9. CouchDB's
                // view collation orders numbers numerically and sorts values by type first.
                var emitted = Documents.SelectMany(doc => map(doc).Select(kv => new Dictionary<string, object> { { "id", doc["_id"] }, { "key", kv.Key }, { "value", kv.Value } }))
                    .OrderBy(r => r["key"]?.ToString(), StringComparer.Ordinal).ToList();
                if (context.Request.QueryString["descending"] == "true")
                {
                    emitted.Reverse();
                }
                if (int.TryParse(context.Request.QueryString["limit"], out int limit))
                {
                    emitted = emitted.Take(limit).ToList();
                }
                // total_rows here counts only the rows left after limit, where CouchDB reports the
                // size of the whole view.
                Reply(context, 200, "application/json", Json(new Dictionary<string, object> { { "total_rows", emitted.Count }, { "offset", 0 }, { "rows", emitted } }));
                return;
            }
            Reply(context, 404, "application/json", Json(new Dictionary<string, object> { { "error", "not_found" }, { "reason", "missing" } }));
        }
    }
}
