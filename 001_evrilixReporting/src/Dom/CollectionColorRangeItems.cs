namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="ColorRangeItem"/>.
	/// </summary>
	public class CollectionColorRangeItems : DomCollectionBase<ColorRangeItem>
	{
		internal CollectionColorRangeItems() : base() { }

		internal CollectionColorRangeItems(DomItem item) : base(item) { }
	}
}
