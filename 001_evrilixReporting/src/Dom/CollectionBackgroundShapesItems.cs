namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="PropertyBackgroundShapesItem"/>.
	/// </summary>
	public class CollectionBackgroundShapesItems : DomCollectionBase<PropertyBackgroundShapesItem>
	{
		internal CollectionBackgroundShapesItems() : base() { }
		internal CollectionBackgroundShapesItems(DomItem item) : base(item) { }
	}
}
