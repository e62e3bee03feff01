/*
 * Holds the Y-axis shapes of a DOM node, whose existing axes are kept: Clear does nothing and
 * CopyFrom only adds missing items before copying at matching indices.
 */
using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="PropertyShapeYAxis"/>.
	/// </summary>
	public class CollectionPropertyShapeAxis : DomCollectionBase<PropertyShapeYAxis>
	{
		internal CollectionPropertyShapeAxis() : base() { }

		internal CollectionPropertyShapeAxis(DomItem item) : base(item) { }

		public void Clear()
		{
			/*
			Not implemented for sub element (primary / secondary axis are always available)
			*/
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<PropertyShapeYAxis> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			// Grows but never shrinks: with two axes here and three in the source, one new item is
			// made at index 2, and copying then fills indices 0 to 2.
			if (source.Count > this.Count)
			{
				for (int i = this.Count; i < source.Count; i++)
				{
					NewItem(i, source.GetItem(i).InternalObjectType);
				}
			}
			InitializeList();
			for (int i = 0; i < source.Count; i++)
			{
				this.GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
			}
		}
	}
}
