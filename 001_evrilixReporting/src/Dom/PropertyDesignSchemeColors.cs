/*
 * Wraps a list of color strings stored as child items, reading and writing each item's value
 * through its unnamed property. CopyFrom copies the source's values index by index while automatic
 * property correction is off. GenerateCode emits one array-element assignment per item on the
 * variable named by prefix.
 */
using System;
using System.CodeDom;
using System.ComponentModel;
using System.Collections;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Color property in DomItem
	/// </summary>
	public class PropertyDesignSchemeColors : SettableDomArray<string>
	{
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal PropertyDesignSchemeColors()
		{
		}
		internal PropertyDesignSchemeColors(DomItem item) : base(item)
		{
		}

		public override string this[int index]
		{
			get { return BaseGetItem(index).GetProperty("", true); }
			set { BaseGetItem(index).SetProperty("", value); }
		}

		public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

			try
			{
				if (!Helper.ObjectsAreOfEqualType(this, source))
					throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

				// The loop is bounded by this instance's ItemCount, not the source's.
				for (int i = 0; i < ItemCount; i++)
				{
					this[i] = (source as PropertyDesignSchemeColors)[i];
				}
			}
			finally
			{
				Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 0);
			}
		}

		internal override void GenerateCode(CodeMemberMethod method, String prefix, Hashtable objectNames)
		{
			if (ItemCount > 0)
			{
				for (int i = 0; i < ItemCount; i++)
				{
					CodeAssignStatement assignment = new CodeAssignStatement();
					assignment.Left = new CodeArrayIndexerExpression(new CodeVariableReferenceExpression(prefix), new CodePrimitiveExpression(i));
					// For prefix "colors" and i = 2, this emits colors[2] = "<value>", with the
					// string turned into a literal by the code generator.
					assignment.Right = new CodePrimitiveExpression(this[i]);
					method.Statements.Add(assignment);
				}
			}
		}
	}
}
