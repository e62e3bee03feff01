using System;
using System.CodeDom;
using System.ComponentModel;


namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Describes the data source of a project item.
	/// </summary>
	public class PropertySource : DomItem, IDomItemWithOutputFormatter
	{
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal PropertySource()
			: base()
		{
		}

		internal PropertySource(DomItem item) : base(item)
		{
		}
		
		/// <summary>
		/// Describes the type of source. Normally the type is detected automatically by the field contents of the corresponding database field record; apart from that, the type may also be forced instead.
		/// </summary>
		/// <value>The type of the source.</value>
		public LlDomSourceType SourceType
		{
			get { return (LlDomSourceType)Convert.ToInt32(GetProperty("SourceType", true)); }
			set { SetProperty("SourceType", Convert.ToInt32(value).ToString()); }
		}

		/// <summary>
		/// Type of the project data source's contents (Field, Expression or Calculation),see constants LL_SOURCECONTENTS_XXX. Defaults to Field
		/// </summary>
		/// <value>The type of the contents.</value>
		public LlDomSourceContentsType ContentsType
		{
			get { return (LlDomSourceContentsType)Convert.ToInt32(GetProperty("ContentsType", true)); }
			set { SetProperty("ContentsType", Convert.ToInt32(value).ToString()); }
		}

		/// <summary>
		/// A Formula describing how the source contents should be displayed. Normally the source contents describes the field name, but if there are no fields available, this element is useful
		/// </summary>
		/// <value>The display formula.</value>
		public string DisplayFormula
		{
			get { return GetProperty("DisplayFormula", true); }
			set { SetProperty("DisplayFormula", value); }
		}

		/// <summary>
		/// The field name assigned to this source
		/// </summary>
		/// <value>The field.</value>
		public string Field
		{
			get { return GetProperty("Field", true); }
			set { SetProperty("Field", value); }
		}

		/// <summary>
		/// Filter to which fields should be displayed (SourceType = DATABASE-QUERY only). For more info have a look at the documentation of SourceType or LlProjectSetDataSourceProperty() (opt_fieldselectfilter).
		/// </summary>
		/// <value>The filter.</value>
		public string Filter
		{
			get { return GetProperty("Filter", true); }
			set { SetProperty("Filter", value); }
		}
		
		/// <summary>
		/// Gets the source's manual item list for type "MANUALLIST" and contents "DESIGNBLOCK" as a SeperatedStringCollection object.
		/// </summary>
		/// <value>The manual items.</value>
		public SeparatedStringCollection ManualItems
		{
			get { return new SeparatedStringCollection(this, "ManualItems"); }
		}
	
		/// <summary>
		/// Create a copy of the source data source definition based on the value of another data source
		/// </summary>
		/// <param name="source">The source.</param>
		/// <param name="ignoreCollections">if set to <c>true</c> [ignore collections].</param>
		/// <param name="overwriteInternalId"></param>
		/// <param name="forceSaveInvalidFormula"></param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			// Handle ManualItems spezifisch:
			ManualItems.CopyFrom((source as PropertySource).ManualItems);

			base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
		}

		/// <summary>
		/// Gets or sets the output formatter.
		/// </summary>
		/// <value>The output formatter.</value>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get { return (Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true)))); }
			internal set { ReplaceObject("OutputFormatter", value); }
		}

		/// <summary>
		/// Get or set the ID of the sortorder of the source
		/// </summary>
		/// <value>The sort order id.</value>
		public string SortOrderId
		{
			get { return GetProperty("SortOrderID", true); }
			set { SetProperty("SortOrderID", value); }
		}

		/// <summary>
		/// Get the table id of source
		/// </summary>
		/// <value>The table id.</value>
		public string TableId
		{
			get { return GetProperty("TableID", true); }
			set { SetProperty("TableID", value); }
		}


		/// <summary>
		/// Gets the verification.
		/// </summary>
		/// <value>The verification.</value>
		public PropertyInputEditVerification Verification
		{
			get
			{
				try
				{
					return new PropertyInputEditVerification(GetObject("Verification", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

	}
}
