using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Filename, Condition, etc. names in DomItem
	/// </summary>
	public class PropertyShapeDefinitionData : PropertyShapeItemBase
	{
		internal PropertyShapeDefinitionData(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Gets or sets a formula how to center.
		/// </summary>
		/// <value>The shape center.</value>
		public string Centered
		{
			get { return GetProperty("Centered", true); }
			set { SetProperty("Centered", value); }
		}

		/// <summary>
		/// Gets the boundary selection.
		/// </summary>
		/// <value>The boundary selection.</value>
		public PropertyShapeBoundarySelection BoundarySelection
		{
			get
			{
				return new PropertyShapeBoundarySelection(GetObject("BoundarySelection", true));
			}
		}
	}
}
