using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Data provider for Google BigQuery: each table is the result of a query, read in pages through the BigQuery REST API.
    /// Authorization is by OAuth refresh token; tables and rows are in <see cref="GoogleBigQueryTable"/>.
    /// </summary>
    public sealed class GoogleBigQueryDataProvider : IDataProvider
    {
        private readonly List<ITable> _tables = new List<ITable>();

        /// <summary>Initializes a new instance of <see cref="GoogleBigQueryDataProvider"/>.</summary>
        /// <param name="projectId">The id of the BigQuery project the queries run in.</param>
        /// <param name="refreshToken">The refresh token of an authorized client.</param>
        /// <param name="clientId">The client id of the authorized client.</param>
        /// <param name="clientSecret">The client secret of the authorized client.</param>
        public GoogleBigQueryDataProvider(string projectId, string refreshToken, string clientId, string clientSecret)
        {
            ProjectId = projectId;
            RefreshToken = refreshToken;
            ClientId = clientId;
            ClientSecret = clientSecret;
            RowsPerDataRequest = 1000;
            NextCheck = DateTime.MinValue;
        }

        public string ProjectId { get; private set; }
        public string RefreshToken { get; private set; }
        public string ClientId { get; private set; }
        internal string ClientSecret { get; private set; }

        /// <summary>Gets or sets the number of rows requested per page.</summary>
        public int RowsPerDataRequest { get; set; }

        internal string AuthToken { get; set; }
        internal DateTime NextCheck { get; set; }
        internal Dictionary<string, string> JobIDs { get; } = new Dictionary<string, string>();

        /// <summary>Adds a table whose rows are the result of the given query.</summary>
        public void AddTable(string tableName, string query)
        {
            _tables.Add(new GoogleBigQueryTable(tableName, query, this));
        }

        bool IDataProvider.SupportsAnyBaseTable => false;

        ReadOnlyCollection<ITable> IDataProvider.Tables => _tables.AsReadOnly();

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations => new List<ITableRelation>().AsReadOnly();

        ITable IDataProvider.GetTable(string tableName)
        {
            return _tables.Find(t => t.TableName == tableName);
        }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            return null;
        }
    }
}
