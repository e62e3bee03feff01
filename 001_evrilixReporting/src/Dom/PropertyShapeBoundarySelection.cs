using System;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains the boundary property of a shape
	/// </summary>
	public class PropertyShapeBoundarySelection : DomItem
	{
		internal PropertyShapeBoundarySelection(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is formula.
		/// </summary>
		/// <value><c>true</c> if this instance is formula; otherwise, <c>false</c>.</value>
		public bool IsFormula
		{
			get { return (GetProperty("IsFormula", true) == "True" ? true : false); }
			set { SetProperty("IsFormula", (value == true ? "True" : "False")); }
		}

		public string Formula
		{
			get { return GetProperty("Formula", true); }
			set { SetProperty("Formula", value); }
		}

		/// <summary>
		/// Gets the rectangle.
		/// </summary>
		/// <value>The rectangle.</value>
		public PropertyRectBase Rect
		{
			get
			{
				return new PropertyRectBase(GetObject("Rect", true));
			}
		}
	}

	/// <summary>
	/// Contains rectangle coordinates
	/// </summary>
	public class PropertyRectBase : DomItem
	{
		internal PropertyRectBase(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the Bottom coordinate of the rectangle
		/// </summary>
		/// <value>The Bottom.</value>
		public double Bottom
		{
            get { return Convert.ToDouble(GetProperty("Bottom", true), System.Globalization.CultureInfo.InvariantCulture); }
			set { SetProperty("Bottom", value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }
		}

		/// <summary>
		/// Gets or sets the Left coordinate of the rectangle
		/// </summary>
		/// <value>The Left.</value>
		public double Left
		{
            get { return Convert.ToDouble(GetProperty("Left", true), System.Globalization.CultureInfo.InvariantCulture); }
			set { SetProperty("Left", value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }
		}

		/// <summary>
		/// Gets or sets the Right coordinate of the rectangle
		/// </summary>
		/// <value>The Right.</value>
		public double Right
		{
            get { return Convert.ToDouble(GetProperty("Right", true), System.Globalization.CultureInfo.InvariantCulture); }
			set { SetProperty("Right", value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }
		}

		/// <summary>
		/// Gets or sets the Top coordinate of the rectangle
		/// </summary>
		/// <value>The Top.</value>
		public double Top
		{
            get { return Convert.ToDouble(GetProperty("Top", true), System.Globalization.CultureInfo.InvariantCulture); }
			set { SetProperty("Top", value.ToString(System.Globalization.CultureInfo.InvariantCulture)); }
		}
	}
}
