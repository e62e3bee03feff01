using System.Diagnostics;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Representing a relation between two DataTables.</summary>
    [DebuggerDisplay("Name: {RelationName}; ParentTable: {ParentTableName}; ChildTable: {ChildTableName}; ParentColumn: {ParentColumnName}; ChildColumn: {ChildColumnName}")]
    public class ODataTableRelation : ITableRelation
    {
        /// <summary>Gets the name of the relation.</summary>
        public string RelationName { get; set; }

        /// <summary>Gets the name of the parent column used in relation.</summary>
        public string ParentColumnName { get; private set; }

        /// <summary>Gets the name of the child column used in relation.</summary>
        public string ChildColumnName { get; private set; }

        /// <summary>Gets the name of the parent table of this relation.</summary>
        public string ParentTableName { get; private set; }

        /// <summary>Gets the name of the child table of this relation.</summary>
        public string ChildTableName { get; private set; }

        public ODataTableRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            this.RelationName = relationName;
            this.ParentColumnName = parentColumnName;
            this.ChildColumnName = childColumnName;
            this.ParentTableName = parentTableName;
            this.ChildTableName = childTableName;
        }
    }
}
