namespace evrilix.Reporting.Dom
{
    /// <summary>Defines a collection of TableLineBase objects.
    /// </summary>
    /// <seealso cref="TableLineBase"/>
    public abstract class CollectionTableLinesBase : DomCollectionBase<TableLineBase>
    {
        internal CollectionTableLinesBase(DomItem item) : base(item)
        {
        }
    }
}
