namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="PropertyForegroundShapesItem"/>.
	/// </summary>
	public class CollectionForegroundShapesItems : DomCollectionBase<PropertyForegroundShapesItem>
	{
		internal CollectionForegroundShapesItems() : base() { }

		internal CollectionForegroundShapesItems(DomItem item) : base(item) { }
	}
}
