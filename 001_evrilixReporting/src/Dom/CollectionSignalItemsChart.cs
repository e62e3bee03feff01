namespace evrilix.Reporting.Dom 
{

    /// <summary>Defines a collection of SignalItemChart objects.
    /// </summary>
    /// <seealso cref="SignalItemChart"/>
    public class CollectionSignalItemsChart : DomCollectionBase<SignalItemChart>
    {

        internal CollectionSignalItemsChart(DomItem item) : base(item)
        {
        }

        internal CollectionSignalItemsChart() : base()
        {
        }
    }
}
