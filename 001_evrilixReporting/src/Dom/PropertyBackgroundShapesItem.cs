using System;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Items Property of ShapeDefinition Object. Also exposes the associated methods for this Systemvariable.
	/// </summary>
	public class PropertyBackgroundShapesItem : PropertyShapeItemBase
	{
		internal PropertyBackgroundShapesItem()
		{
		}
		internal PropertyBackgroundShapesItem(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Initializes the specified collection background shapes items.
		/// </summary>
		/// <param name="collectionBackgroundShapesItems">The collection background shapes items.</param>
		/// <param name="index">The index.</param>
		protected void Initialize(CollectionBackgroundShapesItems collectionBackgroundShapesItems, int index)
		{
			DomItem item = collectionBackgroundShapesItems.NewItem(index, "");

			domHandle = item.Handle;
			SetParentComponent(item.Parent);

			// must call after parent is set
			collectionBackgroundShapesItems.Insert(index, this);
		}

		public PropertyBackgroundShapesItem(CollectionBackgroundShapesItems collectionBackgroundShapesItems) : base(collectionBackgroundShapesItems.DomItem, IntPtr.Zero)
		{
			Initialize(collectionBackgroundShapesItems, collectionBackgroundShapesItems.Count);
		}

		public PropertyBackgroundShapesItem(CollectionBackgroundShapesItems collectionBackgroundShapesItems, int index) : base(collectionBackgroundShapesItems.DomItem, IntPtr.Zero)
		{
			Initialize(collectionBackgroundShapesItems, index);
		}

		/// <summary>
		/// Gets or sets the offset.
		/// </summary>
		/// <value>The offset.</value>
		public string Offset
		{
			get { return GetProperty("Offset", true); }
			set { SetProperty("Offset", value); }
		}
	}
}
