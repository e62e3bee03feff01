using System;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Items Property of ShapeDefinition Object. Also exposes the associated methods for this Systemvariable.
	/// </summary>
	public class PropertyForegroundShapesItem : PropertyShapeItemBase
	{
		internal PropertyForegroundShapesItem()
		{
		}
		internal PropertyForegroundShapesItem(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Initializes the specified collection foreground shapes items.
		/// </summary>
		/// <param name="collectionForegroundShapesItems">The collection foreground shapes items.</param>
		/// <param name="index">The index.</param>
		protected void Initialize(CollectionForegroundShapesItems collectionForegroundShapesItems, int index)
		{
			DomItem item = collectionForegroundShapesItems.NewItem(index, "");

			domHandle = item.Handle;
			SetParentComponent(item.Parent);

			// must call after parent is set
			collectionForegroundShapesItems.Insert(index, this);
		}

		public PropertyForegroundShapesItem(CollectionForegroundShapesItems collectionForegroundShapesItems) : base(collectionForegroundShapesItems.DomItem, IntPtr.Zero)
		{
			Initialize(collectionForegroundShapesItems, collectionForegroundShapesItems.Count);
		}

		public PropertyForegroundShapesItem(CollectionForegroundShapesItems collectionForegroundShapesItems, int index) : base(collectionForegroundShapesItems.DomItem, IntPtr.Zero)
		{
			Initialize(collectionForegroundShapesItems, index);
		}

		/// <summary>
		/// Gets or sets a value indicating whether [restrict to data region].
		/// </summary>
		/// <value><c>true</c> if [resctrict to data region]; otherwise, <c>false</c>.</value>
		public bool RestrictToDataRegion
		{
			get { return (GetProperty("RestrictToDataRegion", true) == "True" ? true : false); }
			set { SetProperty("RestrictToDataRegion", (value == true ? "True" : "False")); }
		}
	}
}
