namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="IconRangeItem"/>.
	/// </summary>
	public class CollectionIconRangeItems : DomCollectionBase<IconRangeItem>
	{
		internal CollectionIconRangeItems() : base() { }

		internal CollectionIconRangeItems(DomItem item) : base(item) { }
	}
}
