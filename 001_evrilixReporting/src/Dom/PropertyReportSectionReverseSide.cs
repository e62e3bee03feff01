using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Properties (additionally to PropertyReportSection) for the section printed on the reverse side of a page.
	/// </summary>
	public class PropertyReportSectionReverseSide : PropertyReportSection
	{
		internal PropertyReportSectionReverseSide(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets the duplex reverse side mode.
		/// </summary>
		/// <value>The duplex reverse side mode.</value>
		public string DuplexReverseSideMode
		{
			get { return GetProperty("DuplexReverseSideMode", true); }
			set { SetProperty("DuplexReverseSideMode", value); }
		}

		/// <summary>
		/// Gets or sets an additional condition to decide whether the reverse side might be printed as well. (only matters if PageReverseMode is LL_PAGEREVERSEMODE_SHOW_EMPTY{1} or LL_PAGEREVERSEMODE_SHOW_EVERY{3}.
		/// </summary>
		/// <value>The issue condition.</value>
		public string IssueCondition
		{
			get { return GetProperty("IssueCondition", true); }
			set { SetProperty("IssueCondition", value); }
		}

		/// <summary>
		/// Gets or sets the simplex reverse side mode.
		/// </summary>
		/// <value>The simplex reverse side mode.</value>
		public string SimplexReverseSideMode
		{
			get { return GetProperty("SimplexReverseSideMode", true); }
			set { SetProperty("SimplexReverseSideMode", value); }
		}
	}
}
