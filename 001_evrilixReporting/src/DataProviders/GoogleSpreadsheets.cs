using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Collections.ObjectModel;
using System.Globalization;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Implements a data provider wrapper for Google Sheets.
    /// </summary>
    public sealed class GoogleSpreadsheetsDataProvider : IDataProvider
    {
        private List<ITable> _tables;

        public string RefreshToken { get; private set; }
        public string ClientId { get; private set; }
        public string TableId { get; private set; }
        public bool FirstRowContainsColumnNames { get; private set; }
        public ReadOnlyCollection<string> SheetNames { get; private set; }
        internal string ClientSecret { get; private set; }
        public string ApiKey { get; private set; }

        private string _authToken;
        private DateTime _nextCheck;
        internal string AccessToken
        {
            get
            {
                if (_nextCheck < DateTime.Now && !string.IsNullOrEmpty(ClientId))
                {
                    _authToken = GoogleDataProviderHelper.GetAuthToken(RefreshToken, ClientId, ClientSecret);
                    _nextCheck = DateTime.Now.AddMinutes(59);
                }

                return _authToken;
            }
        }

        bool IDataProvider.SupportsAnyBaseTable { get { return false; } }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            return null;
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get { return null; }
        }

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                Init();
                return _tables.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            Init();
            foreach (var table in _tables)
            {
                if (table.TableName == tableName)
                {
                    return table;
                }
            }
            return null;
        }

        /// <summary>
        /// Initializes a new instance of <see cref="GoogleSpreadsheetsDataProvider"/> for all sheets of a public spreadsheet using an API key.
        /// </summary>
        /// <param name="tableId">Spreadsheet Id</param>
        /// <param name="firstRowAreColumnNames">If first row of the sheet contains column definitions</param>
        /// <param name="apiKey">The API key to use for accessing the sheet, generated in the Google API console.</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, string apiKey)
            : this(tableId, firstRowAreColumnNames, (ReadOnlyCollection<string>)null, apiKey)
        {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="GoogleSpreadsheetsDataProvider"/> for a public sheet using an API key.
        /// </summary>
        /// <param name="tableId">Spreadsheet Id</param>
        /// <param name="firstRowAreColumnNames">If first row of the sheet contains column definitions</param>
        /// <param name="sheetNames">Names of the individual sheets to read from. If empty (or null) all sheets will be used.</param>
        /// <param name="apiKey">The API key to use for accessing the sheet, generated in the Google API console.</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, ReadOnlyCollection<string> sheetNames, string apiKey)
            : this(tableId, firstRowAreColumnNames, sheetNames, null, null, null)
        {
            if (string.IsNullOrEmpty(apiKey))
            {
                throw new ArgumentException(
                    "If you want to access a public sheet without OAuth authorization, an 'apiKey' must be provided to identify the application. (see https://developers.google.com/sheets/api/guides/authorizing#APIKey)",
                    "apiKey");
            }
            ApiKey = apiKey;
        }

        /// <summary>
        /// Initializes a new instance of <see cref="GoogleSpreadsheetsDataProvider"/>.
        /// </summary>
        /// <param name="tableId">Spreadsheet Id</param>
        /// <param name="firstRowAreColumnNames">If first row of the sheet contains column definitions</param>
        /// <param name="refreshToken">The refresh token of an authorized client to be used in authentication.</param>
        /// <param name="clientId">The Client Id of an authorized client to be used in authentication.</param>
        /// <param name="clientSecret">The client secret of an authorized client to be used in authentication.</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, string refreshToken, string clientId, string clientSecret)
            : this(tableId, firstRowAreColumnNames, null, refreshToken, clientId, clientSecret)
        {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="GoogleSpreadsheetsDataProvider"/>.
        /// </summary>
        /// <param name="tableId">Spreadsheet Id</param>
        /// <param name="firstRowAreColumnNames">If first row of the sheet contains column definitions</param>
        /// <param name="sheetNames">Names of the individual sheets to read from. If empty (or null) all sheets will be used.</param>
        /// <param name="refreshToken">The refresh token of an authorized client to be used in authentication.</param>
        /// <param name="clientId">The Client Id of an authorized client to be used in authentication.</param>
        /// <param name="clientSecret">The client secret of an authorized client to be used in authentication.</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, ReadOnlyCollection<string> sheetNames,
            string refreshToken, string clientId, string clientSecret)
        {
            RefreshToken = refreshToken;
            ClientId = clientId;
            ClientSecret = clientSecret;
            TableId = tableId;
            FirstRowContainsColumnNames = firstRowAreColumnNames;
            SheetNames = sheetNames ?? new List<string>().AsReadOnly();
        }

        public void Init()
        {
            if (_tables != null) return; //No refresh support intentionally !

            string url = "https://sheets.googleapis.com/v4/spreadsheets/" + TableId + "?fields=sheets.properties.title";
            if (!string.IsNullOrEmpty(ApiKey))
            {
                url += "&key=" + ApiKey;
            }

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(new Uri(url));
            request.ContentType = "text/xml";
            if (string.IsNullOrEmpty(ApiKey))
            {
                request.Headers.Add("Authorization", "Bearer " + AccessToken);
            }

            try
            {
                using (var response = (HttpWebResponse)request.GetResponse())
                {
                    using (var responseStream = new StreamReader(response.GetResponseStream()))
                    {
                        JsonData SpreadsheetResult = JsonMapper.ToObject(responseStream.ReadToEnd());

                        _tables = new List<ITable>(SpreadsheetResult["sheets"].Count);

                        foreach (JsonData tableData in SpreadsheetResult["sheets"])
                        {
                            var properties = tableData["properties"];
                            var title = properties["title"].ToString();

                            if (SheetNames.Count <= 0 || SheetNames.Contains(title))
                            {
                                _tables.Add(new GoogleSpreadsheetsTable(title, this));
                            }
                        }
                    }
                }
            }
            catch (WebException exception)
            {
                throw GoogleDataProviderHelper.GetLlExceptionForWebException(exception, false);
            }
            catch (JsonException)
            {
                if (string.IsNullOrEmpty(ClientId))
                {
                    throw new LL_Google_Table_Structure_Exception(
                        "Can not read the sheets structure. Please ensure that the sheets are published to the web.");
                }
                throw new LL_Google_Table_Structure_Exception(
                    "Can not read the sheets structure.");
            }
        }
    }

    class GoogleSpreadsheetsTable : ITable
    {
        private readonly GoogleSpreadsheetsDataProvider _provider;
        private JsonData _jsonValues;
        internal List<string> ColumnNames { get; private set; }

        public string TableName { get; private set; }

        public GoogleSpreadsheetsTable(string tableName, GoogleSpreadsheetsDataProvider provider)
        {
            TableName = tableName;
            _provider = provider;
        }

        private void Init()
        {
            if (_jsonValues != null)
            {
                return;
            }

            using (var wc = new TimeoutWebClient())
            {
                string url = "https://sheets.googleapis.com/v4/spreadsheets/" + _provider.TableId + "/values/" + TableName;
                if (!string.IsNullOrEmpty(_provider.ApiKey))
                {
                    url += "?key=" + _provider.ApiKey;
                }
                else
                {
                    wc.Headers.Add("Authorization", "Bearer " + _provider.AccessToken);
                }

                var result = wc.DownloadString(url);

                var sheetPure = JsonMapper.ToObject(result);

                _jsonValues = ((IDictionary)sheetPure).Contains("values") ? sheetPure["values"] : JsonMapper.ToObject("[]");

                ColumnNames = new List<string>();

                if (_jsonValues.Count > 0)
                {
                    if (_provider.FirstRowContainsColumnNames)
                    {
                        foreach (JsonData rowData in _jsonValues[0])
                        {
                            ColumnNames.Add(rowData.ToString());
                        }
                    }
                    else
                    {
                        for (int i = 1; i <= _jsonValues[0].Count; i++)
                        {
                            ColumnNames.Add(string.Format(CultureInfo.InvariantCulture, "col{0:d}", i));
                        }
                    }
                }
            }
        }

        public bool SupportsCount { get { return true; } }
        public int Count
        {
            get
            {
                Init();
                return Math.Max(0, _jsonValues.Count - (_provider.FirstRowContainsColumnNames ? 1 : 0));
            }
        }

        public IEnumerable<ITableRow> Rows
        {
            get
            {
                Init();
                if (_jsonValues.Count > 0)
                {
                    var skipCount = _provider.FirstRowContainsColumnNames ? 1 : 0;
                    for (int rowIndex = skipCount; rowIndex < _jsonValues.Count; rowIndex++)
                    {
                        yield return new GoogleSpreadsheetsTableRow(this, _jsonValues[rowIndex]);
                    }
                }
                else
                {
                    yield break;
                }
            }
        }

        public ITableRow SchemaRow
        {
            get { throw new NotImplementedException(); }
        }

        public bool SupportsSorting { get { return false; } }
        public bool SupportsAdvancedSorting { get { return false; } }
        public bool SupportsFiltering { get { return false; } }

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
    }

    class GoogleSpreadsheetsTableRow : ITableRow
    {
        private GoogleSpreadsheetsTable _table;

        public bool SupportsGetParentRow { get { return false; } }
        public string TableName { get { return _table.TableName; } }
        public System.Collections.ObjectModel.ReadOnlyCollection<ITableColumn> Columns { get; private set; }

        public ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public GoogleSpreadsheetsTableRow(GoogleSpreadsheetsTable table, JsonData rowData)
        {
            _table = table;

            var tableColumns = new List<ITableColumn>(rowData.Count);
            int columnIndex = 0;
            foreach (JsonData column in rowData)
            {
                if (columnIndex >= _table.ColumnNames.Count)
                {
                    break;
                }

                tableColumns.Add(JsonTableRow.ColumnFromJsonData(_table.ColumnNames[columnIndex], column));
                columnIndex++;
            }

            Columns = tableColumns.AsReadOnly();
        }
    }
}
