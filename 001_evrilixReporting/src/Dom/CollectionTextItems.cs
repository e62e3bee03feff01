namespace evrilix.Reporting.Dom 
{
    /// <summary>Defines a collection of TextItem objects.
    /// </summary>
    /// <seealso cref="TextItem"/>
    public class CollectionTextItems : DomCollectionBase<TextItem>
    {
        internal CollectionTextItems() : base()
        {
        }

        internal CollectionTextItems(DomItem item) : base(item)
        {
        }
    }
}
