/*
 * Names a relation together with the parent and child tables and the columns it joins.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ITableRelation
    {
        string RelationName { get; }
        string ParentColumnName { get; }
        string ChildColumnName { get; }
        string ParentTableName { get; }
        string ChildTableName { get; }
    }
}
