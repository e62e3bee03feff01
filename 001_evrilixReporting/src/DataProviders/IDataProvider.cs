/*
 * Root of the data model: a provider exposes its tables and relations as read-only collections and
 * looks up either one by name. SupportsAnyBaseTable is a capability flag.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface IDataProvider
    {
        bool SupportsAnyBaseTable { get; }
        ReadOnlyCollection<ITable> Tables { get; }
        ReadOnlyCollection<ITableRelation> Relations { get; }
        ITable GetTable(string tableName);
        ITableRelation GetRelation(string relationName);
    }
}
