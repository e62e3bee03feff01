/*
 * Lets DefineTable handlers see a table name and schema, and set Suppress, which starts false, to
 * leave that table out.
 */
using System;



namespace evrilix.Reporting.DataProviders {
  public sealed class DefineTableEventArgs : EventArgs {

    public bool Suppress { get; set; }
    public string TableName { get; private set; }
    public string TableSchema { get; private set; }

    public DefineTableEventArgs(string tableName, string tableSchema) {
      this.TableName = tableName;
      this.TableSchema = tableSchema;
    }

  }
}
