/*
 * Links a parent JSON table to a child table built from data nested inside it. Only table names
 * carry the link: both column names are always empty strings, so the connection comes from the
 * nesting, not from key columns.
 */
using System.ComponentModel;
using System.Diagnostics;

namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// JSON Data table relation of two tables
  /// </summary>
  [Browsable(false)]
  [EditorBrowsable(EditorBrowsableState.Never)]
  [DebuggerDisplay("{RelationName}")]
  public class JsonTableRelation : ITableRelation {
    public string RelationName { get; private set; }

    public string ParentColumnName {
      get { return string.Empty; }
    }

    public string ChildColumnName {
      get { return string.Empty; }
    }

    public string ParentTableName { get; private set; }

    public string ChildTableName { get; private set; }

    public JsonTableRelation(string relationName, string parentTableName, string childTableName) {
      this.RelationName = relationName;
      this.ParentTableName = parentTableName;
      this.ChildTableName = childTableName;
    }
  }
}
