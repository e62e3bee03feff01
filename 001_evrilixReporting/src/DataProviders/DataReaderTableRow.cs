/*
 * Represents one row read from a database command and fetches related rows on demand. Child-table
 * and parent-row lookups both go through GetPreparedTable. It checks that the relation starts at
 * this row's table and gets the target table's command wrapper from the owning command set. It
 * then reuses or builds the relation SQL, cached per relation in that set, and adds one key
 * parameter per relation key column, taking each value from this row. GetChildTable returns the
 * prepared command as the child table, while GetParentRow enumerates it and returns its first row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
namespace evrilix.Reporting.DataProviders {
  /// <summary>
  /// Row class for data providers based on ordinary classes derived from IDbConnection, IDbCommand, IDataReader
  /// </summary>
  internal class DataReaderTableRow : ITableRow {
    /// <summary>
    /// Owning command set. It supplies the target tables, the relation SQL caches and the
    /// case-sensitivity setting used for key matching; a row without one cannot follow relations.
    /// </summary>
    DbCommandSetDataProvider _commandSet;

    public bool SupportsGetParentRow { get; private set; }

    public string TableName { get; private set; }

    public System.Collections.ObjectModel.ReadOnlyCollection<ITableColumn> Columns { get; private set; }

    public DataReaderTableRow(DbCommandSetDataProvider commandSet, string tableName, List<ITableColumn> columns, bool supportGetParentRow) {
      this.Columns = columns.AsReadOnly();
      this.TableName = tableName;
      _commandSet = commandSet;
      this.SupportsGetParentRow = supportGetParentRow;
    }

    public ITable GetChildTable(ITableRelation relation) {
      return GetPreparedTable(relation, false);
    }

    public ITableRow GetParentRow(ITableRelation relation) {
      // The prepared parent table gets this row's parent-row setting before enumeration, and only
      // the first row it yields is returned.
      using (DbCommandWrapper parent = GetPreparedTable(relation, true)) {
        parent.SupportGetParentRow = SupportsGetParentRow;
        using (IEnumerator<ITableRow> e = parent.Rows.GetEnumerator()) {
          e.MoveNext();
          return e.Current;
        }
      }
    }

    /// <summary>
    /// With targetParent true, the relation's parent table is queried with this row's child-key
    /// values; with false, the child table is queried with this row's parent-key values.
    /// </summary>
    DbCommandWrapper GetPreparedTable(ITableRelation relation, bool targetParent) {

      // only if the first table is the parent, and the second one the child, this is a valid relation
      // (if a relation between the completely wrong tables is checked, e.g. A-C when relations are A-B-C, 
      // without this check the relation will be validated as an B-C relation
      if ((targetParent ? relation.ChildTableName : relation.ParentTableName) != TableName) {
        throw new LL_BadDatabaseStructure_Exception("Parent table is not related to current table.");
      }


      if (_commandSet == null) {
        throw new LL_BadDatabaseStructure_Exception("To support relations, a command has to be embedded in a DbCommandSetProvider. Use the AddCommand method on an instance of this class.");
      }

      DbCommandWrapper command = ((IDataProvider)_commandSet).GetTable(targetParent ? relation.ParentTableName : relation.ChildTableName) as DbCommandWrapper;

      // Parent and child lookups keep separate caches keyed by relation, because the same relation
      // produces different SQL in each direction.
      var queryCache =
        targetParent ?
        _commandSet.SqlParentQueryMap : _commandSet.SqlChildQueryMap;
      CachedRelationQuery cachedQuery = null;


      if (!queryCache.TryGetValue(relation, out cachedQuery)) {
        cachedQuery = command.BuildSql(relation, targetParent);
        queryCache[relation] = cachedQuery;
      }

      // The cached tokens are cloned, so the command gets its own copy instead of sharing the
      // cached instance.
      command.SqlTokens = cachedQuery.TokenizedSql.Clone();
      IDbCommand dbCommand = command.Command;
      dbCommand.CommandText = cachedQuery.CommandText;
      // The parameters already on the command are counted, so the check after each key column can
      // tell whether exactly one new parameter was added.
      int baseParameterCount = dbCommand.Parameters.Count;

      // Composite keys are tab-separated. For example, "OrderID\tLineNo" produces LLKeyVal0 and
      // LLKeyVal1, in that order.
      string[] keyColumns = (targetParent ? relation.ChildColumnName : relation.ParentColumnName).Split('\t');
      for (int ix = 0; ix < keyColumns.Length; ++ix) {

        foreach (ITableColumn c in this.Columns) {

          // Without case sensitivity, both names are upper-cased with the invariant culture before
          // they are compared.
          if ((_commandSet.CaseSensitive ? c.ColumnName : c.ColumnName.ToUpperInvariant()) == (_commandSet.CaseSensitive ? keyColumns[ix] : keyColumns[ix].ToUpperInvariant())) {
            IDbDataParameter par = dbCommand.CreateParameter();
            par.ParameterName = String.Format("LLKeyVal{0}", ix);
            par.Value = c.Content;

            // 2020-07-17 (changeset 63258) Set parameter type if required

            DbCommandType cmd = DbCommandSetDataProvider.GetCommandType(dbCommand);
            // ODBC, OLE DB and Access commands get an explicit DbType derived from the value's
            // runtime type; DBNull values keep the parameter's default type.
            if (cmd == DbCommandType.OdbcCommand || cmd == DbCommandType.OleDbCommand || cmd == DbCommandType.AccessCommand) {
              if (c.Content != DBNull.Value) {
                par.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(c.Content.GetType());
              }
            }

            // 2020-06-18 Under certain circumstances sql UDT types are not handled correctly
            if (cmd == DbCommandType.SqlCommand) {
              DbCommandSetDataProviderHelper.HandleSqlServerUdtParameters(par, c.Content);
            }

            // Only the first matching column is used, because the break ends the search for this
            // key.
            dbCommand.Parameters.Add(par);
            break;
          }
        }
        // After key ix, exactly ix + 1 new parameters must exist. For example, with 2 base
        // parameters, key 0 needs a count of 3; any other count means the key column is missing
        // from this row.
        if (dbCommand.Parameters.Count != ix + 1 + baseParameterCount) {
          throw new LL_BadDatabaseStructure_Exception(String.Format("Key column {0} not found in table {1}", keyColumns[ix], this.TableName));

        }
      }



      return command;

    }
  }

}
