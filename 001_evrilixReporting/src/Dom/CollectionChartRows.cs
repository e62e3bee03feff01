namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="ChartRow"/>.
	/// </summary>
	public class CollectionChartRows : DomCollectionBase<ChartRow>
	{
		internal CollectionChartRows() : base() { }

		internal CollectionChartRows(DomItem item) : base(item) { }

		/// <summary>
		/// Creates and adds a <see cref="ChartRow"/>.
		/// </summary>
		public ChartRow AddNewChartRow() { return new ChartRow(this); }
	}
}
