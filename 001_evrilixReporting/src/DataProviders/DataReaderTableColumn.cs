using System;
using System.Data;
using System.Data.Common;

namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// Column class for data providers based on ordinary classes derived from IDbConnection, IDbCommand, IDataReader
  /// </summary>
  internal class DataReaderTableColumn : DataColumnWrapper, ISqlTableColumn {
    public string OriginalDataType { get; private set; }

    public DataReaderTableColumn(string columnName, Type dataType, object content, string originalDataType) : base(columnName, dataType, content) {
      OriginalDataType = originalDataType;
    }

  }
}
