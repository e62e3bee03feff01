namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// A rectangular fill area.
	/// </summary>
	public class PropertyShapeBackground : DomItem
	{
		internal PropertyShapeBackground(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets a value indicating whether the area is visible.
		/// </summary>
		/// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
		public string Visible
		{
			get { return GetProperty("Visible", true); }
			set { SetProperty("Visible", value); }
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
	}
}
