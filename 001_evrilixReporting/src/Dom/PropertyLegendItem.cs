using System;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Color, Text, etc. names in DomItem
	/// </summary>
	public class PropertyLegendItem : DomItem
	{
		internal PropertyLegendItem(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Initializes the specified collection manual legend.
		/// </summary>
		/// <param name="collectionManualLegend">The collection manual legend.</param>
		/// <param name="index">The index.</param>
		protected void Initialize(CollectionManualLegend collectionManualLegend, int index)
		{
			DomItem item = collectionManualLegend.NewItem(index, "");

			domHandle = item.Handle;
			SetParentComponent(item.Parent);

			// must call after parent is set
			collectionManualLegend.Insert(index, this);
		}

		public PropertyLegendItem(CollectionManualLegend collectionManualLegend) : base(collectionManualLegend.DomItem, IntPtr.Zero)
		{
			Initialize(collectionManualLegend, collectionManualLegend.Count);
		}

		public PropertyLegendItem(CollectionManualLegend collectionManualLegend, int index) : base(collectionManualLegend.DomItem, IntPtr.Zero)
		{
			Initialize(collectionManualLegend, index);
		}

		/// <summary>
		/// Gets or sets the color.
		/// </summary>
		/// <value>The color.</value>
		public string Color
		{
			get { return GetProperty("Color", true); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Gets or sets the formula.
		/// </summary>
		/// <value>The formula.</value>
		public string Formula
		{
			get { return GetProperty("Formula", true); }
			set { SetProperty("Formula", value); }
		}

		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		/// <value>The text.</value>
		public string Text
		{
			get { return GetProperty("Text", true); }
			set { SetProperty("Text", value); }
		}
	}
}
