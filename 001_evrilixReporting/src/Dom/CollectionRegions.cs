using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="Region"/>.
	/// </summary>
	public class CollectionRegions : DomCollectionBase<Region>
	{
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal CollectionRegions() : base() { }

		internal CollectionRegions(DomItem item) : base(item) { }

		public void Clear()
		{
			Region[] backupItems = new Region[Items.Count];
			Items.CopyTo(backupItems, 0);

			for (int i = 0, last = Items.Count - 1; i < last; i++)
			{
				Remove(backupItems[i]);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<Region> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			if (Count > 1) //If there's more than 1, at least one is not the auto-created page region (which can't be deleted)
				Clear();

			//Initialize list
			for (int i = 0; i < source.Count - 1; i++)
			{
				NewItem(i, source.GetItem(i).InternalObjectType);
			}

			//Refill list only for different element values
			if (source.Count != 1)
				InitializeList();

			for (int i = 0; i < source.Count; i++)
			{
				this.GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
			}
		}

		internal override void GenerateCode(CodeMemberMethod method, String prefix, ref System.Collections.Hashtable objectNames)
		{
			String itemName = "";

			if (Count > 1)
			{
				CodeExpression codeExpressionClear = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), "Clear()");

				method.Statements.Add(codeExpressionClear);
			}

			IEnumerator iter = GetEnumerator();

			while (iter.MoveNext())
			{
				Region item = (Region)iter.Current;

				itemName = ListLabelCodeDomHelper.GetObjectName(item, ref objectNames, true);

				CodeExpressionCollection codeExpressions = null;

				CodeVariableDeclarationStatement varCodeDecl = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), itemName, prefix, codeExpressions);

				if (varCodeDecl != null)
				{
					method.Statements.Add(varCodeDecl);
				}

				if (item != null)
					item.GenerateCode(method, itemName, objectNames);
			}

		}

		/// <summary>
		/// Creates and adds a <see cref="Region"/>.
		/// </summary>
		public Region AddNew() { return new Region(this); }

		/// <summary>
		/// Returns a region by specified name.
		/// </summary>
		/// <param name="regionName">The name of the region.</param>
		protected Region GetRegion(string regionName)
		{
			foreach (Region item in this)
			{
				if (item.Name == regionName)
					return item;
			}
			return null;
		}

		/// <summary>
		/// Returns a region by specified name.
		/// </summary>
		/// <param name="regionName">The name of the region.</param>
		public Region this[string regionName]
		{
			get
			{
				return GetRegion(regionName);
			}
		}
	}
}
