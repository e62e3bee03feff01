using System.ComponentModel;
using System.CodeDom;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes the physical layout of the pages. For printing multiple labels on a page.
	/// This is useful when printing small labels with the same content on a page which had many labels.
	/// The corresponding object is the List &amp; Label's "label area"
	/// </summary>
	public class PropertyLayout : DomItem
	{
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public PropertyLayout()
		{
		}

		internal PropertyLayout(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the print order.
		/// </summary>
		/// <value>The print order.</value>
		public string PrintOrder
		{
			get { return GetProperty("PrintOrder", true); }
			set { SetProperty("PrintOrder", value); }
		}

		/// <summary>
		/// Gets or sets the column count.
		/// </summary>
		/// <value>The column count.</value>
		public string XCount
		{
			get { return GetProperty("XCount", true); }
			set { SetProperty("XCount", value); }
		}

		/// <summary>
		/// Gets or sets the printable distance between columns.
		/// </summary>
		/// <value>The X distance.</value>
		public string XDistance
		{
			get { return GetProperty("XDistance", true); }
			set { SetProperty("XDistance", value); }
		}

		/// <summary>
		/// Gets or sets the horizontal offset (left margin).
		/// </summary>
		/// <value>The X offset.</value>
		public string XOffset
		{
			get { return GetProperty("XOffset", true); }
			set { SetProperty("XOffset", value); }
		}

		/// <summary>
		/// Gets or sets the width of a column.
		/// </summary>
		/// <value>The size of the X.</value>
		public string XSize
		{
			get { return GetProperty("XSize", true); }
			set { SetProperty("XSize", value); }
		}

		/// <summary>
		/// Gets or sets the row count.
		/// </summary>
		/// <value>The Y count.</value>
		public string YCount
		{
			get { return GetProperty("YCount", true); }
			set { SetProperty("YCount", value); }
		}

		/// <summary>
		/// Gets or sets the printable distance between rows.
		/// </summary>
		/// <value>The Y distance.</value>
		public string YDistance
		{
			get { return GetProperty("YDistance", true); }
			set { SetProperty("YDistance", value); }
		}

		/// <summary>
		/// Gets or sets the vertical offset (top margin).
		/// </summary>
		/// <value>The Y offset.</value>
		public string YOffset
		{
			get { return GetProperty("YOffset", true); }
			set { SetProperty("YOffset", value); }
		}

		/// <summary>
		/// Gets or sets the height of a row.
		/// </summary>
		/// <value>The size of the Y.</value>
		public string YSize
		{
			get { return GetProperty("YSize", true); }
			set { SetProperty("YSize", value); }
		}
	}
}
