/*
 * Two array wrappers over DomArrayBase<PropertyValueAxisBase> that expose value axes by index.
 * Reads come from GhostModeCollectionMap when IsGhostMode is true and from BaseGetItem otherwise.
 * Each element is wrapped in a new PropertyValueAxisBase and passed through
 * Helper.SafeValueAxisCast. Out-of-range reads give null, which the element loops rely on to stop.
 * PropertyValueAxisArray adds CodeDOM generation and an element-wise CopyFrom on top of the same
 * indexer.
 */
using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Wrapper class for XML element Array.
    /// </summary>
    public class PropertyValueAxisArrayLine : DomArrayBase<PropertyValueAxisBase>
    {
        internal PropertyValueAxisArrayLine()
        {
        }

        internal PropertyValueAxisArrayLine(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Optional setter. Provides access to the list element with the given index.
        /// </summary>
        /// <remarks>This can be used when not in GhostMode</remarks>
        /// <returns>Setter of array element</returns>
        public override PropertyValueAxisBase this[int index]
        {
            get
            {
                // Returning null instead of throwing is what ends the while and for loops in
                // GenerateCode and CopyFrom; for Length 3, index 3 or -1 gives null.
                if (index < 0 || index > this.Length - 1)
                    return null;

                // Ghost mode and normal mode read from different stores, so the same index can
                // yield different items depending on the mode.
                if (IsGhostMode == true)
                {
                    return Helper.SafeValueAxisCast(new PropertyValueAxisBase(this.GhostModeCollectionMap[index]));
                }
                else
                {
                    return Helper.SafeValueAxisCast(new PropertyValueAxisBase(base.BaseGetItem(index)));
                }
            }
            // Writes only happen in ghost mode, and they append to GhostModeCollectionMap
            // regardless of index: setting this[5] on a 2-item map adds a third item. Outside
            // ghost mode the value is discarded.
            internal set
            {
                if (IsGhostMode == true)
                {
                    this.GhostModeCollectionMap.Add(value);
                }
            }
        }
    }

    /// <summary>
    /// Wrapper class for XML element Array.
    /// </summary>
    public class PropertyValueAxisArray : DomArrayBase<PropertyValueAxisBase>
    {
        /// <summary>
        /// Hidden from property grids and IntelliSense; instances are meant to come from internal
        /// code.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        internal PropertyValueAxisArray()
        {
        }

        internal PropertyValueAxisArray(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Optional setter. Provides access to the list element with the given index.
        /// </summary>
        /// <remarks>This can be used when not in GhostMode</remarks>
        /// <returns>Setter of array element</returns>
        public override PropertyValueAxisBase this[int index]
        {
            // Same rules as the line-array indexer: null outside 0..Length-1, ghost-mode map or
            // base storage otherwise.
            get
            {
                if (index < 0 || index > this.Length - 1)
                    return null;

                if (IsGhostMode == true)
                {
                    return Helper.SafeValueAxisCast(new PropertyValueAxisBase(this.GhostModeCollectionMap[index]));
                }
                else
                {
                    return Helper.SafeValueAxisCast(new PropertyValueAxisBase(base.BaseGetItem(index)));
                }
            }
            internal set
            {
                if (IsGhostMode == true)
                {
                    this.GhostModeCollectionMap.Add(value);
                }
            }
        }

        /// <summary>
        /// For each element up to the first null, declares a variable of the element's runtime
        /// type, assigns it from prefix[i] cast to that type via WriteValue, then recurses with the
        /// new name and the shared objectNames table.
        /// </summary>
        internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
        {
            int i = 0;
            while (this[i] != null)
            {
                DomItem item = this[i];
                if (item != null)
                {
                    string childObjectName = ListLabelCodeDomHelper.GetObjectName(item.GetType().ToString(), ref objectNames, true);
                    System.CodeDom.CodeVariableDeclarationStatement childObjectType =
                        new System.CodeDom.CodeVariableDeclarationStatement(new System.CodeDom.CodeTypeReference(item.GetType()), childObjectName.ToString());
                    method.Statements.Add(childObjectType);
                    System.CodeDom.CodeExpression[] indices = { new System.CodeDom.CodeSnippetExpression(i.ToString()) };
                    System.CodeDom.CodeIndexerExpression ei = new System.CodeDom.CodeIndexerExpression(new System.CodeDom.CodeVariableReferenceExpression(prefix), indices);
                    System.CodeDom.CodeCastExpression ec = new System.CodeDom.CodeCastExpression(item.GetType(), ei);
                    System.CodeDom.CodeSnippetExpression child = new System.CodeDom.CodeSnippetExpression(childObjectType.Name);
                    ListLabelCodeDomHelper.WriteValue(method, child, ec);
                    i++;
                    item.GenerateCode(method, childObjectName, objectNames);
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            // The type check above ensures this cast succeeds.
            PropertyValueAxisArray ah = source as PropertyValueAxisArray;
            // Only indexes present in both arrays are copied; extra elements on either side are
            // left untouched.
            for (int i = 0; ah[i] != null && this[i] != null; i++)
            {
                this[i].CopyFrom(ah[i], ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
            }

            // The base copy runs after the elements.
            base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
        }
    }
}
