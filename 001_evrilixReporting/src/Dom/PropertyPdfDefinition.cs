using System.CodeDom;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the PDF source in DomItem
	/// </summary>
	public class PropertyPdfDefinition : DomItem
	{
		internal PropertyPdfDefinition()
		{
		}

		internal PropertyPdfDefinition(DomItem item) : base(item)
		{
		}
		public PropertyPdfSource Source
		{
			get
			{
				return new PropertyPdfSource(GetObject("Source", true));
			}
		}
	}
}
