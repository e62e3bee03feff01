using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
  /// <summary>
  /// Exposes one worksheet as a read-only table whose rows are read lazily through an open workbook
  /// handle. Sorting and filtering report as unsupported and throw if called. Row bounds are fixed
  /// at construction, and the first row produced becomes the schema row.
  /// </summary>
  class XlsTable : ITable
	{
    public bool SupportsCount => true;

    int _jobHandle;
    int _firstRowIndex;
    int _lastRowIndex;

    public bool SupportsSorting => false;

    public bool SupportsAdvancedSorting => false;

    public bool SupportsFiltering => false;

    public void ApplySort(string sortDescription)
    {
      throw new NotImplementedException();
    }

    public void ApplyFilter(string filter)
    {
      throw new NotImplementedException();
    }

    public ReadOnlyCollection<string> SortDescriptions => throw new NotImplementedException();

    public string TableName { get; private set; }

		public ITableRow SchemaRow { get; private set; }

    public int Count { get; private set; }

    public XlsTable(string tableName, int jobHandle, bool firstRowAreColumnNames)
		{
			TableName = tableName;
      _jobHandle = jobHandle;
      // When the first row holds column names, data starts one row later. For example, first index
      // 0 and last 10 give rows 1 to 9 and a Count of 9.
      _firstRowIndex = firstRowAreColumnNames ? XlsStaticMethods.GetFirstRowIndex(jobHandle, tableName) + 1 : XlsStaticMethods.GetFirstRowIndex(jobHandle, tableName);
      _lastRowIndex = XlsStaticMethods.GetLastRowIndex(jobHandle, tableName);
      Count = _lastRowIndex - _firstRowIndex;
      // Reading the schema row loads its cells now. An empty row range leaves SchemaRow null, and
      // the provider drops such tables.
      using (var enumerator = Rows.GetEnumerator())
        SchemaRow = enumerator.MoveNext() ? enumerator.Current : null;
		}

		public IEnumerable<ITableRow> Rows
    {
      get
      {
        // Each enumeration creates new row objects, and each one queries the module for its cells
        // as it is constructed.
        for (int rowIndex = _firstRowIndex; rowIndex < _lastRowIndex; rowIndex++)
          yield return new XlsTableRow(TableName, _jobHandle, rowIndex);
      }
    }

	}
}
