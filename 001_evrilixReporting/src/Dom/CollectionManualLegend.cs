namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="PropertyLegendItem"/>.
	/// </summary>
	public class CollectionManualLegend : DomCollectionBase<PropertyLegendItem>
	{
		internal CollectionManualLegend() : base() { }

		internal CollectionManualLegend(DomItem item) : base(item) { }
	}
}
