/*
 * Extends ITableRelation to join tables held by two different providers, which are exposed as the
 * parent and child providers. It resolves the child table for a parent row and, where
 * SupportsGetParentRow allows, the parent row for a child row. InvalidateColumnsLayoutCache clears
 * cached column layout per table name.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ICrossProviderTableRelation : ITableRelation
    {
        bool SupportsGetParentRow { get; }
        IDataProvider ParentTableProvider { get; }
        IDataProvider ChildTableProvider { get; }
        bool Matches1to1Identifier(string identifier);
        ITable ResolveChildTable(ITableRow parentRow);
        ITableRow ResolveParentRow(ITableRow childRow);
        void InvalidateColumnsLayoutCache(string tableName);
    }
}
