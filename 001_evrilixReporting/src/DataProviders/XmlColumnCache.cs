/*
 * Caches, per table name, the columns first seen for that table, so later rows reuse their data
 * type and know which columns exist. The outer map is a ConcurrentDictionary. The inner per-table
 * dictionaries are plain, and they are read or written only under a lock that every instance
 * shares. AddColumn registers a name once, with the first registration winning, and adds the name
 * to the provider's NameTable. ChangeColumnType replaces a cached entry with one of a new type and
 * keeps the cached content.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace evrilix.Reporting.DataProviders
{
    internal class XmlColumnCache
    {
        private ConcurrentDictionary<string, Dictionary<string, ITableColumn>> _columnCacheDictionary;
        private XmlDataProvider _provider;
        /// <summary>
        /// The lock is static, so every cache, even one belonging to a different provider,
        /// serializes on this one lock.
        /// </summary>
        private static object _lock = new object();

        public XmlColumnCache(XmlDataProvider provider)
        {
            _provider = provider;
            _columnCacheDictionary = new ConcurrentDictionary<string, Dictionary<string, ITableColumn>>();
        }

        /// <summary>
        /// Returns null both for an unknown table and for an unknown column in a known table.
        /// </summary>
        public ITableColumn GetColumnForTable(string tableName, string columnName)
        {
            Dictionary<string, ITableColumn> tabColumns;
            if (!_columnCacheDictionary.TryGetValue(tableName, out tabColumns))
            {
                return null;
            }

            ITableColumn column = null;
            lock (_lock)
            {
                if (!tabColumns.TryGetValue(columnName, out column))
                {
                    return null;
                }
            }

            return column;
        }

        public void ChangeColumnType(string tableName, string columnName, Type newType)
        {
            // lock is necessary to ensure thread safety for concurrent examiner runs
            lock (_lock)
            {
                Dictionary<string, ITableColumn> tabColumns;
                if (!_columnCacheDictionary.TryGetValue(tableName, out tabColumns))
                {
                    return;
                }

                ITableColumn column = null;
                if (!tabColumns.TryGetValue(columnName, out column))
                {
                    return;
                }

                // The new column is not stored here. Its constructor calls AddColumn on the
                // provider's ColumnCache, which adds it again under the new type. Monitor locks
                // are re-entrant, so that nested lock on the same thread does not block.
                tabColumns.Remove(columnName);
                XmlTableColumn columnToCache = new XmlTableColumn(_provider, tableName, columnName, newType, column.Content);
            }
        }

        /// <summary>
        /// Returns -1 for a table that was never registered; XmlTableRow tests for -1 before it
        /// pads rows.
        /// </summary>
        public int GetColumnCount(string tableName)
        {
            Dictionary<string, ITableColumn> tabColumns;
            if (!_columnCacheDictionary.TryGetValue(tableName, out tabColumns))
            {
                return -1;
            }

            lock (_lock)
            {
                return tabColumns.Values.Count;
            }
        }

        /// <summary>
        /// Returns a copy, so callers can enumerate it while other threads add columns.
        /// </summary>
        public List<ITableColumn> GetColumns(string tableName)
        {
            Dictionary<string, ITableColumn> tabColumns;
            if (!_columnCacheDictionary.TryGetValue(tableName, out tabColumns))
            {
                return null;
            }

            lock (_lock)
            {
                return new List<ITableColumn>(tabColumns.Values);
            }
        }

        public void AddColumn(string tableName, ITableColumn column)
        {
            // lock is necessary to ensure thread safety for concurrent examiner runs
            lock (_lock)
            {
                Dictionary<string, ITableColumn> tabColumns;
                if (!_columnCacheDictionary.TryGetValue(tableName, out tabColumns))
                {
                    _columnCacheDictionary[tableName] = new Dictionary<string, ITableColumn>();
                    _columnCacheDictionary[tableName].Add(column.ColumnName, column);
                    // Putting the name into NameTable lets XmlTableRow compare column names by
                    // reference.
                    _provider.NameTable.Add(column.ColumnName);
                    return;
                }

                // A later column with the same name is dropped, so the first registration keeps
                // its type.
                if (!tabColumns.ContainsKey(column.ColumnName))
                {
                    tabColumns.Add(column.ColumnName, column);
                    _provider.NameTable.Add(column.ColumnName);
                }
            }
        }
    }
}
