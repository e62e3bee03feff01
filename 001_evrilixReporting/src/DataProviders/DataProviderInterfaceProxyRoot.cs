/*
 * Serves as the top-level entry point. It has no table of its own and only opens named tables,
 * handing each back as a new node proxy. Every other cursor operation returns a failure code, and
 * Dispose does nothing.
 */
using System;

namespace evrilix.Reporting.DataProviders;

[System.Runtime.InteropServices.ComVisible(true)]
internal class DataProviderInterfaceProxyRoot : DataProviderInterfaceProxyBase, ILlDataProvider
{
  #region  Constructors

  public DataProviderInterfaceProxyRoot(ListLabel parent)
  {
    Parent = parent;
    Provider = parent.GetDataProvider();
    Table = null;
    FilterIsTemporary = false;
  }

  #endregion

  public int OpenTable(string tableName, out object dataProvider)
  {
    try
    {
      var table = Provider.GetTable(tableName);
      if (table != null)
      {
        // Only for an existing table are changed data source parameters checked and the record cap
        // forwarded. Through the node's base SetOption, the cap reaches tables that implement
        // ISupportTableOptions.
        Parent.CheckForChangedDatasourceParameters();
        ILlDataProvider dataProviderNode = new DataProviderInterfaceProxyNode(Parent, table);
        if (Parent.GenericMaximumRecordCount > 0)
        {
          object value = Parent.GenericMaximumRecordCount;
          ((DataProviderInterfaceProxyNode)dataProviderNode).SetOption(TableOption.MaximumRecordCount, ref value);
        }
        dataProvider = dataProviderNode;
        return 0;
      }
      else
      {
        // An unknown table name yields a zero pointer and a failure code instead of an exception.
        dataProvider = new IntPtr(0);
        return unchecked((int)0x80004005);
      }
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public int OpenChildTable(string relationName, out object dataProvider)
  {
    dataProvider = new IntPtr(0);
    return unchecked((int)0x80004001);
  }

  public int GetRowCount(ref int count)
  {
    return unchecked((int)0x80004001);
  }

  public int DefineDelayedInfo(int delayedInfo)
  {
    return unchecked((int)0x80004001);
  }

  public int MoveNext()
  {
    return unchecked((int)0x80004001);
  }

  public int DefineRow(int parentRowMode, ref object parentPath)
  {
    return unchecked((int)0x80004001);
  }

  public int Dispose()
  {
    return 0;
  }
}
