using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// Splits the identifiers a report uses ("Table.Column", "Table.Key@Parent.Key:Column" for 1:1 fields)
    /// into the column names of one table.
    /// </summary>
    internal class UsedIdentifierHelper
    {
        private readonly ReadOnlyCollection<string> _identifiers;

        public UsedIdentifierHelper(ReadOnlyCollection<string> identifiers)
        {
            _identifiers = identifiers ?? new List<string>().AsReadOnly();
        }

        /// <summary>Returns the used columns of the table; with <paramref name="include1To1Fields"/> also the 1:1 relation paths.
        /// Once a table has used columns, the key columns of its relations are added so child tables and parent rows still resolve.</summary>
        public ReadOnlyCollection<string> GetIdentifiersForTable(IDataProvider provider, string tableName, bool include1To1Fields)
        {
            var result = new List<string>();
            string prefix = tableName + ".";
            foreach (string identifier in _identifiers)
            {
                if (identifier == null || !identifier.StartsWith(prefix, StringComparison.Ordinal) || identifier.Length == prefix.Length)
                {
                    continue;
                }
                string column = identifier.Substring(prefix.Length);
                if ((include1To1Fields || !column.Contains("@")) && !result.Contains(column))
                {
                    result.Add(column);
                }
            }

            if (result.Count > 0 && provider?.Relations != null)
            {
                foreach (ITableRelation relation in provider.Relations)
                {
                    if (relation.ParentTableName == tableName)
                    {
                        AddKeyColumns(result, relation.ParentColumnName);
                    }
                    if (relation.ChildTableName == tableName)
                    {
                        AddKeyColumns(result, relation.ChildColumnName);
                    }
                }
            }
            return result.AsReadOnly();
        }

        private static void AddKeyColumns(List<string> result, string columnNames)
        {
            foreach (string column in (columnNames ?? string.Empty).Split('\t'))
            {
                if (column.Length > 0 && !result.Contains(column))
                {
                    result.Add(column);
                }
            }
        }

        /// <summary>Tells whether a used identifier starts with the given name.</summary>
        public bool HasIdentifiersStartingWith(string name, bool caseSensitive)
        {
            var comparison = caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            foreach (string identifier in _identifiers)
            {
                if (identifier != null && identifier.StartsWith(name, comparison))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
