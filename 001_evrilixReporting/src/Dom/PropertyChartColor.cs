using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Color property in DomItem
	/// </summary>
	public class PropertyChartColor : DomItem
	{
		internal PropertyChartColor()
		{
		}
		internal PropertyChartColor(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the color.
		/// </summary>
		/// <value>The color.</value>
		public string Color
		{
			get { return GetProperty("Contents", true); }
			set { SetProperty("Contents", value); }
		}
	}
}
