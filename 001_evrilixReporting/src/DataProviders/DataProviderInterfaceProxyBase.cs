/*
 * Holds the filter, sort, parameter and used-identifier settings that the reporting engine sends
 * through a COM-visible interface. ApplySortOrder, ApplyFilter and ApplyAdvancedFilter only record
 * their input, and the node subclass applies these properties in PrepareTable before it enumerates
 * rows. SetUsedIdentifiers passes identifiers to the table at once. SetOption and GetOption answer
 * a few options themselves and hand the rest to tables that implement ISupportTableOptions.
 * Methods return 0 on success and HRESULT-style failure codes otherwise.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;

namespace evrilix.Reporting.DataProviders;

[System.Runtime.InteropServices.ComVisible(true)]
internal class DataProviderInterfaceProxyBase
{
  #region  Fields

  /// <summary>
  /// Provides access to an <see cref="IDataProvider"/> object.
  /// </summary>
  protected IDataProvider Provider { get; set; }

  /// <summary>
  /// Provides access to a <see cref="ListLabel"/> object.
  /// </summary>
  protected ListLabel Parent { get; set; }

  /// <summary>
  /// Provides access to an <see cref="ITable"/> object.
  /// </summary>
  protected ITable Table { get; set; }

  /// <summary>
  /// A <see cref="string"/> containing the current sort description.
  /// </summary>
  protected string SortDescription { get; set; }

  protected object[] Parameters { get; set; }

  /// <summary>
  /// A <see cref="string"/> containing the current advanced filter.
  /// </summary>
  protected string AdvancedFilter { get; set; }

  /// <summary>
  ///  A <see cref="string"/> containing the current simple filter.
  /// </summary>
  protected string Filter { get; set; }

  /// <summary>
  ///  A <see cref="bool"/>, if the current filter is temporary.
  /// </summary>
  protected bool FilterIsTemporary { get; set; }

  #endregion

  public int ApplySortOrder(string sortDescription)
  {
    // Only stored here; PrepareTable applies it when the table supports sorting, so a later call
    // takes effect at the next preparation.
    SortDescription = sortDescription;
    return 0;
  }

  public int ApplyFilter(ref object keys, ref object values)
  {
    // Both arguments must be object arrays; a null from either cast makes the loops below throw.
    var stringKeys = keys as object[];
    var stringValues = values as object[];

    // keys
    var builder = new StringBuilder();
    foreach (var keyobject in stringKeys)
    {
      if (builder.Length != 0)
      {
        builder.Append('\t');
      }
      var strKey = keyobject.ToString();
      // Keeps only the text after the last dot; a key with no dot stays whole because LastIndexOf
      // returns -1. Keys Orders.CustomerID and Orders.Region with values 42 and North give
      // CustomerID, tab, Region=42, tab, North.
      strKey = strKey.Substring(strKey.LastIndexOf('.') + 1);
      builder.Append(strKey);
    }
    builder.Append('=');

    // Remembers where the value list starts, so a tab goes only before the values that follow the
    // first.
    var length = builder.Length;
    foreach (var valueobject in stringValues)
    {
      if (builder.Length != length)
      {
        builder.Append('\t');
      }
      builder.Append(valueobject.ToString());
    }

    Filter = builder.ToString();

    return 0;
  }

  public int ApplyAdvancedFilter(string filter, ref object parameters)
  {
    AdvancedFilter = filter;
    Parameters = parameters as object[];
    return 0;
  }

  protected ReadOnlyCollection<string> UsedIdentifiers { get; set; }
  protected bool UsedIdentifiersContain1To1Relations { get; set; }

  public int SetUsedIdentifiers(ref object usedIdentifiers)
  {
    try
    {
      // Identifiers are taken over only when the parent asks for the check and the table both
      // implements ICanHandleUsedIdentifiers and carries the delayed-mode attribute. Otherwise the
      // call is ignored and still reports success.
      if (Parent.CheckUsedIdentifiers && Table is ICanHandleUsedIdentifiers && Table.GetType().IsDefined(typeof(TableSetUsedIdentifierDelayedModeAttribute), true))
      {
        UsedIdentifiers = new ReadOnlyCollection<string>(new List<string>(GenerateStringArrayFromObject(usedIdentifiers)));
        UsedIdentifiersContain1To1Relations = false;
        foreach (var usedIdentifier in UsedIdentifiers)
        {
          // One identifier containing '@' is enough to set the flag, which DefineRow in the node
          // reads to decide whether to keep parent identifiers in the mode.
          if (usedIdentifier.Contains("@"))
          {
            UsedIdentifiersContain1To1Relations = true;
            break;
          }
        }
        var uidHelper = new UsedIdentifierHelper(UsedIdentifiers);
        (Table as ICanHandleUsedIdentifiers).SetUsedIdentifiers(uidHelper.GetIdentifiersForTable(Provider, Table.TableName, true));
        if (Provider is ICrossRelationProvider)
        {
          ((ICrossRelationProvider)Provider).NotifyTableUsedIdentifiersChanged(Table.TableName);
        }
      }
      return 0;
    }
    catch (Exception ex)
    {
      LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
      // Exceptions are logged and turned into a failure code instead of being rethrown.
      return unchecked((int)0x80004005);
    }
  }

  public virtual int SetOption(TableOption option, ref object value)
  {
    if (option == TableOption.FilterIsTemporary)
    {
      // Kept for PrepareTable to pass to tables with temporary-filter support; a value that is not
      // a bool makes the cast throw.
      FilterIsTemporary = (bool)value;
      return 0;
    }

    if (Table is ISupportTableOptions)
    {
      if ((Table as ISupportTableOptions).SetOption(option, value))
        return 0;
      else
        return unchecked((int)0x80004001);
    }
    else
      return unchecked((int)0x80004001);
  }

  public virtual int GetOption(TableOption option, ref object value)
  {
    if (option == TableOption.SchemaRowUsage)
    {
      if (Table == null)
        return unchecked((int)0x80004001);

      var schemaRowUsageModeAttributList = (SchemaRowUsageModeAttribute[])Table.GetType().GetCustomAttributes(typeof(SchemaRowUsageModeAttribute), true);
      if (schemaRowUsageModeAttributList.Length > 0)
      {
        // Without the attribute the caller's value is left untouched, but success is still
        // returned.
        value = (int)schemaRowUsageModeAttributList[0].SchemaRowUsageMode;
      }
      return 0;
    }
    else if (Table is ISupportTableOptions)
    {
      if ((Table as ISupportTableOptions).GetOption(option, ref value))
        return 0;
      else
        return unchecked((int)0x80004001);
    }
    else
    {
      return unchecked((int)0x80004001);
    }
  }

  protected string[] GenerateStringArrayFromObject(object arrayObejct)
  {
    // Each element is converted with ToString, so a null element throws.
    return ((IEnumerable)arrayObejct).Cast<object>().Select(x => x.ToString()).ToArray();
  }
}
