/*
 * Mirrors a wrapped row's table name, relations and column layout, but rebuilds each column from
 * only its name, data type and field type, with null as TrivialTableColumn's third argument.
 * Parent rows are wrapped the same way, while child tables come straight from the wrapped row.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
  internal class NullTableRow : ITableRow
  {
    private readonly List<ITableColumn> _columns;
    private readonly ITableRow _wrappedRow;

    public NullTableRow(ITableRow wrappedRow)
    {
      _wrappedRow = wrappedRow;
      _columns = new List<ITableColumn>();
      // Columns are copied once here, so later changes to the wrapped row's columns are not seen.
      foreach (ITableColumn column in wrappedRow.Columns)
        _columns.Add(new TrivialTableColumn(column.ColumnName, column.DataType, null, column.FieldType));
    }

    public bool SupportsGetParentRow
    {
      get { return _wrappedRow.SupportsGetParentRow; }
    }

    public string TableName
    {
      get { return _wrappedRow.TableName; }
    }

    public ReadOnlyCollection<ITableColumn> Columns
    {
      get { return _columns.AsReadOnly(); }
    }

    public ITable GetChildTable(ITableRelation relation)
    {
      return _wrappedRow.GetChildTable(relation);
    }

    public ITableRow GetParentRow(ITableRelation relation)
    {
      var parentRow = _wrappedRow.GetParentRow(relation);
      return parentRow != null ? new NullTableRow(parentRow) : null;
    }
  }
}
