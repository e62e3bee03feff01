using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Serves as an adapter for data from System.Data.DataView, System.Data.DataViewManager, System.Data.DataTable and System.Data.DataSet objects.
    /// </summary>
    public sealed class AdoDataProvider: IDataProvider, IDisposable, ICanHandleUsedIdentifiers
    {
        private IDataProvider _provider;
        private bool disposed = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="AdoDataProvider"/> class for usage with a System.Data.DataView object.
        /// </summary>
        /// <param name="dataView">The System.Data.DataView object to be used as data source.</param>
        public AdoDataProvider(DataView dataView) 
        {
            _provider = new SingleTableDataProvider(new DataViewWrapper(dataView));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AdoDataProvider"/> class for usage with a System.Data.DataTable object.
        /// </summary>
        /// <param name="dataTable">The System.Data.DataTable object to be used as data source.</param>
        public AdoDataProvider(DataTable dataTable) 
        {
            _provider = new SingleTableDataProvider(new DataViewWrapper(dataTable.DefaultView));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AdoDataProvider"/> class for usage with a System.Data.DataViewManager object.
        /// </summary>
        /// <param name="dataViewManager">The System.Data.DataViewManager object to be used as data source.</param>
        public AdoDataProvider(DataViewManager dataViewManager) 
        {
            _provider = new DataViewManagerDataProvider(dataViewManager);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AdoDataProvider"/> class for usage with a System.Data.DataSet object.
        /// </summary>
        /// <param name="dataSet">The System.Data.DataSet object to be used as data source.</param>
        public AdoDataProvider(DataSet dataSet)
        {
            _provider = new DataViewManagerDataProvider(dataSet.DefaultViewManager);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~AdoDataProvider()
        {
            Dispose(false);
        }
        private void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    if (_provider is IDisposable)
                    {
                        ((IDisposable)_provider).Dispose();
                    }
                }
            }
            disposed = true;
        }

        bool IDataProvider.SupportsAnyBaseTable => _provider.SupportsAnyBaseTable;

        ReadOnlyCollection<ITable> IDataProvider.Tables => _provider.Tables;

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations => _provider.Relations;

        ITable IDataProvider.GetTable(string tableName) => _provider.GetTable(tableName);

        ITableRelation IDataProvider.GetRelation(string relationName) => _provider.GetRelation(relationName);
        

        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            (_provider as ICanHandleUsedIdentifiers).SetUsedIdentifiers(identifiers);
        }
    }

    sealed class DataViewManagerDataProvider : IDataProvider, ICanHandleUsedIdentifiers
    {
        private DataViewManager _dataViewManager;
        private System.Collections.Generic.List<ITable> _tables;
        private System.Collections.Generic.List<ITableRelation> _relations;

        bool IDataProvider.SupportsAnyBaseTable => true;

        public DataViewManagerDataProvider(DataViewManager dataViewManager)
        {
            _dataViewManager = dataViewManager;
        }

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                if (_tables == null)
                {
                    _tables = new System.Collections.Generic.List<ITable>();
                    foreach (DataTable t in _dataViewManager.DataSet.Tables)
                    {
                        _tables.Add(new DataViewWrapper(_dataViewManager.CreateDataView(t)));
                    }
                }

                return _tables.AsReadOnly();
            }
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                if (_relations == null)
                {
                    _relations = new System.Collections.Generic.List<ITableRelation>();
                    foreach (DataRelation r in _dataViewManager.DataSet.Relations)
                    {
                        _relations.Add(new DataRelationWrapper(r));
                    }
                }
                return _relations.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            if (!_dataViewManager.DataSet.Tables.Contains(tableName))
                return null;
            return new DataViewWrapper(_dataViewManager.CreateDataView(this._dataViewManager.DataSet.Tables[tableName]));
        }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            var rel = _dataViewManager.DataSet.Relations[relationName];
            if (rel != null)
                return new DataRelationWrapper(rel);
            return null;
        }

        /// <summary>This method can optionally be called before setting the report definition to hint to the provider that only the specified identifiers are used in the report definition. List &amp; label may be able to speed up database requests if you provide a subset of the actually used fields (beware that this e.g. also includes syntax for field formatting).<para>Call this method by specifying table names as empty string (=the whole table is available to the report) or by specifying the name of each used column.</para></summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            var helper = new UsedIdentifierHelper(identifiers);

            foreach (var t in ((IDataProvider)this).Tables)
            {
                var validIdentifiers = helper.GetIdentifiersForTable(this, t.TableName, false);
                if (validIdentifiers.Count > 0)
                {
                    (t as ICanHandleUsedIdentifiers).SetUsedIdentifiers(validIdentifiers);
                }
            }
        }
    }

    class DataRelationWrapper : ITableRelation
    {
        public string RelationName { get; private set; }

        public string ParentColumnName { get; private set; }

        public string ChildColumnName { get; private set; }

        public string ParentTableName { get; private set; }

        public string ChildTableName { get; private set; }

        public DataRelationWrapper(DataRelation dataRelation)
        {
            this.ParentTableName = dataRelation.ParentColumns[0].Table.TableName;
            this.ChildTableName = dataRelation.ChildColumns[0].Table.TableName;
            this.RelationName = dataRelation.RelationName;
            this.ParentColumnName = JoinColumnNames(dataRelation.ParentColumns);
            this.ChildColumnName = JoinColumnNames(dataRelation.ChildColumns);
        }

        private string JoinColumnNames(DataColumn[] columns)
        {
            System.Text.StringBuilder result = new System.Text.StringBuilder();
            foreach (var column in columns)
            {
                if (result.Length != 0)
                    result.Append('\t');

                result.Append(column.ColumnName);
            }

            return result.ToString();
        }
    }
}
