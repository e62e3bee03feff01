/*
 * Typed wrappers over chart axis DOM items: a Z-axis array that can emit CodeDOM statements and
 * copy itself element by element, a radar value axis, and a radar axis array. Element wrappers are
 * read through indexers that return a fresh wrapper per call. Child objects such as
 * PostProcessing, Label, Max and Min come from GetObject. An LL_UnknownProperty_Exception is
 * mostly turned into a null result, or into a silently ignored write. PropertyValueZAxisArray
 * takes its indexer from PropertyValueAxisArrayLine, which returns null once the index leaves
 * 0..Length-1.
 */
namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Wrapper class for XML element Array.
    /// </summary>
    public class PropertyValueZAxisArray : PropertyValueAxisArrayLine
    {
        internal PropertyValueZAxisArray()
        {
        }

        internal PropertyValueZAxisArray(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element PostProcessing.
        /// </summary>
        public PropertyPostProcessing PostProcessing
        {
            get
            {
                // Yields null when GetObject reports the element as unknown, so callers must
                // null-check; each read wraps the returned object in a new PropertyPostProcessing.
                try { return new PropertyPostProcessing(this.GetObject("PostProcessing", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Emits, for each element, a local variable of the element's runtime type, assigned from
        /// the array variable named by prefix indexed and cast to that type, then lets the element
        /// emit its own statements under the new variable name.
        /// </summary>
        internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
        {
            int i = 0;
            // Ends at the first null element, which the inherited indexer returns once i reaches
            // Length, so an empty array emits nothing.
            while (this[i] != null)
            {
                DomItem item = this[i];
                if (item != null)
                {
                    // objectNames is the same table handed to every nested GenerateCode call, so
                    // child variable names are all drawn from one shared pool.
                    string childObjectName = ListLabelCodeDomHelper.GetObjectName(item.GetType().ToString(), ref objectNames, true);
                    System.CodeDom.CodeVariableDeclarationStatement childObjectType =
                        new System.CodeDom.CodeVariableDeclarationStatement(new System.CodeDom.CodeTypeReference(item.GetType()), childObjectName.ToString());
                    method.Statements.Add(childObjectType);
                    // Example: with prefix "axes" and i = 1 this builds the expression
                    // ((T)axes[1]), where T is the element's runtime type.
                    System.CodeDom.CodeExpression[] indices = { new System.CodeDom.CodeSnippetExpression(i.ToString()) };
                    System.CodeDom.CodeIndexerExpression ei = new System.CodeDom.CodeIndexerExpression(new System.CodeDom.CodeVariableReferenceExpression(prefix), indices);
                    System.CodeDom.CodeCastExpression ec = new System.CodeDom.CodeCastExpression(item.GetType(), ei);
                    System.CodeDom.CodeSnippetExpression child = new System.CodeDom.CodeSnippetExpression(childObjectType.Name);
                    ListLabelCodeDomHelper.WriteValue(method, child, ec);
                    // The counter is advanced here, inside the null check; the loop condition
                    // alone guarantees item is non-null, so it always runs.
                    i++;
                    // Recursion uses the child's variable name as its prefix, so nested elements
                    // are reached through that variable.
                    item.GenerateCode(method, childObjectName, objectNames);
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            // Guarding first means the following "as" cast cannot yield null.
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            PropertyValueZAxisArray ah = source as PropertyValueZAxisArray;
            // Copies pairwise and stops when either side runs out; a 3-element source into a
            // 2-element target copies indexes 0 and 1 only.
            for (int i = 0; ah[i] != null && this[i] != null; i++)
            {
                this[i].CopyFrom(ah[i], ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
            }

            // Element copies run before the base copy of the array item's own properties.
            base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
        }
    }

    /// <summary>
    /// Wrapper for XML element AxisBase.
    /// </summary>
    public class PropertyValueAxisRadar : PropertyValueAxisBase
    {
        internal PropertyValueAxisRadar()
        {
        }

        internal PropertyValueAxisRadar(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Wrapper for XML element Label.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public override PropertyChartLabel Label
        {
            get
            {
                // Unlike the base Label, which rethrows LL_UnknownProperty_Exception, this
                // override returns null for an unknown Label element.
                try { return new PropertyChartLabel(this.GetObject("Label", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element PostProcessing.
        /// </summary>
        public PropertyPostProcessing PostProcessing
        {
            get
            {
                try { return new PropertyPostProcessing(this.GetObject("PostProcessing", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Max.
        /// </summary>
        public PropertyRange Max
        {
            get
            {
                try { return new PropertyRange(this.GetObject("Max", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Min.
        /// </summary>
        public PropertyRange Min
        {
            get
            {
                try { return new PropertyRange(this.GetObject("Min", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element AxisScale.
        /// </summary>
        public string AxisScale
        {
            get { return this.GetProperty("AxisScale", false); }
            // A write to an unknown AxisScale element is silently dropped rather than raised.
            set { try { this.SetProperty("AxisScale", value); } catch (LL_UnknownProperty_Exception) { } }
        }

        /// <summary>
        /// Wrapper for XML element Visual.
        /// </summary>
        public PropertyVisual Visual
        {
            get
            {
                try { return new PropertyVisual(this.GetObject("Visual", true)); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        /// <summary>
        /// Wrapper for XML element Width.
        /// </summary>
        public string Width
        {
            get { return this.GetProperty("Width", false); }
            set { try { this.SetProperty("Width", value); } catch (LL_UnknownProperty_Exception) { } }
        }
    }

    /// <summary>
    /// Wrapper class for XML element ArrayTreeMap.
    /// </summary>
    public class PropertyValueAxisArrayRadar : DomItem
    {
        internal PropertyValueAxisArrayRadar()
        {
        }

        internal PropertyValueAxisArrayRadar(DomItem item) : base(item)
        {
        }

        /// <summary>
        /// Provides access to the list element with the given index.
        /// </summary>
        /// <returns>Array element</returns>
        public PropertyValueAxisRadar this[int index]
        {
            // An index above ItemCount - 1 throws IndexOutOfRangeException to the caller, since
            // only LL_UnknownProperty_Exception is mapped to null; negative indexes are not
            // checked here and go straight to base[index].
            get { try { if (index > ItemCount - 1) throw new System.IndexOutOfRangeException(); return new PropertyValueAxisRadar(base[index]); } catch (LL_UnknownProperty_Exception) { return null; } }
        }
    }
}
