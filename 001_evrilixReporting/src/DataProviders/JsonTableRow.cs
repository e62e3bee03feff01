/*
 * Turns parsed JSON into table rows and typed columns for the reporting data provider.
 * JsonEnumerator walks the elements of a JSON array, or treats a non-array value as a single row,
 * and wraps each element in a JsonTableRow that it caches until the next MoveNext. A row builds
 * its column list on first access. It flattens object members into dotted names and types each
 * scalar through ColumnFromJsonData, which also tries to read hyphenated strings as ISO 8601
 * date-times. GetChildTable resolves a relation to a nested JsonTable by property name or by
 * provider alias.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;

using evrilix.Reporting.Wrappers;

namespace evrilix.Reporting.DataProviders
{
  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  [System.ComponentModel.Browsable(false)]
  public class JsonEnumerator : IEnumerator<ITableRow>
  {
    private bool disposed = false;
    /// <summary>
    /// Used only when the data is not an array, so that MoveNext reports exactly one row and then
    /// false.
    /// </summary>
    public bool _hasMoved = false;
    protected JsonData Data { get; private set; }
    protected IEnumerator Enumerator { get; private set; }
    protected JsonTable Table { get; private set; }
    protected JsonDataProvider Provider { get;  private set; }
    protected JsonTableRow CachedCurrentRow { get; set; }

    public JsonEnumerator(JsonData data, JsonTable table, JsonDataProvider provider)
    {
      Data = data;
      Table = table;
      Provider = provider;
      // Only arrays get an element enumerator; a null or non-array value leaves Enumerator null
      // and is served as one row.
      if (Data != null && Data.IsArray)
        Enumerator = ((IEnumerable)data).GetEnumerator();
    }

    public virtual ITableRow Current
    {
      get
      {
        // The row is built lazily and reused for repeated reads of Current; MoveNext clears it so
        // the next read wraps the new element.
        if (CachedCurrentRow == null)
        {
          if (Enumerator != null)
            CachedCurrentRow = new JsonTableRow(Enumerator.Current as JsonData, Table.TableName, Provider);
          else
            CachedCurrentRow = new JsonTableRow(Data, Table.TableName, Provider);
        }
        return CachedCurrentRow;
      }
    }
    
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    ~JsonEnumerator()
    {
      Dispose(false);
    }
    /// <summary>
    /// Only records the disposal; the flag keeps repeated calls from acting twice.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (!disposed)
      {
        disposed = true;
      }
    }

    object IEnumerator.Current
    {
      get
      {
        return Current;
      }
    }

    public bool MoveNext()
    {
      CachedCurrentRow = null;

      if (Enumerator != null)
      {
        return Enumerator.MoveNext();
      }
      else
      {
        if (_hasMoved)
          return false;
        else
        {
          _hasMoved = true;
          return true;
        }
      }
    }

    public void Reset()
    {
      throw new NotImplementedException();
    }
  }

  /// <summary>
  /// Represents a row of a list & label table for JSON data.
  /// </summary>
  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  [System.ComponentModel.Browsable(false)]
  public class JsonTableRow : ITableRow
  {
    /// <summary>
    /// Captures the date and time up to seconds as time, optional fraction digits as fraction, and
    /// an optional Z or signed offset as zone; leading whitespace is allowed and text after the
    /// match is ignored.
    /// </summary>
    private const string iso8601FormatRegex =
      @"^\s*(?<time>[0-9]{4}-(1[0-2]|0[1-9])-(3[01]|0[1-9]|[12][0-9])T(2[0-3]|[01][0-9]):([0-5][0-9]):([0-5][0-9]))(\.(?<fraction>[0-9]+))?(?<zone>(Z|([\+\-](2[0-3]|[01][0-9]?:([0-5][0-9])))))?";
    protected JsonData Data { get; private set; }
    protected JsonDataProvider Provider { get; private set; }

    public JsonTableRow(JsonData data, string tableName, JsonDataProvider provider)
    {
      Data = data;
      TableName = tableName;
      Provider = provider;
    }
    
    public bool SupportsGetParentRow { get { return false; } }

    public string TableName { get; private set; }

    protected List<ITableColumn> TableColumns { get; set; }

    /// <summary>
    /// Tests kinds in a fixed order (boolean, string, double, int, long) and returns null for
    /// anything else, such as objects and arrays, which callers skip. A null value becomes a string
    /// column with the text (NULL).
    /// </summary>
    protected internal static JsonTableColumn ColumnFromJsonData(string columnName, JsonData data)
    {
      if (data == null)
      {
        return new JsonTableColumn(columnName, typeof(string), "(NULL)");
      }
      if (data.IsBoolean)
      {
        return new JsonTableColumn(columnName, typeof(bool), (bool)data);
      }
      else if (data.IsString)
      {
        string s = data.ToString();

        // Only strings containing a hyphen are tried as dates; a string that fails the exact
        // round-trip parse stays a plain string column.
        if (s.Contains("-"))
        {
          DateTime d;
          // The round-trip format needs exactly seven fraction digits, so the string is normalized
          // first; a fraction longer than seven digits gets no padding and fails the parse.
          if (DateTime.TryParseExact(ConvertToSupportedIso8601Format(s), "o", CultureInfo.InvariantCulture,
            System.Globalization.DateTimeStyles.None, out d))  // LL-16016
          {
            return new JsonTableColumn(columnName, typeof(DateTime), d);
          }
          else
          {
            return new JsonTableColumn(columnName, typeof(string), s);
          }
        }
        else {
          return new JsonTableColumn(columnName, typeof(string), s);
        }
      }
      else if (data.IsDouble)
      {
        return new JsonTableColumn(columnName, typeof(double), (double)data);
      }
      else if (data.IsInt)
      {
        return new JsonTableColumn(columnName, typeof(int), (int)data);
      }
      else if (data.IsLong)
      {
        return new JsonTableColumn(columnName, typeof(long), (long)data);
      }
      return null;
    }

    /// <summary>
    /// Rebuilds the matched text with the fraction padded to seven digits, then re-appends any
    /// zone. For example, fraction 12 becomes .1200000 and a missing fraction becomes .0000000.
    /// Text that does not match is returned unchanged, and anything after a match is dropped.
    /// </summary>
    private static string ConvertToSupportedIso8601Format(string s)
    {
      var match = Regex.Match(s, iso8601FormatRegex);
      if (!match.Success)
        return s;
      var fraction = match.Groups["fraction"].Value;
      var zone = match.Groups["zone"].Value;
      var time = match.Groups["time"].Value;
      var str = new System.Text.StringBuilder();
      str.Append(time);
      if (string.IsNullOrEmpty(fraction))
      {
        str.Append(".0000000");
      }
      else
      {
        str.Append(".");
        str.Append(fraction);
        for (int i = 0; i < 7 - fraction.Length; i++)
          str.Append("0");
      }
      if (!string.IsNullOrEmpty(zone))
        str.Append(zone);
      return str.ToString();
    }

    public virtual System.Collections.ObjectModel.ReadOnlyCollection<ITableColumn> Columns
    {
      get
      {
        // Columns are computed once per row and cached; later reads return a new read-only view of
        // the same list.
        if (TableColumns != null)
          return TableColumns.AsReadOnly();
        TableColumns = new List<ITableColumn>();
        TableColumns.AddRange(GetColumnsFromJsonData(Data));
        return TableColumns.AsReadOnly();
      }
    }

    protected virtual IEnumerable<ITableColumn> GetColumnsFromJsonData(JsonData data, string prefix = "")
    {
      List<ITableColumn> columns = new List<ITableColumn>();
      // Builds the dotted prefix, so prefix a and key b give column a.b, while an empty prefix
      // gives just b.
      string separator = !string.IsNullOrEmpty(prefix) ? prefix + "." : "";
      // A scalar yields one column named after the provider's array value name; an array yields no
      // columns.
      if (!data.IsObject)
      {
        if (!data.IsArray)
          columns.Add(ColumnFromJsonData(separator + Provider.ArrayValueName, data));
        return columns.AsReadOnly();
      }
      foreach (string key in GetDictionaryFromJsonData(data, prefix).Keys)
      {
        // An object member that the provider deems flattenable is expanded into one column per
        // sub-member, recursing into nested objects. For example, key b with member c under prefix
        // a gives a.b.c. Other members go through GetColumnFromData.
        if (data.ContainsKey(key) && data[key] != null && data[key].IsObject && Provider.IsFlattableR(data[key]))
        {
          foreach (System.Collections.Generic.KeyValuePair<string, JsonData> item in data[key])
          {
            string columnName = separator + key + "." + item.Key;
            JsonData dataItem = item.Value;
            if (dataItem != null && dataItem.IsObject)
              columns.AddRange(GetColumnsFromJsonData(dataItem, columnName));
            else
            {
              JsonTableColumn tc = ColumnFromJsonData(columnName, dataItem);
              if (tc != null)
                columns.Add(tc);
            }
          }
        }
        else
        {
          JsonTableColumn tc = GetColumnFromData(data, key, separator + key);
          if (tc != null)
            columns.Add(tc);
        }
      }
      return columns;
    }

    /// <summary>
    /// Hook for derived rows to choose which keys are enumerated; the default uses the object
    /// itself.
    /// </summary>
    protected virtual IDictionary GetDictionaryFromJsonData(JsonData data, string prefix)
    {
      return data;
    }

    protected virtual JsonTableColumn GetColumnFromData(JsonData data, string key, string columnName)
    {
      return ColumnFromJsonData(columnName, data[key]);
    }

    public virtual ITable GetChildTable(ITableRelation relation)
    {
      // An array row hands its whole data to the child table. Otherwise the child name is looked
      // up as a property, then through the provider's alias map, and a miss logs a warning and
      // returns null.
      if (Data.IsArray)
      {
        return new JsonTable(relation.ChildTableName, Data, Provider);
      }
      else if (Data.ContainsKey(relation.ChildTableName))
      {
        return new JsonTable(relation.ChildTableName, Data[relation.ChildTableName], Provider);
      }
      else
      {
        string alias;
        if (Provider.AliasDictionary.TryGetValue(relation.ChildTableName, out alias))
        {
          return new JsonTable(relation.ChildTableName, Data[alias], Provider);
        }
        else
        {
          Provider.Logger.Warn(LogCategory.DataProvider, "JSON: Property {0} not found in object.", new object[]{relation.ChildTableName});
          return null;
        }
      }
    }

    public ITableRow GetParentRow(ITableRelation relation)
    {
      throw new NotImplementedException();
    }
  }

  /// <summary>
  /// Represents a column of a list & label table for JSON data.
  /// </summary>
  [System.Diagnostics.DebuggerDisplay("Column {ColumnName} = {Content} ({FieldType})")]
  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  [System.ComponentModel.Browsable(false)]
  public class JsonTableColumn : ITableColumn
  {

    public string ColumnName { get; private set; }
    public Type DataType { get; private set; }
    public object Content
    {
      get;
      private set;
    }

    /// <summary>
    /// Gets the field type of the column: image, text, ...
    /// </summary>
    public LlFieldType FieldType
    {
      get
      {
        // Always reports Unknown; the value's type is carried by DataType instead.
        return LlFieldType.Unknown;
      }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="JsonTableColumn"/> class.
    /// </summary>
    /// <param name="columnName">Name of the column.</param>
    /// <param name="dataType">Type of the data.</param>
    /// <param name="content">The content.</param>
    public JsonTableColumn(string columnName, Type dataType, object content)
    {
      ColumnName = columnName;
      DataType = dataType;
      Content = content;
    }
  }  // class JsonTableColumn
}
