/*
 * Presents a fixed ten-slot array of chart colors. Each slot is read from a child object named
 * "Color" plus its index, or from the ghost-mode map when that mode is on. The indexer feeds both
 * GenerateCode, which emits one quoted Color assignment per slot, and CopyFrom, which copies each
 * slot's Color from a source of the same type while automatic property correction is switched off.
 */
using System.CodeDom;
using System.Collections;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Exposes the Color property in DomItem
	/// </summary>
	public class PropertyChartColorArray : DomArrayBase<PropertyChartColor>
	{
		internal PropertyChartColorArray()
		{
		}
		internal PropertyChartColorArray(DomItem item) : base(item)
		{
		}

		public override PropertyChartColor this[int index]
		{
			get
			{
				try
				{
					// Indices at or past the fixed length of 10 give null instead of throwing, as
					// does an unknown property below.
					if (index >= Length)
						return null;

					if (IsGhostMode)
						return new PropertyChartColor(GhostModeCollectionMap[index]);

					return new PropertyChartColor(GetObject("Color" + index.ToString(), true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
			internal set
			{
				// Only ghost mode records the assigned element, appending it to the map, so its
				// position follows the map's order rather than the given index.
				if (IsGhostMode)
					// map new element to ghost mode
					GhostModeCollectionMap.Add(value as DomItem);
			}
		}

		/// <summary>
		/// Gets the length of the array.
		/// </summary>
		/// <value>The length.</value>
		public override int Length
		{
			get { return 10; }
		}

		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			for (int i = 0; i < Length; i++)
			{
				PropertyChartColor color = this[i];

				CodeIndexerExpression indexer = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), new CodeSnippetExpression(i.ToString()));
				CodePropertyReferenceExpression property = new CodePropertyReferenceExpression(indexer, "Color")
				{
					PropertyName = "Color",
					TargetObject = indexer
				};
				// The color text is wrapped in double quotes so the generated code sees a string
				// literal; for example, abc becomes "abc".
				CodeSnippetExpression value = new CodeSnippetExpression("\"" + color.Color + "\"");

				ListLabelCodeDomHelper.WriteValue(method, property, value);
			}
		}

		public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
			// Correction is switched off only for the slot loop and is reset to 0 in the finally
			// block, even when the type check throws.
			Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

			try
			{
				if (!Helper.ObjectsAreOfEqualType(this, source))
					throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

				for (int i = 0; i < Length; i++)
				{
					// This runs after the base copy, so each slot's Color is written last.
					this[i].Color = (source as PropertyChartColorArray)[i].Color;
				}
			}
			finally
			{
				Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 0);
			}
		}

		/// <summary>
		/// Gets or sets the enhanced color contrast.
		/// </summary>
		/// <value>The enhanced color contrast.</value>
		public string EnhancedColorContrast
		{
			get { return GetProperty("EnhancedColorContrast", true); }
			set { SetProperty("EnhancedColorContrast", value); }
		}

	}
}
