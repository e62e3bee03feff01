namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Common properties for a report section.
	/// </summary>
	public class PropertyReportSection : DomItem
	{
		internal PropertyReportSection(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the name of the project file containing report section definition.
		/// </summary>
		/// <value>The name of the file.</value>
		public string FileName
		{
			get { return GetProperty("FileName", true); }
			set { SetProperty("FileName", value); }
		}

		/// <summary>
		/// A formula expression, which must give "1" or "True" if the section is to be printed.
		/// </summary>
		/// <value>The condition.</value>
		public string Condition
		{
			get { return GetProperty("Condition", true); }
			set { SetProperty("Condition", value); }
		}
	}
}
