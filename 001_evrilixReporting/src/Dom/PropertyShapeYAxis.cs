using System;
using System.Collections.Generic;
using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains the y-axis of a shape list diagram
	/// </summary>
	public class PropertyShapeYAxis : DomItem
	{
		internal PropertyShapeYAxis()
		{
		}
		internal PropertyShapeYAxis(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Initializes the specified collection property shape axis.
		/// </summary>
		/// <param name="collectionPropertyShapeAxis">The collection property shape axis.</param>
		/// <param name="index">The index.</param>
		protected void Initialize(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index)
		{
			DomItem item = collectionPropertyShapeAxis[index];

			domHandle = item.Handle;
			SetParentComponent(item.Parent);

			// must call after parent is set
			collectionPropertyShapeAxis.Insert(index, this);
		}

		public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis) : base(collectionPropertyShapeAxis.DomItem, IntPtr.Zero)
		{
			Initialize(collectionPropertyShapeAxis, collectionPropertyShapeAxis.Count - 1);
		}

		public PropertyShapeYAxis(CollectionPropertyShapeAxis collectionPropertyShapeAxis, int index) : base(collectionPropertyShapeAxis.DomItem, IntPtr.Zero)
		{
			Initialize(collectionPropertyShapeAxis, index);
		}

		/// <summary>
		/// Gets the coordinate label on object.
		/// </summary>
		/// <value>The coordinate label on object.</value>
		public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
		{
			get { return new PropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject", true)); }
		}

		/// <summary>
		/// The value of points at which this axis will be placed. You can pass either one of the predefined constants, or use a number or even a formula with List &amp; Label.
		/// </summary>
		/// <value>The value.</value>
		public string Value
		{
			get { return GetProperty("Value", true); }
			set { SetProperty("Value", value); }
		}
	}
}
