/*
 * Presents one level of the JSON data as a table, with rows produced by a JsonEnumerator over the
 * data it was built with. Sorting, filtering, sort descriptions and the schema row are not
 * supported. The provider flags the table through IVolatileTable when the source location changes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;

namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// JSON Data table
  /// </summary>
  [Browsable(false)]
  [EditorBrowsable(EditorBrowsableState.Never)]
  [DebuggerDisplay("Table {TableName} ({Count} rows)")]
  public class JsonTable : ITable, IEnumerable<ITableRow>, IVolatileTable {
    protected JsonData Data { get; private set; }
    protected JsonDataProvider Provider { get; private set; }

    public JsonTable(string tableName, JsonData data, JsonDataProvider provider) {
      this.TableName = tableName;
      this.Data = data;
      this.Provider = provider;
    }


    public override string ToString() {
      return this.TableName;
    }

    public bool SupportsCount {
      get { return true; }
    }

    public bool SupportsSorting {
      get { return false; }
    }


    public bool SupportsAdvancedSorting {
      get { return false; }
    }
    public bool SupportsFiltering {
      get {
        return false;
      }
    }
    public void ApplySort(string sortDescription) {
      throw new NotImplementedException();
    }
    public void ApplyFilter(string filter) {
      throw new NotImplementedException();
    }

    /// <summary>
    /// For example, an array of three objects counts 3, while a single object or value counts 1.
    /// </summary>
    public int Count {
      get {
        if (this.Data.IsArray) {
          return this.Data.Count;
        }
        return 1;
      }
    }

    public string TableName { get; private set; }

    public IEnumerable<ITableRow> Rows {
      get {
        return this;
      }
    }


    public ReadOnlyCollection<string> SortDescriptions {
      get {
        throw new NotImplementedException();
      }
    }

    public virtual ITableRow SchemaRow {
      get {
        throw new NotImplementedException();
      }
    }
    public virtual IEnumerator<ITableRow> GetEnumerator() {
      return new JsonEnumerator(this.Data, this, this.Provider);
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
      return this.GetEnumerator();
    }


    /// <summary>
    /// Implemented explicitly. JsonDataProvider sets it to true when FileLocation changes.
    /// </summary>
    bool IVolatileTable.NeedsRefresh { get; set; }
  }
}
