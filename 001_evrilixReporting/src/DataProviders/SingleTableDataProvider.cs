/*
 * Lets a single ITable be used as an IDataProvider. It offers no relations and finds the table
 * only by its exact name. Used identifiers are narrowed to this table before being passed on, and
 * Dispose is passed on to the table if it is disposable.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>A data provider that serves exactly one table and no relations.</summary>
    internal sealed class SingleTableDataProvider : IDataProvider, ICanHandleUsedIdentifiers, IDisposable
    {
        private readonly ITable _table;

        public SingleTableDataProvider(ITable table)
        {
            _table = table;
        }

        public bool SupportsAnyBaseTable => true;
        public ReadOnlyCollection<ITable> Tables => new List<ITable> { _table }.AsReadOnly();
        public ReadOnlyCollection<ITableRelation> Relations => new List<ITableRelation>().AsReadOnly();

        public ITable GetTable(string tableName)
        {
            return _table.TableName == tableName ? _table : null;
        }

        public ITableRelation GetRelation(string relationName)
        {
            return null;
        }

        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            var ids = new UsedIdentifierHelper(identifiers).GetIdentifiersForTable(this, _table.TableName, false);
            // Nothing is passed on when no identifier belongs to this table or the table does not
            // accept identifiers.
            if (ids.Count > 0)
            {
                (_table as ICanHandleUsedIdentifiers)?.SetUsedIdentifiers(ids);
            }
        }

        public void Dispose()
        {
            (_table as IDisposable)?.Dispose();
        }
    }
}
