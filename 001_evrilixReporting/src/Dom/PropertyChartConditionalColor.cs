using System;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// DOM item containing configuration of a conditional color in a conditional color chart
	/// </summary>
	public class PropertyChartConditionalColor : DomItem
	{
		internal PropertyChartConditionalColor(DomItem item) : base(item)
		{
		}

		protected void Initialize(CollectionChartConditionalColors chartConditionalColorsCollection, int index)
		{
			DomItem item = chartConditionalColorsCollection.NewItem(index, string.Empty);

			domHandle = item.Handle;
			SetParentComponent(item.Parent);

			// must call after parent is set
			chartConditionalColorsCollection.Insert(index, this);
		}

		/// <summary>
		/// Creates a new conditional color entry
		/// </summary>
		/// <param name="chartConditionalColorsCollection">Conditional color list container object</param>
		/// <returns></returns>
		public PropertyChartConditionalColor(CollectionChartConditionalColors chartConditionalColorsCollection) : base(chartConditionalColorsCollection.DomItem, IntPtr.Zero)
		{
			Initialize(chartConditionalColorsCollection, chartConditionalColorsCollection.Count);
		}

		/// <summary>
		/// Creates a new conditional color entry
		/// </summary>
		/// <param name="chartConditionalColorsCollection">Conditional color list container object</param>
		/// <param name="index">Position inside the conditional color list</param>
		/// <returns></returns>
		public PropertyChartConditionalColor(CollectionChartConditionalColors chartConditionalColorsCollection, int index) : base(chartConditionalColorsCollection.DomItem, IntPtr.Zero)
		{
			Initialize(chartConditionalColorsCollection, index);
		}

		/// <summary>
		/// Contains the color setting for the conditional color
		/// </summary>
		/// <value>The color.</value>
		public string Color
		{
			get { return GetProperty("Color", true); }
			set { SetProperty("Color", value); }
		}
		/// <summary>
		/// Contains the formula of the conditional color
		/// </summary>
		/// <value>The formula.</value>
		public string Formula
		{
			get { return GetProperty("Formula", true); }
			set { SetProperty("Formula", value); }
		}
	}
}
