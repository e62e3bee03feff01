namespace evrilix.Reporting.Dom 
{
    /// <summary>Defines a collection of RulerGuide objects.
    /// </summary>
    /// <seealso cref="RulerGuide"/>
    public class CollectionRulerGuides : DomCollectionBase<RulerGuide>
    {

        internal CollectionRulerGuides(DomItem item) : base(item)
        {
        }

        internal CollectionRulerGuides() : base()
        {
        }
    }
}
