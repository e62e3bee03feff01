using System.CodeDom;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes the printable area of the paper.
	/// </summary>
	public class PropertyPrintableArea : DomItem
	{
		internal PropertyPrintableArea(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets the extent.
		/// </summary>
		/// <value>The extent.</value>
		public PropertyReadOnlySize Extent
		{
			get { return new PropertyReadOnlySize(GetObject("Extent", true)); }
		}

		/// <summary>
		/// Gets the Print Area Offset (the Print Media's Printable Area as measured from top left of the Physical Page)
		/// </summary>
		/// <value>The offset.</value>
		public PropertyReadOnlySize Offset
		{
			get { return new PropertyReadOnlySize(GetObject("Offset", true)); }
		}
	}
}
