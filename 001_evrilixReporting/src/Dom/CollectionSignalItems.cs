namespace evrilix.Reporting.Dom 
{

    /// <summary>Defines a collection of SignalItem objects.
    /// </summary>
    /// <seealso cref="SignalItem"/>
    public class CollectionSignalItems : DomCollectionBase<SignalItem>
    {

        internal CollectionSignalItems(DomItem item) : base(item)
        {
        }

        internal CollectionSignalItems() : base()
        {
        }
    }
}
