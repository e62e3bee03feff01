/*
 * Wraps a table or a row so it can sit in a using block. Dispose forwards to the wrapped object
 * only when that object implements IDisposable, then drops the reference. Tables are wrapped
 * through the factory, which passes null through, and TryDispose disposes a wrapper and clears the
 * caller's variable.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Holds a table for the time it is used and disposes it afterwards where it is disposable.</summary>
    internal sealed class DisposableTable : IDisposable
    {
        private DisposableTable(ITable table)
        {
            Table = table;
        }

        public ITable Table { get; private set; }
        public string TableName => Table.TableName;
        public IEnumerable<ITableRow> Rows => Table.Rows;
        public ITableRow SchemaRow => Table.SchemaRow;

        public static DisposableTable GetDisposableTable(ITable table)
        {
            // A null table yields a null wrapper, so callers check for null before use; TryDispose
            // accepts such a null.
            return table == null ? null : new DisposableTable(table);
        }

        public static void TryDispose(ref DisposableTable table)
        {
            if (table != null)
            {
                table.Dispose();
                // Clearing the ref turns a repeated TryDispose on the same variable into a no-op.
                table = null;
            }
        }

        public void Dispose()
        {
            (Table as IDisposable)?.Dispose();
            // After Dispose the table reference is gone, so TableName, Rows and SchemaRow must not
            // be read any more.
            Table = null;
        }
    }

    /// <summary>Wraps a row for the time it is used and disposes it afterwards where it is disposable.</summary>
    internal sealed class DisposableTableRow : ITableRow, IDisposable
    {
        private ITableRow _row;

        public DisposableTableRow(ITableRow row)
        {
            _row = row;
        }

        public bool SupportsGetParentRow => _row.SupportsGetParentRow;
        public string TableName => _row.TableName;
        public ReadOnlyCollection<ITableColumn> Columns => _row.Columns;
        public ITable GetChildTable(ITableRelation relation) => _row.GetChildTable(relation);
        public ITableRow GetParentRow(ITableRelation relation) => _row.GetParentRow(relation);

        public void Dispose()
        {
            (_row as IDisposable)?.Dispose();
            _row = null;
        }
    }
}
