/*
 * Exposes one provider table to the reporting engine as a forward cursor and prepares it lazily on
 * the first MoveNext or GetRowCount. PrepareTable applies the stored filter, sort and advanced
 * filter, then builds the enumerator. MoveNext advances that enumerator under an optional record
 * cap, and DefineRow defines the current row's data, falling back to the schema row when no row is
 * current. A null Enumerator means the table is unprepared or exhausted; after the last row it is
 * disposed and cleared, so a further MoveNext prepares the table again. OpenChildTable creates a
 * new node for a relation.
 */
using System;
using System.Collections;
using System.Collections.Generic;


namespace evrilix.Reporting.DataProviders;

[System.Runtime.InteropServices.ComVisible(true)]
internal class DataProviderInterfaceProxyNode : DataProviderInterfaceProxyBase, ILlDataProvider
{
  #region  Fields

  /// <summary>
  /// A <see cref="IEnumerator{ITableRow}"/> containing an enumerator for the rows of the table.
  /// </summary>
  private IEnumerator<ITableRow> Enumerator { get; set; }

  #endregion

  private bool _isForInfoQuery;
  private int _retrievedRowsCount;
  private int _maxRowsToRetrieve;

  #region  Constructors

  public DataProviderInterfaceProxyNode(ListLabel parent, ITable table)
  {
    Parent = parent;
    Table = table;
    Provider = parent.GetDataProvider();
    Enumerator = null;
    FilterIsTemporary = false;
  }

  #endregion

  protected void PrepareTable()
  {
    // The counter restarts with each preparation, so the cap in MoveNext counts rows per pass.
    _retrievedRowsCount = 0;
    _maxRowsToRetrieve = Parent.GenericMaximumRecordCount;
    try
    {
      if (Table != null)
      {
        if (Table is IVolatileTable sourceTable)
        {
          if (sourceTable.NeedsRefresh) {
            // Replaces Table with a fresh copy from the provider; the flag is then cleared on the
            // old instance still held in sourceTable.
            Table = Provider.GetTable(Table.TableName);
            sourceTable.NeedsRefresh = false;
          }
        }

        // Simple filter, sort and advanced filter are applied in this order, and only to tables
        // that report support; settings a table can't handle are skipped without error.
        if (!string.IsNullOrEmpty(Filter))
        {
          if (Table.SupportsFiltering)
          {
            Table.ApplyFilter(Filter);
          }
        }

        if (!String.IsNullOrEmpty(SortDescription))
        {
          if (Table.SupportsSorting || Table.SupportsAdvancedSorting)
          {
            Table.ApplySort(SortDescription);
          }
        }

        if (!string.IsNullOrEmpty(AdvancedFilter))
        {
          if (Table is IAdvancedFiltering)
          {
            (Table as IAdvancedFiltering).ApplyAdvancedFilter(AdvancedFilter, Parameters);
            if (Table is IAdvancedFilteringWithTemporaryFilterSupport) {
              (Table as IAdvancedFilteringWithTemporaryFilterSupport).SetFilterIsTemporary(FilterIsTemporary);
            }
          }
        }

        // For an info query in design mode with schema use enabled, the cursor yields just the
        // schema row instead of real data.
        if ((_isForInfoQuery == true) && (Parent.UseTableSchemaForDesignMode) && (Parent.IsDesigning))
        {
          Enumerator = (new SingleRowEnumerator(Table.SchemaRow)).GetEnumerator();
        }
        else
        {
          // set maximum record count
          if (Parent.GenericMaximumRecordCount > 0)
          {
            // Tables that can enforce the cap receive it as well, and MoveNext enforces it again
            // on this side.
            if (Table is ISupportTableOptions supportTableOptions)
              supportTableOptions.SetOption(TableOption.MaximumRecordCount, Parent.GenericMaximumRecordCount);
          }

          Enumerator = Table.Rows.GetEnumerator();
        }
      }
      else
      {
        Parent.Logger.Warn(LogCategory.Net, "PrepareTable, Table is null");
      }
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public override int SetOption(TableOption option, ref object value)
  {
    if (option == TableOption.IsForInfoQuery)
    {
      // Must be set before the first MoveNext, because PrepareTable reads it only when it builds
      // the enumerator.
      _isForInfoQuery = (bool)value;
      return 0;
    }

    return base.SetOption(option, ref value);
  }

  public override int GetOption(TableOption option, ref object value)
  {
    // value carries the relation name. The answer is 1 for unsupported and 0 for supported,
    // checked in turn against the provider, a cross-provider relation, the current row and finally
    // the schema row.
    if (option == TableOption.SupportedAs1to1Relation)
    {
      if ((Provider as ICanHandleUsedRelations) != null)
      {
        if (!(Provider as ICanHandleUsedRelations).SupportedAs1To1Relation(value.ToString())) return 1;
      }
      var relation = Provider.GetRelation((string)value) as ICrossProviderTableRelation;
      if (relation != null)
      {
        if (!relation.SupportsGetParentRow) return 1;
      }
      else if (Enumerator != null && Enumerator.Current != null)
      {
        if (!Enumerator.Current.SupportsGetParentRow) return 1;
      }
      else
      {
        try
        {
          return !Table.SchemaRow.SupportsGetParentRow ? 1 : 0;
        }
        catch (NotImplementedException)
        {
          return unchecked((int)0x80004001);
        }
      }
      return 0;
    }

    return base.GetOption(option, ref value);
  }

  public int OpenTable(string tableName, out object dataProvider)
  {
    // Nodes only open child tables; top-level tables come from the root proxy.
    dataProvider = new IntPtr(0);
    return unchecked((int)0x80004001);
  }

  public int OpenChildTable(string relationName, out object dataProvider)
  {
    try
    {
      var relation = Provider.GetRelation(relationName);
      if (relation == null) throw new LL_InvalidOperation_Exception($"Tried to open child table for relation '{relationName}' which does not exist in the data provider.");

      ITableRow parentRow = null;
      // The current row is wrapped in a DisposableTableRow and disposed in the finally block once
      // the child table is resolved. The schema row, used when no row is current, is not disposed
      // here.
      bool isDisposableTableRow = Enumerator != null && Enumerator.Current != null;
      bool mustCleanUpParentRow = false;
      if (isDisposableTableRow)
      {
        mustCleanUpParentRow = true;
        parentRow = new DisposableTableRow(Enumerator.Current);

      }
      else
      {
        parentRow = Table.SchemaRow;
      }

      try
      {
        ITable childTable;
        if (relation is ICrossProviderTableRelation)
        {
          childTable = (relation as ICrossProviderTableRelation).ResolveChildTable(parentRow);
        }
        else
        {
          childTable = parentRow.GetChildTable(relation);
        }
        ILlDataProvider dataProviderNode = new DataProviderInterfaceProxyNode(Parent, childTable);
        dataProvider = dataProviderNode;
      }
      finally
      {
        if (mustCleanUpParentRow && parentRow is IDisposable) {
          (parentRow as IDisposable).Dispose();
        }
      }

      return 0;
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public int GetRowCount(ref int count)
  {
    try
    {
      // Preparing first lets the count reflect the filters from PrepareTable; tables that cannot
      // count get 1, and count is left unchanged.
      if (Table.SupportsCount)
      {
        if (Enumerator == null)
        {
          PrepareTable();
        }

        count = Table.Count;
        return 0;
      }
      else
      {
        return 0x1;
      }
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public int DefineDelayedInfo(int delayedInfo)
  {
    switch (delayedInfo)
    {
      case 1:
      case 0:
        Parent.DefineSortOrders(Table);
        return 0;
      default:
        return unchecked((int)0x00000001);
    }
  }

  public int MoveNext()
  {
    try
    {
      if (Enumerator == null)
      {
        PrepareTable();
      }

      if (Enumerator == null)
        return 1;

      var result = false;
      // A cap of zero or less means no limit. With a cap of 3, the first three calls advance the
      // enumerator and the fourth skips it, so result stays false and the end of data is reported.
      if (_maxRowsToRetrieve <= 0 || _retrievedRowsCount < _maxRowsToRetrieve)
      {
        result = Enumerator.MoveNext();
        _retrievedRowsCount++;
      }

      // At the end the enumerator is disposed and cleared before 1 is returned, so the next call
      // starts a new pass through PrepareTable.
      if (result == false)
      {
        if (Enumerator != null)
        {
          Enumerator.Dispose();
          Enumerator = null;
        }
        return 1;
      }
      return 0;
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public int DefineRow(int parentRowMode, ref object parentPath)
  {
    var movedToRow = Enumerator != null && Enumerator.Current != null;

    try
    {
      // With neither a current row nor a schema row there is nothing to define, so the node
      // releases its enumerator and table and returns 1.
      if (!movedToRow && Table.SchemaRow == null)
      {
        Dispose();
        return 0x1;
      }

      string[] parentStringPath = null;
      if (parentPath != null)
      {
        parentStringPath = GenerateStringArrayFromObject(parentPath);
      }

      var mode = (DataDefinitionModes)parentRowMode;
      // Once used identifiers are known and none of them contains '@', parent identifiers are
      // dropped from the mode.
      if (UsedIdentifiers != null && !UsedIdentifiersContain1To1Relations)
      {
        mode &= ~DataDefinitionModes.ParentIdentifiers;
      }

      if (!movedToRow)
      {
        Parent.DefineData(Provider, Table.SchemaRow, 1, String.Empty, 0, mode, parentStringPath, UsedIdentifiers);
      }
      else
      {
        using var dtr = new DisposableTableRow(Enumerator.Current);
        Parent.DefineData(Provider, dtr, 1, String.Empty, 0, mode, parentStringPath, UsedIdentifiers);
      }

      // List projects raise a new-line event only while printing. Other project types always raise
      // a new-page event, flagged with whether the core is not printing and whether it is
      // preprocessing.
      if (LlCore.IsListProject(Parent.AutoProjectType))
      {
        // AutoDefineNewLine event, only in printing, not in preprocession
        if (Parent.Core.IsPrinting)
        {
          Parent.OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));
        }
      }
      else
      {
        Parent.OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(Parent.Core.IsPrinting == false, Parent.Core.IsPreprocessing));
      }

      return 0;
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  public int Dispose()
  {
    try
    {
      if (Enumerator != null)
      {
        Enumerator.Dispose();
        Enumerator = null;
      }

      if (Table is IDisposable)
      {
        (Table as IDisposable).Dispose();
      }

      return 0;
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      throw;
    }
  }

  /// <summary>
  /// Yields exactly one row, so the schema row goes through the same enumerator path as real rows.
  /// </summary>
  private class SingleRowEnumerator : IEnumerable<ITableRow>
  {
    private readonly ITableRow _fixedRow;

    public SingleRowEnumerator(ITableRow fixedRow)
    {
      _fixedRow = fixedRow;
    }

    public IEnumerator<ITableRow> GetEnumerator()
    {
      yield return _fixedRow;
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      yield return _fixedRow;
    }
  }
}
