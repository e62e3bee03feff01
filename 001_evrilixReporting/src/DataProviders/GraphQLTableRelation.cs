/*
 * Describes a parent–child link between two GraphQL tables: the relation name, the table and
 * column on each side, a parent collection column name and a one-to-one flag, all set by the
 * constructor, with only RelationName changeable afterwards.
 */
using System.Diagnostics;

namespace evrilix.Reporting.DataProviders
{
    [DebuggerDisplay("Name: {RelationName}; ParentTable: {ParentTableName}; ChildTable: {ChildTableName}; ParentColumn: {ParentColumnName}; ChildColumn: {ChildColumnName}")]
    public class GraphQLTableRelation : ITableRelation
    {
        public string RelationName { get; set; }
        public string ParentColumnName { get; private set; }
        public string ChildColumnName { get; private set; }
        public string ParentTableName { get; private set; }
        public string ChildTableName { get; private set; }
        public bool Supports1To1Relation { get; private set; }
        public string ParentCollectionColumnName { get; private set; }

        /// <summary>
        /// Parameters come in the order name, parent table, child table, parent column, child
        /// column, parent collection column, flag, which differs from the property order above.
        /// </summary>
        public GraphQLTableRelation(string relationName, string parentTableName, string childTableName, string parentColumnName,
                                     string childColumnName, string parentCollectionColumnName, bool support1To1Relation)
        {
            RelationName = relationName;
            ParentColumnName = parentColumnName;
            ChildColumnName = childColumnName;
            ParentTableName = parentTableName;
            ChildTableName = childTableName;
            ParentCollectionColumnName = parentCollectionColumnName;
            Supports1To1Relation = support1To1Relation;
        }
    }
}
