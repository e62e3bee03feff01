/*
 * Reads one worksheet row through the native module as it is constructed. It fetches the table's
 * column types and column names as tab-separated lists, then the content and number format of each
 * cell from the first to the last column index, and wraps each cell in an XlsTableColumn. Every
 * native text call follows the same pattern: try a fixed buffer, retry with the returned length
 * when it is positive, and throw on a negative code. Unnamed columns are dropped, so positions in
 * Columns can differ from sheet positions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
  class XlsTableRow : ITableRow
  {
    /// <summary>
    /// This is the starting capacity for both the cell text buffer and the format string buffer.
    /// Longer cell text triggers the retry, but the format buffer keeps this capacity on the second
    /// call.
    /// </summary>
    const int _defaultCellContentLength = 4096;

    int _jobHandle;
    int _rowIndex;

    private CellType[] GetColumnTypes()
    {
      var columnTypeBuilder = new System.Text.StringBuilder(10000);
      int returnValue = XlsStaticMethods.GetColumnTypes(_jobHandle, TableName, columnTypeBuilder, columnTypeBuilder.Capacity);
      if (returnValue > 0)
      {
        columnTypeBuilder = new System.Text.StringBuilder(returnValue);
        returnValue = XlsStaticMethods.GetColumnTypes(_jobHandle, TableName, columnTypeBuilder, returnValue);
      }
      if (returnValue < 0)
        throw new ListLabelException("Error in GetColumnTypes, error code: " + returnValue.ToString());

      // Each entry is parsed as an integer and cast to CellType, and Convert.ToInt32 throws
      // FormatException on a non-numeric entry.
      var colTypeStrings = columnTypeBuilder.ToString().Split(new char[] { '\t' }, StringSplitOptions.RemoveEmptyEntries);
      var columnTypes = new CellType[colTypeStrings.Length];
      for (int colTypeIndex = 0; colTypeIndex < colTypeStrings.Length; colTypeIndex++)
        columnTypes[colTypeIndex] = (CellType)Convert.ToInt32(colTypeStrings[colTypeIndex]);
      return columnTypes;
    }

    private string GetCellContent(int columnIndex, out NumFormat format)
    {
      var contentBuilder = new StringBuilder(_defaultCellContentLength);
      var formatCodeBuilder = new StringBuilder(_defaultCellContentLength);

      int formatInt = 0;
      string formatCode;

      int returnValue = XlsStaticMethods.GetCellContent(_jobHandle, TableName, _rowIndex, columnIndex, contentBuilder, contentBuilder.Capacity, ref formatInt, formatCodeBuilder, formatCodeBuilder.Capacity);
      // A positive return is read as the needed length, so the buffer is reallocated to exactly
      // that size and the cell is read again. The second call also refreshes format and
      // formatCode.
      if (returnValue > 0)
      {
        contentBuilder = new StringBuilder(returnValue);
        returnValue = XlsStaticMethods.GetCellContent(_jobHandle, TableName, _rowIndex, columnIndex, contentBuilder, returnValue, ref formatInt, formatCodeBuilder, formatCodeBuilder.Capacity);
      }
      format = (NumFormat)formatInt;
      formatCode = formatCodeBuilder.ToString();

      // Format codes from 164 through 180 are not classified by number. The format string is
      // examined instead by getFormat.
      if ((int)format >= 164 && (int)format <= 180)
      {
        format = getFormat(formatCode);
      }

      if (returnValue < 0)
        throw new ListLabelException("Error in GetCellContent, error code: " + returnValue.ToString());
      return contentBuilder.ToString();
    }

    /// <summary>
    /// Classifies a custom format string by case-sensitive substring search, so "DD" alone does not
    /// match. Any listed letter marks the string as a date or time: "dd.mm.yyyy" gives
    /// DATE_FORMATTED and "0.00" gives NUMBER. A date-like string that also contains the bracketed
    /// marker gives H0MMSS instead.
    /// </summary>
    private NumFormat getFormat(string formatString)
    {
      List<string> DateJokerChars = new List<string>();
      DateJokerChars.Add("d");
      DateJokerChars.Add("t");
      DateJokerChars.Add("j");
      DateJokerChars.Add("y");
      DateJokerChars.Add("m");
      DateJokerChars.Add("h");
      DateJokerChars.Add("s");

      foreach (var item in DateJokerChars)
      {
        if (formatString.Contains(item))
        {
          if (formatString.Contains("[$-F400"))
            return NumFormat.NUMFORMAT_CUSTOM_H0MMSS;
          else
            return NumFormat.NUMFORMAT_DATE_FORMATTED;
        }
      }
      return NumFormat.NUMFORMAT_NUMBER;
    }
    
    private string[] GetColumnNames(int hJob)
    {
      var tableContentBuilder = new System.Text.StringBuilder(10000);
      int returnValue = XlsStaticMethods.GetColumnNames(hJob, TableName, tableContentBuilder, tableContentBuilder.Capacity);
      if (returnValue > 0)
      {
        tableContentBuilder = new System.Text.StringBuilder(returnValue);
        returnValue = XlsStaticMethods.GetColumnNames(hJob, TableName, tableContentBuilder, returnValue);
      }
      if (returnValue < 0)
        throw new ListLabelException("Error in XlsGetColumnNames, error code: " + returnValue.ToString());

      // Splitting with None keeps an empty name at its position, so names stay aligned with column
      // indexes. GetColumns then skips those columns.
      return tableContentBuilder.ToString().Split(new char[] { '\t' }, StringSplitOptions.None);
    }

    public bool SupportsGetParentRow => false;

    public ITableRow GetParentRow(ITableRelation relation)
    {
      throw new NotImplementedException();
    }

    public ITable GetChildTable(ITableRelation relation)
    {
      throw new NotImplementedException();
    }

    public string TableName { get; private set; }

    public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

    public XlsTableRow(string tableName, int jobHandle, int rowIndex)
    {
      _rowIndex = rowIndex;
      TableName = tableName;
      _jobHandle = jobHandle;
      // Columns are read eagerly, so each row object costs two list calls and two index calls,
      // plus at least one call per named cell.
      Columns = GetColumns();
    }

    public ReadOnlyCollection<ITableColumn> GetColumns()
		{
      var columnTypes = GetColumnTypes();

      var columns = new System.Collections.Generic.List<ITableColumn>(columnTypes.Length);

      var columnNames = GetColumnNames(_jobHandle);

      // The loop runs from the first index up to, but not including, the last, and names and types
      // are indexed relative to the first. For example, first 2 and last 5 read sheet columns 2, 3
      // and 4 using entries 0 to 2.
      int firstColIndex = XlsStaticMethods.GetFirstColumnIndex(_jobHandle, TableName);
      int lastColIndex = XlsStaticMethods.GetLastColumnIndex(_jobHandle, TableName);

      for (int i = firstColIndex; i < lastColIndex; i++)
      {
        string columnName = columnNames[i - firstColIndex];
        // The content of an unnamed column is never read.
        if (string.IsNullOrEmpty(columnName))
          continue;

        CellType cellType = columnTypes[i - firstColIndex];
        NumFormat format = NumFormat.NUMFORMAT_GENERAL;
        // The format is resolved for each cell separately, so the same column can get different
        // types in different rows.
        object content = GetCellContent(i, out format);
        columns.Add(new XlsTableColumn(columnName, cellType, content, format));
      }
      return columns.AsReadOnly();
    }
	}
}
