/*
 * A settable link to a parent table, plus a source property name; because ParentTable has this
 * same type, links can chain upward.
 */
namespace evrilix.Reporting.DataProviders
{
    internal interface ISupplyParentTable
    {
        ISupplyParentTable ParentTable { get; set; }
        string SourcePropertyName { get; set; }
    }
}
