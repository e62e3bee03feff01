/*
 * Exposes a single DataRow as a report row whose columns are limited to the used identifiers, and
 * lets the report walk from a row to its child table or its parent row. A row built from a
 * DataRowView supports both directions. A row built from a bare DataRow, which is what the
 * relation path of GetParentRow produces, can only look up further parents through a
 * DataRelationWrapper. GetChildTable passes the DataViewManager's row filter on to the child view,
 * so filters set by DataViewWrapper also apply to child tables.
 */
using evrilix.Reporting;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;

namespace evrilix.Reporting.DataProviders
{

    internal class DataRowViewWrapper : ITableRow
    {
        public DataRowViewWrapper(DataRow dataRow, List<string> identifiers, bool useAsSchemaRow)
        {
            this._dataRow = dataRow;

            this.TableName = dataRow.Table.TableName;

            var columns = new List<ITableColumn>();
            foreach (DataColumn column in dataRow.Table.Columns)
            {
                // An empty identifier list keeps every column; otherwise only the columns named in
                // the list are wrapped, in table column order.
                if (identifiers.Count == 0 || identifiers.Contains(column.ColumnName))
                {
                    object content = dataRow[column.ColumnName];
                    // A schema row keeps each column's name and type but drops its value, so the
                    // report sees structure only.
                    if (useAsSchemaRow)
                        content = null;
                    DataColumnWrapper dc = new DataColumnWrapper(column.ColumnName, column.DataType, content);
                    columns.Add(dc);
                }
            }

            Columns = columns.AsReadOnly();
        }

        public DataRowViewWrapper(DataRowView dataRowView, List<string> identifiers, bool useAsSchemaRow)
            : this(dataRowView.Row, identifiers, useAsSchemaRow)
        {
            this._dataRowView = dataRowView;
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            // _dataRowView is null only when the row was built through the DataRow constructor,
            // which is what the DataRelationWrapper branch of GetParentRow does.
            if (this._dataRowView == null)
            {
                throw new ListLabelException("This row was received via GetParentRow. Calling GetChildTable on such a row is not supported.");
            }

            DataView dataView = this._dataRowView.CreateChildView(relation.RelationName);
            // copy filter of parent view to child view
            DataViewManager manager = this._dataRowView.DataView.DataViewManager;
            if (manager != null)
            {
                // Copies the row filter that DataViewWrapper.ApplyFilter or ApplyAdvancedFilter
                // stored in the manager's settings for the child table, so the child view shows
                // the same restricted rows.
                dataView.RowFilter = manager.DataViewSettings[dataView.Table.TableName].RowFilter;
            }

            return new DataViewWrapper(dataView);
        }

        public bool SupportsGetParentRow
        {
            get { return true; }
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            // The DataSet relation is tried first; a DataException, for example an unknown
            // relation name, is swallowed and the code falls back to the filter search below.
            if (relation is DataRelationWrapper)
            {
                try
                {
                    var parentRow = this._dataRow.GetParentRow(relation.RelationName);
                    // A null parent is returned as null without trying the filter path; the
                    // resulting wrapper has no DataRowView and keeps all columns.
                    return parentRow != null ? new DataRowViewWrapper(parentRow, new List<string>(), false) : null;
                }
                catch (DataException)
                {
                }
            }

            if (this._dataRowView == null)
            {
                throw new ListLabelException("This row was received via GetParentRow and a DataRelationWrapper object. Calling GetParentRow on such a row with a Non-DataRelationWrapper is not supported.");
            }

            // create a "new" dataview for the parent table and search the parent table for the parent rows - we misuse the dataview's RowFilter to
            // select the proper rows
            DataViewManager manager = this._dataRowView.DataView.DataViewManager;
            var dataView = manager.CreateDataView(manager.DataSet.Tables[relation.ParentTableName]);

            // Multi-column relations arrive tab-separated, and the parent and child lists are
            // paired by position.
            var parentColumnNames = relation.ParentColumnName.Split('\t');
            var childColumnNames = relation.ChildColumnName.Split('\t');

            // build a filter expression based on the parent columns
            var rowFilter = string.Empty;

            int currentIndex = 0;
            foreach (var parentColumnName in parentColumnNames)
            {
                if (currentIndex > 0)
                {
                    rowFilter += " AND ";
                }
                // For example, parent columns "Id\tSub" and child values 5 and O'Neil build
                // ([Id]='5') AND ([Sub]='O''Neil'); quotes are doubled so that the value stays one
                // literal.
                var value = this._dataRowView[childColumnNames[currentIndex]].ToString();
                // An empty or null key value in any paired column means no parent lookup, so null
                // is returned before the filter is applied.
                if (string.IsNullOrEmpty(value))
                {
                    // can't find parent
                    return null;
                }
                rowFilter += string.Format("([{0}]='{1}')", parentColumnName, value.Replace("'", "''"));
                currentIndex++;
            }

            dataView.RowFilter = rowFilter;

            if (dataView.Count == 0)
                return null;

            // Only the first matching parent row is returned, and that wrapper keeps all columns.
            return new DataRowViewWrapper(dataView[0], new List<string>(), false);
        }

        private DataRowView _dataRowView;
        private DataRow _dataRow;

        public string TableName { get; private set; }
        public ReadOnlyCollection<ITableColumn> Columns { get; private set; }
    }
}
