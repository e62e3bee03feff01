/*
 * Wraps the child items of a crosstab DOM node as typed group-label or sum-label cells, choosing
 * the wrapper class from the cell type fixed at construction. InitializeList rebuilds the list
 * from the node's children, the enumerator casts each element back to the matching label class,
 * and GenerateCode emits declarations that read each cell by index and then recurse into it. The
 * two subclasses at the end only pin the cell type.
 */
using System.Collections.Generic;
using System.Collections;
using System.CodeDom;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="CrosstabCellBase"/>.
	/// <para>
	/// If there are multiple group labels or sum labels, the level from <see cref="CellLevel" /> determines the order.
	/// </para>
	/// </summary>
	public class CollectionCrosstabCellBases : DomCollectionBase<CrosstabCellBase>
	{
		/// <summary>
		/// Selects the label class for both InitializeList and the enumerator; the parameterless
		/// constructor leaves it at the enum's zero value.
		/// </summary>
		private EnumCrosstabCellType cellType = 0;

		internal CollectionCrosstabCellBases() : base() { }

		internal CollectionCrosstabCellBases(DomItem item, EnumCrosstabCellType type) : base(item)
		{
			cellType = type;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<CrosstabCellBase> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			// Copies item by item at matching indices; the target list is neither cleared nor
			// extended here, so it is expected to already hold an item for each source index.
			for (int i = 0; i < source.Count; i++)
			{
				this.GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
			}
		}

		internal override void GenerateCode(CodeMemberMethod method, string prefix, ref System.Collections.Hashtable objectNames)
		{
			// Goes through the wrapping enumerator, but its non-generic Current yields the raw
			// element, hence the cast to DomItem.
			IEnumerator iter = this.GetEnumerator();
			int i = 0;

			while (iter.MoveNext())
			{
				DomItem obj = (DomItem)iter.Current;
				string objName = ListLabelCodeDomHelper.GetObjectName(obj, ref objectNames, true);

				CodeVariableDeclarationStatement declaration = new CodeVariableDeclarationStatement(new CodeTypeReference(obj.GetType()), objName);

				method.Statements.Add(declaration);

				// Emits an assignment of the form name = (Type)prefix[i], where i counts items in
				// enumeration order, so the generated index matches the element's position.
				CodeExpression[] indices = { new CodeSnippetExpression(i.ToString()) };
				CodeIndexerExpression idx = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), indices);
				CodeCastExpression cast = new CodeCastExpression(obj.GetType(), idx);
				CodeSnippetExpression variable = new CodeSnippetExpression(declaration.Name);

				ListLabelCodeDomHelper.WriteValue(method, variable, cast);

				i++;

				// Recurses with the new variable name so the item's own settings are emitted
				// against that variable.
				if (obj != null)
					obj.GenerateCode(method, objName, objectNames);
			}
		}

		internal override void InitializeList()
		{
			// Cell types other than group and sum labels leave the current list untouched, without
			// even clearing it.
			if (cellType == EnumCrosstabCellType.Other)
				return;

			Clear();

			// In ghost mode the children come from GhostModeCollectionMap instead of the live
			// node; either way a node with three children yields three wrappers at indices 0 to 2.
			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					switch (cellType)
					{
						case EnumCrosstabCellType.GroupLabel: Insert(i, new CrosstabCellGroupLabel(DomItem.GhostModeCollectionMap[i])); break;
						case EnumCrosstabCellType.SumLabel: Insert(i, new CrosstabCellSumLabel(DomItem.GhostModeCollectionMap[i])); break;
					}
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					switch (cellType)
					{
						case EnumCrosstabCellType.GroupLabel: Insert(i, new CrosstabCellGroupLabel(DomItem[i])); break;
						case EnumCrosstabCellType.SumLabel: Insert(i, new CrosstabCellSumLabel(DomItem[i])); break;
					}
				}
			}
		}

		/// <summary>
		/// Returns an enumerator that can iterate through the <see cref="CollectionCrosstabCellBases"/>.
		/// </summary>
		public CrosstabCellBaseEnumerator GetEnumerator()
		{
			return new CrosstabCellBaseEnumerator(this, this.cellType);
		}

		/// <summary>
		/// Enumerates the elements of a <see cref="CollectionCrosstabCellBases"/>.
		/// </summary>
		public class CrosstabCellBaseEnumerator : IEnumerator
		{
			System.Collections.IEnumerator baseEnumerator;
			System.Collections.IEnumerable temp;

			EnumCrosstabCellType cellType;

			internal CrosstabCellBaseEnumerator(CollectionCrosstabCellBases mappings, EnumCrosstabCellType cellType)
			{
				temp = mappings;
				// Going through IEnumerable reaches the base collection's enumeration rather than
				// the public GetEnumerator declared in this class, which would otherwise construct
				// another enumerator of this type.
				baseEnumerator = temp.GetEnumerator();
				this.cellType = cellType;
			}

			public CrosstabCellBase Current {
				get {
					// The cast checks each element against the class its cell type calls for; for
					// any other cell type null is returned even though an element exists.
					switch (cellType)
					{
						case EnumCrosstabCellType.GroupLabel: return (CrosstabCellGroupLabel)baseEnumerator.Current;
						case EnumCrosstabCellType.SumLabel: return (CrosstabCellSumLabel)baseEnumerator.Current;
					}
					return null;
				}
			}

			object IEnumerator.Current {
				get {
					return baseEnumerator.Current;
				}
			}

			/// <summary>
			/// The typed and interface members both forward to the same wrapped enumerator, so they
			/// share a single position.
			/// </summary>
			public bool MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			bool IEnumerator.MoveNext()
			{
				return baseEnumerator.MoveNext();
			}

			public void Reset()
			{
				baseEnumerator.Reset();
			}

			void IEnumerator.Reset()
			{
				baseEnumerator.Reset();
			}
		}
	}

	/// <summary>
	/// Contains all elements of type <see cref="CrosstabCellGroupLabel"/>.
	/// </summary>
	public class CollectionCrosstabCellGroupLabels : CollectionCrosstabCellBases
	{
		internal CollectionCrosstabCellGroupLabels(DomItem item) : base(item, EnumCrosstabCellType.GroupLabel) { }
	}

	/// <summary>
	/// Contains all elements of type <see cref="CrosstabCellSumLabel"/>.
	/// </summary>
	public class CollectionCrosstabCellSumLabels : CollectionCrosstabCellBases
	{
		internal CollectionCrosstabCellSumLabels(DomItem item) : base(item, EnumCrosstabCellType.SumLabel) { }
	}
}
