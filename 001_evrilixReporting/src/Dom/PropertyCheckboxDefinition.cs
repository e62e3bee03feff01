namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes how a checkbox field shall be formatted.
	/// </summary>
	public class PropertyCheckboxDefinition : DomItem
	{
		public PropertyCheckboxDefinition(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Contains the relative position of the checkbox within the dataset area.
		/// </summary>
		/// <value>The alignment.</value>
		public string Alignment
		{
			get { return GetProperty("Alignment", true); }
			set { SetProperty("Alignment", value); }
		}

		/// <summary>
		/// Gets or sets the contents.
		/// </summary>
		/// <value>The contents.</value>
		public string Contents
		{
			get { return GetProperty("Contents", true); }
			set { SetProperty("Contents", value); }
		}

		/// <summary>
		/// Gets or sets the size.
		/// </summary>
		/// <value>The size.</value>
		public string Size
		{
			get { return GetProperty("Size", true); }
			set { SetProperty("Size", value); }
		}

		/// <summary>
		/// Gets the design.
		/// </summary>
		/// <value>The design.</value>
		public PropertyCheckboxDesign Design
		{
			get { return new PropertyCheckboxDesign(GetObject("Design", true)); }
		}
	}
}
