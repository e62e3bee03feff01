// Stand-in for the Google BigQuery REST API v2 (GoogleBigQueryDataProvider): projects/{p}/queries starts a query job,
// projects/{p}/queries/{job} pages through its result (maxResults, pageToken). The query language is the subset
// "SELECT col, col | * FROM table [WHERE col = 'text' | number]" over the tables it is given; tokens come from the OAuth stand-in.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;

namespace StandIns
{
    public sealed class BigQueryServer : StandInServer
    {
        private readonly Dictionary<string, KeyValuePair<string[], List<object[]>>> _jobs = new Dictionary<string, KeyValuePair<string[], List<object[]>>>();

        public BigQueryServer(string projectId, OAuthTokenServer oauth)
        {
            ProjectId = projectId;
            OAuth = oauth;
        }

        public string ProjectId { get; }
        public OAuthTokenServer OAuth { get; }
        public List<StandInTable> Tables { get; } = new List<StandInTable>();

        protected override void Handle(HttpListenerContext context, string body)
        {
            // Only the access_token query parameter is checked, so a bearer token in the
            // Authorization header, which BigQuery accepts, gets 401 here.
            if (!OAuth.Accepts(context.Request.QueryString["access_token"]))
            {
                Reply(context, 401, "application/json", Error(401, "Request had invalid authentication credentials."));
                return;
            }
            string[] path = context.Request.Url.AbsolutePath.Trim('/').Split('/');
            if (path.Length < 5 || path[0] != "bigquery" || path[2] != "projects" || path[3] != ProjectId || path[4] != "queries")
            {
                Reply(context, 404, "application/json", Error(404, "Not found: Project"));
                return;
            }
            string jobId;
            int maxResults;
            if (path.Length == 5)
            {
                LitJson.JsonData request = LitJson.JsonMapper.ToObject(body);
                string query = request["query"].ToString();
                // maxResults is required here, in the body and later in the query string, while
                // BigQuery treats it as optional.
                maxResults = (int)request["maxResults"];
                KeyValuePair<string[], List<object[]>> result;
                try
                {
                    result = Run(query);
                }
                catch (ArgumentException e)
                {
                    Reply(context, 400, "application/json", Error(400, e.Message));
                    return;
                }
                jobId = "job_" + Guid.NewGuid().ToString("N");
                lock (_jobs)
                {
                    _jobs[jobId] = result;
                }
            }
            else
            {
                jobId = path[5];
                maxResults = int.Parse(context.Request.QueryString["maxResults"], CultureInfo.InvariantCulture);
            }
            KeyValuePair<string[], List<object[]>> job;
            lock (_jobs)
            {
                if (!_jobs.TryGetValue(jobId, out job))
                {
                    Reply(context, 404, "application/json", Error(404, "Not found: Job " + jobId));
                    return;
                }
            }
            // pageToken is read as a plain row offset and startIndex is not read, whereas
            // BigQuery's page tokens are opaque strings.
            int start = int.TryParse(context.Request.QueryString["pageToken"], out int token) ? token : 0;
            var page = job.Value.Skip(start).Take(maxResults).ToList();
            // Cells go out as invariant ToString text. BigQuery sends TIMESTAMP cells as seconds
            // since the epoch, while a DateTime here becomes a date-time string.
            var response = new Dictionary<string, object>
            {
                { "kind", "bigquery#queryResponse" },
                { "jobReference", new Dictionary<string, object> { { "projectId", ProjectId }, { "jobId", jobId } } },
                { "schema", new Dictionary<string, object> { { "fields", job.Key.Select(c => new Dictionary<string, object> { { "name", c }, { "type", TypeOf(job.Value, Array.IndexOf(job.Key, c)) } }).ToList() } } },
                { "totalRows", job.Value.Count.ToString(CultureInfo.InvariantCulture) },
                { "rows", page.Select(r => new Dictionary<string, object> { { "f", r.Select(v => new Dictionary<string, object> { { "v", v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture) } }).ToList() } }).ToList() },
                { "jobComplete", true },
            };
            if (start + maxResults < job.Value.Count)
            {
                response["pageToken"] = (start + maxResults).ToString(CultureInfo.InvariantCulture);
            }
            Reply(context, 200, "application/json", Json(response));
        }

        private KeyValuePair<string[], List<object[]>> Run(string query)
        {
            Match m = Regex.Match(query.Trim(), @"^SELECT\s+(.+?)\s+FROM\s+[`\[]?([\w.]+)[`\]]?(?:\s+WHERE\s+(\w+)\s*=\s*('([^']*)'|[\d.]+))?\s*$", RegexOptions.IgnoreCase);
            if (!m.Success)
            {
                throw new ArgumentException("Syntax error: " + query);
            }
            string tableName = m.Groups[2].Value.Split('.').Last();
            StandInTable table = Tables.FirstOrDefault(t => t.Name == tableName) ?? throw new ArgumentException("Not found: Table " + tableName);
            string[] columns = m.Groups[1].Value.Trim() == "*" ? table.Columns : m.Groups[1].Value.Split(',').Select(c => c.Trim()).ToArray();
            int[] indexes = columns.Select(c => Array.IndexOf(table.Columns, c)).ToArray();
            if (indexes.Contains(-1))
            {
                throw new ArgumentException("Unrecognized name: " + columns[Array.IndexOf(indexes, -1)]);
            }
            IEnumerable<object[]> rows = table.Rows;
            if (m.Groups[3].Success)
            {
                int filter = Array.IndexOf(table.Columns, m.Groups[3].Value);
                string value = m.Groups[5].Success ? m.Groups[5].Value : m.Groups[4].Value;
                rows = rows.Where(r => Convert.ToString(r[filter], CultureInfo.InvariantCulture) == value);
            }
            return new KeyValuePair<string[], List<object[]>>(columns, rows.Select(r => indexes.Select(i => r[i]).ToArray()).ToList());
        }

        private static string TypeOf(List<object[]> rows, int index)
        {
            object sample = rows.Select(r => r[index]).FirstOrDefault(v => v != null);
            return sample is int || sample is long ? "INTEGER" : sample is double || sample is decimal ? "FLOAT" : sample is bool ? "BOOLEAN" : sample is DateTime ? "TIMESTAMP" : "STRING";
        }

        private static string Error(int code, string message)
        {
            return Json(new Dictionary<string, object> { { "error", new Dictionary<string, object> { { "code", code }, { "message", message } } } });
        }
    }
}
