using System;
using System.CodeDom;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the report sections (table of contents, index, reverse side) in DomItem
	/// </summary>
	public class PropertyReportSections : DomItem
	{
		internal PropertyReportSections(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// This file will be used to print the "table of contents" (TOC) section of a report
		/// </summary>
		/// <value>The table of contents.</value>
		public PropertyReportSection TableOfContents
		{
			get
			{
				try
				{
					return new PropertyReportSection(GetObject("TableOfContents", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// This file will be used to print the "index" section of a report
		/// </summary>
		/// <value>The index.</value>
		public PropertyReportSection Index
		{
			get
			{
				try
				{
					return new PropertyReportSection(GetObject("Index", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Returns the property object containing the properties of the report section for reverse pages.
		/// </summary>
		/// <value>The reverse side.</value>
		public PropertyReportSectionReverseSide ReverseSide
		{
			get
			{
				try
				{
					return new PropertyReportSectionReverseSide(GetObject("ReverseSide", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
	}
}
