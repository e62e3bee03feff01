/*
 * Builds the drill-down links of a DOM node, wrapping each child as a plain drill-down link or as
 * one for a parameterized subreport according to its DrillDownType, where "0" selects the plain
 * link. InitializeList, the indexer and CopyFrom all rely on that same test.
 */
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="DrillDownLinkBase"/>.
	/// </summary>
	public class CollectionDrillDownLinks : DomCollectionBase<DrillDownLinkBase>
	{
		internal CollectionDrillDownLinks() : base() { }

		internal CollectionDrillDownLinks(DomItem item) : base(item) { }

		internal override void InitializeList()
		{
			Clear();
			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					// A temporary base wrapper is created only to read DrillDownType before the
					// real wrapper class is chosen.
					DrillDownLinkBase dirLink = new DrillDownLinkBase(DomItem.GhostModeCollectionMap[i]);
					if (dirLink.DrillDownType == "0")
						Insert(i, new DrillDownLink(DomItem.GhostModeCollectionMap[i]));
					else
						Insert(i, new DrillDownLinkForParameterizedSubreport(DomItem.GhostModeCollectionMap[i]));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					DrillDownLinkBase dirLink = new DrillDownLinkBase(DomItem[i]);
					if (dirLink.DrillDownType == "0")
						Insert(i, new DrillDownLink(DomItem[i]));
					else
						Insert(i, new DrillDownLinkForParameterizedSubreport(DomItem[i]));
				}
			}
		}

		/// <summary>
		/// Returns <see cref="DrillDownLink"/> or <see cref="DrillDownLinkForParameterizedSubreport"/> according specified type.
		/// </summary>
		/// <param name="index">The index of element in <see cref="CollectionDrillDownLinks"/>.</param>
		public new DrillDownLinkBase this[int index]
		{
			get
			{
				// The cast checks the stored element against the class that its DrillDownType
				// calls for.
				if (Items[index].DrillDownType == "0")
					return (DrillDownLink)Items[index];
				else
					return (DrillDownLinkForParameterizedSubreport)Items[index];
			}
		}

		/// <summary>
		/// Creates and adds a new <see cref="DrillDownLink"/>.
		/// </summary>
		public DrillDownLink AddNewDrillDownLink()
		{
			return new DrillDownLink(this);
		}

		/// <summary>
		/// Creates and adds a new <see cref="DrillDownLinkForParameterizedSubreport"/>.
		/// </summary>
		public DrillDownLinkForParameterizedSubreport AddNewDrillDownLinkForParameterizedSubreport()
		{
			return new DrillDownLinkForParameterizedSubreport(this);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<DrillDownLinkBase> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			if (Count != 0)
				Clear();

			// Each raw child is created with the source's object type and its DrilldownType copied
			// first, so that InitializeList picks the right wrapper class; only then are the full
			// properties copied at matching indices.
			for (int i = 0; i < source.Count; i++)
			{
				DomItem item = source.GetItem(i);
				NewItem(i, item.InternalObjectType).SetProperty("DrilldownType", item.GetProperty("DrilldownType", true));
			}
			// Rebuilds the wrappers from the new children, replacing any left from before.
			InitializeList();
			for (int i = 0; i < source.Count; i++)
			{
				this.GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
			}
		}
	}
}
