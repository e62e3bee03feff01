using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Base of the data source wrappers: serves the tables and relations of the provider it holds.</summary>
    internal abstract class DataProviderWrapper : IDataProvider
    {
        protected IDataProvider Provider { get; set; }

        public bool SupportsAnyBaseTable => Provider.SupportsAnyBaseTable;
        public ReadOnlyCollection<ITable> Tables => Provider.Tables;
        public ReadOnlyCollection<ITableRelation> Relations => Provider.Relations;
        public ITable GetTable(string tableName) => Provider.GetTable(tableName);
        public ITableRelation GetRelation(string relationName) => Provider.GetRelation(relationName);
    }
}
