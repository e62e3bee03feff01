/*
 * Reads a BigQuery query result as pages of JSON. GetContentAsJson renews the provider's shared
 * auth token when due, then either posts a new query job or reuses the job id stored on the
 * provider for this table name. It yields the first response and each following page by page
 * token. GetRows turns each page's rows into rows of text-valued columns typed by the schema
 * fields, and records the total row count from the first page. SchemaRow and Count run a one-row
 * init pass, which posts a fresh query and replaces the stored job id.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
    [SchemaRowUsageMode(SchemaRowUsageMode.Design)]
    class GoogleBigQueryTable : ITable
    {
        private readonly string _query;
        private readonly GoogleBigQueryDataProvider _provider;
        private ITableRow _schemaRow;

        public string TableName { get; private set; }
        public bool SupportsCount { get { return true; } }
        public bool SupportsSorting { get { return false; } }
        public bool SupportsAdvancedSorting { get { return false; } }
        public bool SupportsFiltering { get { return false; } }
        /// <summary>
        /// int.MinValue marks a count not yet read. The first page parsed by any GetRows pass sets
        /// it, and it is not reset afterwards.
        /// </summary>
        int _count = int.MinValue;
        public GoogleBigQueryTable(string tableName, string query, GoogleBigQueryDataProvider provider)
        {
            TableName = tableName;
            _query = query;
            _provider = provider;
        }

        public ITableRow SchemaRow
        {
            get
            {
                // The schema row is cached after the first read; the init pass asks for one row,
                // so the schema row is the first data row. If the query returns no rows, Current
                // is null, nothing is cached, and the next read repeats the request.
                if (_schemaRow == null)
                {
                    using (IEnumerator<ITableRow> enu = GetRows(true).GetEnumerator())
                    {
                        enu.MoveNext();
                        _schemaRow = enu.Current;
                    }
                }

                return _schemaRow;
            }
        }

        public IEnumerable<ITableRow> Rows
        {
            get { return GetRows(false); }
        }

        public IEnumerable<ITableRow> GetRows(bool init)
        {
            // Iteration is lazy: a page is requested only after the previous page's rows have been
            // consumed, so stopping early leaves later pages unrequested.
            foreach (JsonData json in GetContentAsJson(_query, _provider, TableName, init))
            {
                // Every page carries the schema. Cell i of a row pairs with field i by position,
                // so a row must not hold more values than the schema has fields.
                JsonData schema = json["schema"]["fields"];
                JsonData data = json.ContainsKey("rows") ? json["rows"] : null;
                if (_count == int.MinValue)
                {
                    // totalRows is the count of the whole result, not the page size, and it is
                    // taken before the rows check, so it is set even for an empty result.
                    _count = Convert.ToInt32(json["totalRows"].ToString());
                }

                if (data == null)
                {
                    // A page without a "rows" key yields no rows, but its page token still drives
                    // the next request.
                    continue;
                }

                foreach (JsonData row in data)
                {
                    List<ITableColumn> columns = new List<ITableColumn>();
                    // The row object's first member is its cell list, and each cell's first member
                    // is its value; both are picked by position.
                    JsonData values = row[0];
                    for (int i = 0; i < values.Count; i++)
                    {
                        string name = schema[i]["name"].ToString();
                        string type = schema[i]["type"].ToString();
                        object value = values[i][0];
                        ITableColumn col = new GoogleBigQueryColumn(name, type, value);
                        columns.Add(col);
                    }

                    yield return new GoogleBigQueryRow(TableName, columns);
                }
            }
        }

        public int Count
        {
            get
            {
                if (_count == int.MinValue)
                {
                    // This is the same one-row init pass as in SchemaRow: it fills _count as a
                    // side effect and sets the schema row on the way.
                    using (IEnumerator<ITableRow> enu = GetRows(true).GetEnumerator())
                    {
                        enu.MoveNext();
                        _schemaRow = enu.Current;
                    }
                }
                return _count;
            }
        }
        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException();
        }

        public System.Collections.ObjectModel.ReadOnlyCollection<string> SortDescriptions
        {
            get { throw new NotImplementedException(); }
        }

        public static IEnumerable<JsonData> GetContentAsJson(string query, GoogleBigQueryDataProvider provider, string tableName, bool init)
        {
            // The token and its renewal time live on the provider, so all tables of one provider
            // share them. NextCheck starts at DateTime.MinValue, so the first request fetches a
            // token, and a new one is fetched once 59 minutes have passed.
            if (provider.NextCheck < DateTime.Now)
            {
                provider.AuthToken =
                GoogleDataProviderHelper.GetAuthToken(provider.RefreshToken, provider.ClientId, provider.ClientSecret);
                provider.NextCheck = DateTime.Now.AddMinutes(59);
            }

            // The init pass requests one row per page; normal reads use the provider's
            // RowsPerDataRequest, which defaults to 1000.
            string maxResults = init ? "1" : provider.RowsPerDataRequest.ToString();
            string pageToken = string.Empty;

            string jobID;

            // A new job is posted on an init pass or when no job id is stored for this table.
            // Otherwise reading restarts from the stored job's first page without posting the
            // query again.
            if (init || !provider.JobIDs.ContainsKey(tableName))
            {
                string jobRequestUrl = string.Format("https://www.googleapis.com/bigquery/v2/projects/{0}/queries?access_token={1}", provider.ProjectId, provider.AuthToken);

                // The query text is JSON-encoded through JsonData so quotes inside it are escaped;
                // the outer keys use single quotes.
                string data = "{'maxResults':" + maxResults + ", 'query': " + new JsonData(query).ToJson() + "}";

                string result;

                try
                {
                    result = GoogleDataProviderHelper.GetPostResult(jobRequestUrl, data, "application/json; charset=UTF-8");
                }
                catch (WebException e)
                {
                    throw GoogleDataProviderHelper.GetLlExceptionForWebException(e, true);
                }

                JsonData jobRequestResult = JsonMapper.ToObject(result);

                // The job id is stored under the table name so later Rows enumerations reuse the
                // job instead of running the query again.
                provider.JobIDs[tableName] = jobRequestResult["jobReference"]["jobId"].ToString();

                if (jobRequestResult.ContainsKey("pageToken"))
                {
                    pageToken = jobRequestResult["pageToken"].ToString();
                }

                yield return jobRequestResult;
                // The query response already holds the first page of rows, so without a page token
                // there is nothing more to fetch.
                if (string.IsNullOrEmpty(pageToken)) yield break;
            }

            jobID = provider.JobIDs[tableName];

            // After a query post, pageToken holds that response's token, so the loop continues at
            // the second page. With a reused job the token is empty and the loop starts at the
            // first page.
            string dataUrl = string.Format("https://www.googleapis.com/bigquery/v2/projects/{0}/queries/{1}?access_token={2}&maxResults={3}", provider.ProjectId,
                jobID, provider.AuthToken, maxResults);

            do
            {
                // Each page uses a new client. A WebException from either request is rethrown as
                // the library's exception built from it.
                TimeoutWebClient wc = new TimeoutWebClient();
                wc.Encoding = Encoding.UTF8;
                string actualUrl = dataUrl;

                if (!string.IsNullOrEmpty(pageToken))
                {
                    actualUrl += "&pageToken=" + pageToken;
                }
                string result;
                try
                {
                    result = wc.DownloadString(actualUrl);
                }
                catch (WebException e)
                {
                    throw GoogleDataProviderHelper.GetLlExceptionForWebException(e, true);
                }
                JsonData request = JsonMapper.ToObject(result);

                // The loop ends at the first page that has no pageToken.
                if (request.ContainsKey("pageToken"))
                {
                    pageToken = request["pageToken"].ToString();
                }
                else
                {
                    pageToken = string.Empty;
                }
                yield return request;
            } while (!string.IsNullOrEmpty(pageToken));
        }

    }

    class GoogleBigQueryRow : ITableRow
    {
        public string TableName { get; private set; }
        public System.Collections.ObjectModel.ReadOnlyCollection<ITableColumn> Columns { get; private set; }

        public bool SupportsGetParentRow { get { return false; } }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public GoogleBigQueryRow(string tableName, List<ITableColumn> columns)
        {
            TableName = tableName;
            // Columns are exposed read-only, but they are still backed by the list passed in.
            Columns = columns.AsReadOnly();
        }
    }

    class GoogleBigQueryColumn : ITableColumn
    {
        public string ColumnName { get; private set; }
        public System.Type DataType { get; private set; }
        public object Content { get; private set; }
        public LlFieldType FieldType { get; private set; }

        public GoogleBigQueryColumn(string columnName, string dataType, object content)
        {
            ColumnName = columnName;
            // Content is kept as text, and null stays null, so DataType describes the BigQuery
            // type rather than the runtime type of Content. For example, an INTEGER cell holding
            // 42 has Content "42" and DataType int.
            Content = content != null ? content.ToString() : null;

            // Type names are compared case-insensitively. TIMESTAMP gets DateTime with an Unknown
            // field type, and any other name, such as RECORD or DATE, maps to object with Unknown.
            switch (dataType.ToUpperInvariant())
            {
                case "STRING":
                    DataType = typeof(string);
                    FieldType = LlFieldType.Text;
                    break;
                case "INTEGER":
                    DataType = typeof(int);
                    FieldType = LlFieldType.Numeric;
                    break;
                case "FLOAT":
                    DataType = typeof(float);
                    FieldType = LlFieldType.Numeric;
                    break;
                case "BOOLEAN":
                    DataType = typeof(bool);
                    FieldType = LlFieldType.Boolean;
                    break;
                case "TIMESTAMP":
                    DataType = typeof(System.DateTime);
                    FieldType = LlFieldType.Unknown;
                    break;
                default:
                    DataType = typeof(object);
                    FieldType = LlFieldType.Unknown;
                    break;
            }
        }
    }
}
