using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="ReportParameter"/>.
	/// </summary>
	public class CollectionReportParameters : DomCollectionBase<ReportParameter>
	{
		internal CollectionReportParameters(DomItem item) : base(item) { }

		internal CollectionReportParameters() : base() { }

		/// <summary>
		/// Creates and adds a <see cref="ReportParameter"/>.
		/// </summary>
		public ReportParameter AddNew()
		{
			return new ReportParameter(this);
		}
	}

	/// <summary>
	/// Contains all elements of type <see cref="ReportParameter"/> that have been read from a template.
	/// </summary>

	public class CollectionReportParametersFromTemplates : CollectionReportParameters
	{
		internal CollectionReportParametersFromTemplates() : base() { }

		internal CollectionReportParametersFromTemplates(DomItem item) : base(item) { }
	}
}
