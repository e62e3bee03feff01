/*
 * Holds one relation between two commands: its name plus the parent and child table and column
 * names. The relation and column names are fixed at construction, while the table, schema and
 * physical table names stay settable afterwards.
 */
using System.Diagnostics;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>A relation between two commands of a <see cref="DbCommandSetDataProvider"/>.</summary>
    [DebuggerDisplay("Name: {RelationName}; ParentTable: {ParentTableName}; ChildTable: {ChildTableName}")]
    internal class DbCommandTableRelation : ITableRelation, ISchemaProvider
    {
        /// <summary>
        /// The schema and physical table names are not set here and stay null until assigned.
        /// </summary>
        public DbCommandTableRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            RelationName = relationName;
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
            ParentColumnName = parentColumnName;
            ChildColumnName = childColumnName;
        }

        public string RelationName { get; }
        public string ParentColumnName { get; }
        public string ChildColumnName { get; }
        public string ParentTableName { get; set; }
        public string ChildTableName { get; set; }
        public string ParentTableSchema { get; set; }
        public string ChildTableSchema { get; set; }
        public string PhysicalParentTableName { get; set; }
        public string PhysicalChildTableName { get; set; }
    }
}
