using System.CodeDom;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes the paper size and orientation on which the List &amp; Label project will be printed.
	/// </summary>
	public class PropertyPaper : DomItem
	{
			internal PropertyPaper(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the format.
		/// </summary>
		/// <value>The format.</value>
		public string Format
		{
			get { return GetProperty("Format", true); }
			set { SetProperty("Format", value); }
		}

		/// <summary>
		/// Gets or sets the orientation.
		/// </summary>
		/// <value>The orientation.</value>
		public string Orientation
		{
			get { return GetProperty("Orientation", true); }
			set { SetProperty("Orientation", value); }
		}

		/// <summary>
		/// Gets the extent.
		/// </summary>
		/// <value>The extent.</value>
		public PropertySize Extent
		{
			get { return new PropertySize(GetObject("Extent", true)); }
		}

		/// <summary>
		/// Gets the printable area.
		/// </summary>
		/// <value>The printable area.</value>
		public PropertyPrintableArea PrintableArea
		{
			get { return new PropertyPrintableArea(GetObject("PrintableArea", true)); }
		}
	}
}
