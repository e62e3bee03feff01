using System.Collections.Generic;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains the chart properties fot the x-axis
	/// </summary>
	public class PropertyShapeXAxis : DomItem
	{
		internal PropertyShapeXAxis()
		{
		}
		internal PropertyShapeXAxis(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Contains the parameters of the label in a diagram. Most properties are identical to DIAGRAM::Axis::Label::##, so use the translate macros provided by List &amp; Label.
		/// </summary>
		/// <value>The coordinate label.</value>
		public PropertyChartLabelCoordinate CoordinateLabel
		{
			get { return new PropertyChartLabelCoordinate(GetObject("CoordinateLabel", true)); }
		}

		/// <summary>
		/// The legend contains a symbol and text as a key to the chart. These symbols must be placed somewhere, and this is done with this method
		/// </summary>
		/// <value>The coordinate label placement.</value>
		public CoordinateLabelPlacement CoordinateLabelPlacement
		{
			get { return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement", true)); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether [shape attribute filter].
		/// </summary>
		/// <value><c>true</c> if [shape attribute filter]; otherwise, <c>false</c>.</value>
		public bool Filter
		{
			get { return (GetProperty("Filter", true) == "True" ? true : false); }
			set { SetProperty("Filter", (value == true ? "True" : "False")); }
		}

		/// <summary>
		/// Contains the format settings for this axis. Most properties are identical with DIAGRAM::Axis::##, so use the translate macros provided by List &amp; Label.
		/// </summary>
		/// <value>The label.</value>
		public PropertyChartLabel Label
		{
			get { return new PropertyChartLabel(GetObject("Label", true)); }
		}

		/// <summary>
		/// Gets or sets the shape attribute.
		/// </summary>
		/// <value>The shape attribute.</value>
		public string ShapeAttribute
		{
			get { return GetProperty("ShapeAttribute", true); }
			set { SetProperty("ShapeAttribute", value); }
		}

		/// <summary>
		/// The value of points at which this axis will be placed. You can pass either one of the predefined constants, or use a number or even a formula with List &amp; Label.
		/// </summary>
		/// <value>The value.</value>
		public string Value
		{
			get { return GetProperty("Value", true); }
			set { SetProperty("Value", value); }
		}
	}

}
