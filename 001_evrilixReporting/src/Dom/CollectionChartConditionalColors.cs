namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="PropertyChartConditionalColor"/>.
	/// </summary>
	public class CollectionChartConditionalColors : DomCollectionBase<PropertyChartConditionalColor>
	{
		internal CollectionChartConditionalColors() : base() { }

		internal CollectionChartConditionalColors(DomItem item) : base(item) { }
	}
}
