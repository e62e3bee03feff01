/*
 * Typed wrappers over DomItem nodes for crosstab and report settings. Each class reads and writes
 * named string properties through GetProperty and SetProperty, and reaches nested nodes through
 * GetObject, wrapping each result in another class from this set. A crosstab definition thereby
 * opens into axes, a cell grid, cell kinds and their formatting groups. Many accessors catch
 * LL_UnknownProperty_Exception, so a property the node does not know reads as an empty string and
 * a write to it is dropped without error. Two classes also emit CodeDom statements that rebuild
 * their content in generated code, and the cell grid finds its own size by probing indexes until
 * LL_Parameter_Exception is thrown.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.CodeDom;
using System.Reflection;
using System.Xml.Schema;
using System.Drawing;
using System.Drawing.Design;


namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Collection of drill-down parameter entries that can also emit code recreating its entries on
    /// a target named by a prefix.
    /// </summary>
    public class CollectionDrillDownReportParameter : DomCollectionBase<DrillDownReportParameterListItem>
    {
        internal CollectionDrillDownReportParameter()
            : base()
        { }
        internal CollectionDrillDownReportParameter(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Emits nothing for an empty collection; otherwise the first statement is the Clear call
        /// on the prefix target, followed by one AddNew call per entry.
        /// </summary>
        internal override void GenerateCode(CodeMemberMethod method, String prefix, ref Hashtable objectNames)
        {
            if (this.Count > 0)
            {
                // The call text sits where a field name goes, so the statement carries
                // prefix.Clear() as written; Statements.Add wraps the expression in an expression
                // statement.
                CodeExpression expr = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), "Clear()");
                method.Statements.Add(expr);

                // Entries are emitted last to first, so with three entries the generated AddNew
                // calls follow indexes 2, 1, 0.
                for (int i = Count - 1; i >= 0; i--)
                {
                    DrillDownReportParameterListItem addItem = this[i];
                    // Builds the third AddNew argument as the full type name of ContentType, a
                    // dot, and its "F" formatted text up to the first comma; for a flags enum
                    // combination such as "A, B" only "A" is kept.
                    String type = addItem.ContentType.GetType().ToString() + "." + addItem.ContentType.ToString("F").Split(new Char[] { ',' })[0];
                    // Name and Value go inside quotes exactly as stored, and the type reference
                    // goes in unquoted, so an entry named @Year with value 2 yields
                    // AddNew("@Year","2",Type.Member).
                    expr = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), String.Format("AddNew(\"{0}\",\"{1}\",{2})", addItem.Name, addItem.Value, type));
                    method.Statements.Add(expr);
                }
            }

        }
        /// <summary>
        /// Normalizes the name through ModifyName first, then hands name, value and type to a new
        /// list item constructed with a reference to this collection.
        /// </summary>
        public DrillDownReportParameterListItem AddNew(String name, String value, ReportParameterValueType type)
        {
            name = ModifyName(name);
            return new DrillDownReportParameterListItem(this, name, value, type);
        }

        internal String ModifyName(String name)
        {
            String sName;
            //parameter char (@) added if the name does not contain it
            sName = name;
            if (name.IndexOf("@", 0) < 0)
            {
                sName = "@" + name;
            }
            return sName;
        }
    }

    /// <summary>
    /// Base for arrays whose elements derive from DomItem: Length comes from ItemCount, derived
    /// classes supply the typed indexer, and enumeration walks indexes 0 to Length-1 through that
    /// indexer.
    /// </summary>
    public abstract class DomArrayBase<T> : DomItem, IEnumerable<T> where T : DomItem
    {
        internal DomArrayBase()
        { }
        internal DomArrayBase(DomItem item)
            : base(item)
        { }
        /// <summary>
        /// Virtual so a derived array can report a length other than the node's item count;
        /// enumeration follows whatever this returns.
        /// </summary>
        public virtual int Length { get { return ItemCount; } }
        /// <summary>
        /// Returns the untyped child from the DomItem indexer, bypassing the derived class's typed
        /// indexer.
        /// </summary>
        public DomItem BaseGetItem(int index) { return base[index]; }

        /// <summary>
        /// The setter is internal, so code outside the assembly can only read elements; SetItem is
        /// the internal route for writing one.
        /// </summary>
        public abstract T this[int index] { get; internal set; }
        internal void SetItem(int index, T item) { this[index] = item; }
        public IEnumerator<T> GetEnumerator()
        {
            // Length is re-read on every pass, and each element comes through the typed indexer
            // rather than BaseGetItem.
            for (int i = 0; i < this.Length; i++)
            {
                yield return this[i];
            }
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Exposes the array itself as a plain IEnumerable&lt;T&gt; for foreach or LINQ use.
        /// </summary>
        public IEnumerable<T> Items { get { return this; } }
    }

    /// <summary>
    /// Same layout as DomArrayBase, but with a public indexer setter and no constraint on T, so
    /// elements may be any type the derived class maps onto the node.
    /// </summary>
    public abstract class SettableDomArray<T> : DomItem, IEnumerable<T>
    {
        internal SettableDomArray()
        { }
        internal SettableDomArray(DomItem item)
            : base(item)
        { }
        public virtual int Length { get { return ItemCount; } }
        public DomItem BaseGetItem(int index) { return base[index]; }

        /// <summary>
        /// Public setter lets callers replace an element directly; there is no SetItem wrapper
        /// here.
        /// </summary>
        public abstract T this[int index] { get; set; }
        public IEnumerator<T> GetEnumerator()
        {
            for (int i = 0; i < this.Length; i++)
            {
                yield return this[i];
            }
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        public IEnumerable<T> Items { get { return this; } }
    }

    #region Conditional Formatter    
    /// <summary>
    /// Collection of conditional formatter entries attached to a cell through
    /// CrosstabCellBase.ConditionalFormatter.
    /// </summary>
    public class CollectionConditionalFormatterItems : DomCollectionBase<ConditionalFormatterItem>
    {
        internal CollectionConditionalFormatterItems()
            : base()
        { }
        internal CollectionConditionalFormatterItems(DomItem item)
            : base(item)
        { }
        /// <summary>
        /// Returns a new entry built with a reference to this collection; whether it joins the list
        /// is decided by the ConditionalFormatterItem constructor.
        /// </summary>
        public ConditionalFormatterItem AddNew()
        {
            return new ConditionalFormatterItem(this);
        }
    }
    #endregion

    /// <summary>
    /// Summary settings of a crosstab sum label cell, held as the Show and BeforeEntries string
    /// properties of its node.
    /// </summary>
    public class PropertyCrosstabSummary : DomItem
    {
        internal PropertyCrosstabSummary(DomItem item)
            : base(item)
        { }
        public String Show
        {
            get { return GetProperty("Show", true); }
            set { SetProperty("Show", value); }
        }
        public String BeforeEntries
        {
            get { return GetProperty("BeforeEntries", true); }
            set { SetProperty("BeforeEntries", value); }
        }
    }

    /// <summary>
    /// Settings shared by every crosstab cell kind; content, group label and sum label cells derive
    /// from it.
    /// </summary>
    public class CrosstabCellBase : DomItem, IDomItemWithConditionalFormatter
    {
        /// <summary>
        /// Holds the ConditionalFormatter wrapper once it has been built, so later reads return the
        /// same object.
        /// </summary>
        private CollectionConditionalFormatterItems _conditionalFormatter = null;

        internal CrosstabCellBase(DomItem item)
            : base(item)
        {

        }
        /// <summary>
        /// Each read wraps the node's AlignmentHorizontal child in a new wrapper; nested wrappers
        /// here are not cached.
        /// </summary>
        public PropertyAlignmentHorizontal AlignmentHorizontal { get { return new PropertyAlignmentHorizontal(GetObject("AlignmentHorizontal", true)); } }
        public String AlignmentVertical
        {
            get { return GetProperty("AlignmentVertical", true); }
            set { SetProperty("AlignmentVertical", value); }
        }
        public String Direction
        {
            get { return GetProperty("Direction", true); }
            set { SetProperty("Direction", value); }
        }
        public PropertyFillingExt Filling
        {
            get
            {
                return new PropertyFillingExt(GetObject("Filling", true));
            }
        }
        public PropertyFontExt Font { get { return new PropertyFontExt(GetObject("Font", true)); } }
        public String Formula
        {
            get { return GetProperty("Formula", true); }
            set { SetProperty("Formula", value); }
        }

        public PropertyFrameExt Frame { get { return new PropertyFrameExt(GetObject("Frame", true)); } }
        /// <summary>
        /// The stored key is "LinkURL", which differs in case from the .NET name.
        /// </summary>
        public String LinkUrl
        {
            get { return GetProperty("LinkURL", true); }
            set { SetProperty("LinkURL", value); }
        }
        public PropertyOutputFormatterBase OutputFormatter
        {
            // Passes a generic formatter wrapper through Helper.SafeFormatterCast and returns its
            // result; the internal setter swaps the whole child node through ReplaceObject.
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true))); }
            internal set { ReplaceObject("OutputFormatter", value); }
        }
        /// <summary>
        /// MaxCellWidth, MinHeight and MinWidth catch LL_UnknownProperty_Exception: the getter then
        /// returns an empty string and the setter drops the value.
        /// </summary>
        public String MaxCellWidth
        {
            get
            {
                try
                {
                    return GetProperty("MaxCellWidth", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("MaxCellWidth", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String MinHeight
        {
            get
            {
                try
                {
                    return GetProperty("MinHeight", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("MinHeight", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String MinWidth
        {
            get
            {
                try
                {
                    return GetProperty("MinWidth", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("MinWidth", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        #region Conditional Formatter
        public CollectionConditionalFormatterItems ConditionalFormatter
        {
            get
            {
                // Built and filled with InitializeList only on the first read; unlike Groupings or
                // GroupLabel on an axis, later reads skip InitializeList.
                if (_conditionalFormatter == null)
                {
                    _conditionalFormatter = new CollectionConditionalFormatterItems(GetObject("ConditionalFormatter", true));

                    _conditionalFormatter.InitializeList();
                }
                return _conditionalFormatter;
            }
        }
        #endregion
    }

    /// <summary>
    /// Cell of the crosstab body; adds the Value formula and a sub-cell label to the shared cell
    /// settings.
    /// </summary>
    public class CrosstabCellContent : CrosstabCellBase
    {
        internal CrosstabCellContent(DomItem item)
            : base(item)
        {

        }
        public String Value
        {
            get { return GetProperty("Value", true); }
            set { SetProperty("Value", value); }
        }

        /// <summary>
        /// Guarded like MaxCellWidth: an unknown SubCellLabel reads as empty and ignores writes.
        /// </summary>
        public String SubCellLabel
        {
            get
            {
                try
                {
                    return GetProperty("SubCellLabel", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("SubCellLabel", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
    /// <summary>
    /// Cell that labels a sum; Summary opens its summary settings as a new wrapper on each read.
    /// </summary>
    public class CrosstabCellSumLabel : CrosstabCellBase
    {
        internal CrosstabCellSumLabel(DomItem item)
            : base(item)
        {
        }

        public PropertyCrosstabSummary Summary { get { return new PropertyCrosstabSummary(GetObject("Summary", true)); } }
    }

    /// <summary>
    /// Cell that labels a group, with drawing, sorting, entry limit and auto-fill settings
    /// reachable as nested wrappers.
    /// </summary>
    public class CrosstabCellGroupLabel : CrosstabCellBase
    {
        internal CrosstabCellGroupLabel(DomItem item)
            : base(item)
        {

        }
        public String ShowSpanLabel
        {
            get { return GetProperty("ShowSpanLabel", true); }
            set { SetProperty("ShowSpanLabel", value); }
        }
        public PropertyDawing Drawing { get { return new PropertyDawing(GetObject("Drawing", true)); } }

        /// <summary>
        /// Each of these nested settings objects is created anew on every read over the same child
        /// node.
        /// </summary>
        public PropertySortOrderAscending SortOrderAscending { get { return new PropertySortOrderAscending(GetObject("SortOrderAscending", true)); } }

        public PropertyMaxEntryCount MaxEntryCount { get { return new PropertyMaxEntryCount(GetObject("MaxEntryCount", true)); } }
        public PropertyAutoFill AutoFill { get { return new PropertyAutoFill(GetObject("AutoFill", true)); } }

        public String Expandable
        {
            get
            {
                try
                {
                    return GetProperty("Expandable", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Expandable", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }

    /// <summary>
    /// Page break settings shared by row and column wrapping of a crosstab.
    /// </summary>
    public class PropertyCrosstabPageBreakPreferences : DomItem
    {
        internal PropertyCrosstabPageBreakPreferences(DomItem item)
            : base(item)
        { }

        public String Level
        {
            get { return GetProperty("Level", true); }
            set { SetProperty("Level", value); }
        }
        public String Force
        {
            get { return GetProperty("Force", true); }
            set { SetProperty("Force", value); }
        }
    }

    /// <summary>
    /// Wrapping settings for one crosstab direction; PropertyCrosstabColumnWrapping extends it with
    /// shadow pages.
    /// </summary>
    public class PropertyCrosstabWrapping : DomItem
    {
        internal PropertyCrosstabWrapping(DomItem item)
            : base(item)
        { }
        public PropertyCrosstabPageBreakPreferences PageBreakPreferences { get { return new PropertyCrosstabPageBreakPreferences(GetObject("PageBreakPreferences", true)); } }

        public String RepeatLabels
        {
            get { return GetProperty("RepeatLabels", true); }
            set { SetProperty("RepeatLabels", value); }
        }
    }

    /// <summary>
    /// Base for shadow-page settings holding only the Active flag; the crosstab and Gantt variants
    /// each add one more property.
    /// </summary>
    public class PropertyShadowPagesBase : DomItem
    {
        internal PropertyShadowPagesBase(DomItem item)
            : base(item)
        { }

        public String Active
        {
            get { return GetProperty("Active", true); }
            set { SetProperty("Active", value); }
        }
    }

    /// <summary>
    /// Crosstab variant adding DistanceTop to the Active flag.
    /// </summary>
    public class PropertyCrosstabShadowPages : PropertyShadowPagesBase
    {
        internal PropertyCrosstabShadowPages(DomItem item)
            : base(item)
        { }

        public String DistanceTop
        {
            get { return GetProperty("DistanceTop", true); }
            set { SetProperty("DistanceTop", value); }
        }
    }

    public class PropertyGanttShadowPages : PropertyShadowPagesBase
    {
        internal PropertyGanttShadowPages(DomItem item)
            : base(item)
        { }

        public String RepeatLabels
        {
            get { return GetProperty("RepeatLabels", true); }
            set { SetProperty("RepeatLabels", value); }
        }
    }


    public class PropertyCrosstabColumnWrapping : PropertyCrosstabWrapping
    {
        internal PropertyCrosstabColumnWrapping(DomItem item)
            : base(item)
        { }

        public PropertyCrosstabShadowPages ShadowPages { get { return new PropertyCrosstabShadowPages(GetObject("ShadowPages", true)); } }
    }

    /// <summary>
    /// One axis of a crosstab; PropertyCrosstabDefinition uses it for both Rows and Columns.
    /// </summary>
    public class PropertyCrosstabDimension : DomItem
    {
        internal PropertyCrosstabDimension(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Each read creates a new collection over the Groupings node and fills it with
        /// InitializeList, so two reads give two separate objects.
        /// </summary>
        public CollectionFormulas Groupings
        {
            get
            {
                CollectionFormulas col = new CollectionFormulas(GetObject("Groupings", true));
                col.InitializeList();
                return col;
            }
        }

        /// <summary>
        /// Same pattern as Groupings: a fresh, initialized label collection on every read, and
        /// SumLabel below works alike.
        /// </summary>
        public CollectionCrosstabCellGroupLabels GroupLabel
        {
            get
            {
                CollectionCrosstabCellGroupLabels col = new Dom.CollectionCrosstabCellGroupLabels(GetObject("GroupLabel", true));
                col.InitializeList();
                return col;
            }
        }
        public CollectionCrosstabCellSumLabels SumLabel
        {
            get
            {
                CollectionCrosstabCellSumLabels col = new Dom.CollectionCrosstabCellSumLabels(GetObject("SumLabel", true));
                col.InitializeList();
                return col;
            }
        }
    }

    /// <summary>
    /// Grid of crosstab cells addressed by row level, column level and an optional sub-cell index,
    /// with code generation and copying that walk the whole grid.
    /// </summary>
    public class PropertyCrosstabCells : DomItem
    {

        internal PropertyCrosstabCells(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// Finds the grid size by probing, then writes one CodeDom assignment per readable and
        /// writable property of every cell. The top call passes false; when sub-cells were found it
        /// recurses once with true to write three-index targets.
        /// </summary>
        private void InternalGenerateCode(CodeMemberMethod internalMethod, String internalPrefix, Hashtable internalObjectNames, bool internalSubCells = false)
        {
            //lets find out max cell number rows and columns
            int i = 0;
            int maxRow = 0;
            int j = 0;
            int maxColumn = 0;
            int k = 1;
            int maxSubColumn = 0;

            // Walks row 0 to the right until the indexer throws LL_Parameter_Exception; the catch
            // keeps the last valid index and resets j so the next probe runs down column 0. With
            // columns 0 to 2 present, the probe at 3 throws, j is 3 and maxColumn becomes 2.
            try
            {
                for (j = 0; this[i, j] != null; j++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxColumn = j - 1;
                j = 0;
            }
            // Same probe downwards along column 0; with rows 0 and 1 present, the probe at 2
            // throws and maxRow becomes 1.
            try
            {
                for (i = 0; this[i, j] != null; i++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxRow = i - 1;
                i = 0;
            }
            // Probes sub-cells of cell [0,0] starting at index 1; if sub-cells 1 and 2 answer and
            // 3 throws, maxSubColumn becomes 2.
            try
            {
                for (k = 1; this[i, j, k] != null; k++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxSubColumn = k - 1;
                k = 1;
            }

            if (!internalSubCells)
            {
                for (int x = 0; x <= maxRow; x++)
                {
                    for (int y = 0; y <= maxColumn; y++)
                    {
                        // Indexes go out as raw snippets, so the target reads prefix[x, y] with
                        // literal numbers.
                        CodeExpression[] myParams = { new CodeSnippetExpression(x.ToString()), new CodeSnippetExpression(y.ToString()) };

                        CodeExpression expr = new CodeIndexerExpression(new CodeVariableReferenceExpression(internalPrefix), myParams);

                        //cell--> variable , new CrosstabCellContent...
                        foreach (System.Reflection.PropertyInfo propInfo in this[x, y].GetType().GetProperties())
                        {
                            // Only properties with both accessors are written; getter-only
                            // wrappers such as Font, Frame and Filling are skipped, so their
                            // nested settings are not emitted here.
                            if (propInfo.CanWrite && propInfo.CanRead)
                            {
                                // A null value emits nothing; any other value is written as its
                                // ToString text inside a string literal, so every assignment in
                                // the generated code carries a string.
                                object o = propInfo.GetValue(this[x, y], null);
                                if (o != null)
                                {
                                    CodeFieldReferenceExpression field = new CodeFieldReferenceExpression(expr, propInfo.Name);
                                    CodePrimitiveExpression primitive = new CodePrimitiveExpression(o.ToString());
                                    ListLabelCodeDomHelper.WriteValue(internalMethod, field, primitive);
                                }
                            }
                        }
                    }
                }
                // Sub-cells get a second pass only when the probe found at least one index above
                // 0.
                if (maxSubColumn > 0)
                    InternalGenerateCode(internalMethod, internalPrefix, internalObjectNames, true);
            }
            else
            {
                // Sub-cell pass: the probes run again, then targets of the form prefix[x, y, s]
                // are emitted for s from 0 to maxSubColumn in every row and column.
                for (int x = 0; x <= maxRow; x++)
                {
                    for (int y = 0; y <= maxColumn; y++)
                    {
                        for (int subcolumn = 0; subcolumn <= maxSubColumn; subcolumn++)
                        {
                            CodeExpression[] myParams = { new CodeSnippetExpression(x.ToString()), new CodeSnippetExpression(y.ToString()), new CodeSnippetExpression(subcolumn.ToString()) };

                            CodeExpression expr = new CodeIndexerExpression(new CodeVariableReferenceExpression(internalPrefix), myParams);

                            //cell--> variable , new CrosstabCellContent...
                            foreach (System.Reflection.PropertyInfo propInfo in this[x, y,subcolumn].GetType().GetProperties())
                            {
                                if (propInfo.CanWrite && propInfo.CanRead)
                                {
                                    object o = propInfo.GetValue(this[x, y,subcolumn], null);
                                    if (o != null)
                                    {
                                        CodeFieldReferenceExpression field = new CodeFieldReferenceExpression(expr, propInfo.Name);
                                        CodePrimitiveExpression primitive = new CodePrimitiveExpression(o.ToString());
                                        ListLabelCodeDomHelper.WriteValue(internalMethod, field, primitive);
                                    }
                                }
                            }
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Starts the grid walk with internalSubCells false; objectNames is only passed along.
        /// </summary>
        internal override void GenerateCode(CodeMemberMethod method, String prefix, Hashtable objectNames)
        {
            InternalGenerateCode(method, prefix, objectNames);
        }

        /// <summary>
        /// Copies the source grid cell by cell with each cell's CopyFrom. When the source has
        /// sub-cells, a second call with internalSubCells true copies sub-cells 1 to maxSubColumn
        /// of every cell.
        /// </summary>
        internal void CopyFromCrosstabCell(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false, bool internalSubCells = false)
        {
            // Both sides must pass Helper.ObjectsAreOfEqualType; otherwise
            // LL_InvalidOperation_Exception is thrown before any cell is touched.
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            PropertyCrosstabCells sourceProperty = source as PropertyCrosstabCells;

            int i = 0;
            int maxRow = 0;
            int j = 0;
            int maxColumn = 0;
            int k = 0;
            int maxSubColumn = 0;

            // Sizes are probed on the source only, and this grid is indexed with them unchecked,
            // so the target must hold at least as many rows, columns and sub-cells.
            try
            {
                for (j = 0; sourceProperty[i, j] != null; j++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxColumn = j - 1;
                j = 0;
            }
            try
            {
                for (i = 0; sourceProperty[i, j] != null; i++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxRow = i - 1;
                i = 0;
            }
            // This sub-cell probe starts at index 0: if sub-cells 0 and 1 answer and 2 throws,
            // maxSubColumn becomes 1.
            try
            {
                for (k = 0; sourceProperty[i, j, k] != null; k++) ;
            }
            catch (LL_Parameter_Exception)
            {
                maxSubColumn = k - 1;
                k = 1;
            }

            // The two-index pass copies every cell from [0,0] to [maxRow,maxColumn] before any
            // sub-cell is copied.
            if (!internalSubCells)
            {
                for (int x = 0; x <= maxRow; x++)
                {
                    for (int y = 0; y <= maxColumn; y++)
                    {
                        this[x, y].CopyFrom(sourceProperty[x, y], ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
                    }
                }
                if (maxSubColumn > 0)
                    CopyFromCrosstabCell(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula, true);
            }
            else
            {
                for (int x = 0; x <= maxRow; x++)
                {
                    for (int y = 0; y <= maxColumn; y++)
                    {
                        // Sub-cell indexes run from 1 to maxSubColumn in this pass.
                        for (int subItem = 1; subItem <= maxSubColumn; subItem++)
                        {
                            this[x, y,subItem].CopyFrom(sourceProperty[x, y,subItem], ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Public copy entry; it always begins with the two-index pass, and the sub-cell pass
        /// follows from there.
        /// </summary>
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            CopyFromCrosstabCell(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula, false);
        }

        /// <summary>
        /// Reads the node keyed "Cell[,]" with both levels blank; Column and Row fill one level, so
        /// Column(2) reads "Cell[2,]" and Row(1) reads "Cell[,1]". A null from GetObject yields
        /// null instead of a wrapper.
        /// </summary>
        public CrosstabCellContent All { get { DomItem li = GetObject("Cell[,]", true); if (li != null) { return new CrosstabCellContent(li); } ; return null; } }
        public CrosstabCellContent Column(int rowLevel) { DomItem li = GetObject(String.Format("Cell[{0},]", rowLevel), true); if (li != null) { return new CrosstabCellContent(li); } ; return null; }
        public CrosstabCellContent Row(int columnLevel) { DomItem li = GetObject(String.Format("Cell[,{0}]", columnLevel), true); if (li != null) { return new CrosstabCellContent(li); } ; return null; }
        /// <summary>
        /// Builds the key from both levels, so [1,2] reads "Cell[1,2]".
        /// LL_UnknownProperty_Exception becomes null, while LL_Parameter_Exception passes through,
        /// which the size probes above rely on to stop.
        /// </summary>
        public CrosstabCellContent this[int rowLevel, int columnLevel] { get { try { DomItem li = GetObject(String.Format("Cell[{0},{1}]", rowLevel, columnLevel), true); return li != null ? new CrosstabCellContent(li) : null; } catch (LL_UnknownProperty_Exception) { return null; } } }
        /// <summary>
        /// Same pattern with three levels: [1,2,3] reads "Cell[1,2,3]", with the same exception
        /// handling.
        /// </summary>
        public CrosstabCellContent this[int rowLevel, int columnLevel, int subColumnLevel] { get { try { DomItem li = GetObject(String.Format("Cell[{0},{1},{2}]", rowLevel, columnLevel, subColumnLevel), true); return li != null ? new CrosstabCellContent(li) : null; } catch (LL_UnknownProperty_Exception) { return null; } } }
    }

    /// <summary>
    /// Top-level settings of a crosstab: both axes, the cell grid, default frame, font and filling,
    /// and row and column wrapping.
    /// </summary>
    public class PropertyCrosstabDefinition : DomItem
    {
        internal PropertyCrosstabDefinition(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// SubCellCount, HarmonicLineHeights and DesignScheme use the unknown-property guard.
        /// LinkUrl, MinHeight and WrapPercentage here do not, so an unknown key there throws to the
        /// caller.
        /// </summary>
        public String SubCellCount
        {
            get
            {
                try
                {
                    return GetProperty("SubCellCount", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("SubCellCount", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        /// <summary>
        /// Every one of these accessors builds a new wrapper over its child node on each read.
        /// </summary>
        public PropertyCrosstabDimension Rows { get { return new PropertyCrosstabDimension(GetObject("Rows", true)); } }
        public PropertyCrosstabDimension Columns { get { return new PropertyCrosstabDimension(GetObject("Columns", true)); } }
        public PropertyCrosstabCells Cells { get { return new PropertyCrosstabCells(GetObject("Cells", true)); } }
        public PropertyFrame DefaultFrame { get { return new PropertyFrame(GetObject("DefaultFrame", true)); } }
        public PropertyFontExt DefaultFont { get { return new PropertyFontExt(GetObject("DefaultFont", true)); } }
        public PropertyFillingExt Filling { get { return new PropertyFillingExt(GetObject("Filling", true)); } }
        public String LinkUrl
        {
            get { return GetProperty("LinkURL", true); }
            set { SetProperty("LinkURL", value); }
        }
        public String MinHeight
        {
            get { return GetProperty("MinHeight", true); }
            set { SetProperty("MinHeight", value); }
        }
        public String WrapPercentage
        {
            get { return GetProperty("WrapPercentage", true); }
            set { SetProperty("WrapPercentage", value); }
        }
        public String HarmonicLineHeights
        {
            get
            {
                try
                {
                    return GetProperty("HarmonicLineHeights", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("HarmonicLineHeights", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public PropertyCrosstabColumnWrapping ColumnWrapping { get { return new PropertyCrosstabColumnWrapping(GetObject("ColumnWrapping", true)); } }
        public PropertyCrosstabWrapping RowWrapping { get { return new PropertyCrosstabWrapping(GetObject("RowWrapping", true)); } }
        public String DesignScheme
        {
            get
            {
                try
                {
                    return GetProperty("DesignScheme", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("DesignScheme", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
    /// <summary>
    /// Drawing settings of a group label cell; every property uses the unknown-property guard.
    /// </summary>
    public class PropertyDawing : DomItem
    {
        internal PropertyDawing(DomItem item)
            : base(item)
        { }

        public String Formula
        {
            get
            {
                try
                {
                    return GetProperty("Formula", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Formula", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Height
        {
            get
            {
                try
                {
                    return GetProperty("Height", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Height", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Width
        {
            get
            {
                try
                {
                    return GetProperty("Width", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Width", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Position
        {
            get
            {
                try
                {
                    return GetProperty("Position", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Position", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }

    /// <summary>
    /// Sort settings of a group label cell, both guarded against unknown properties.
    /// </summary>
    public class PropertySortOrderAscending : DomItem
    {
        internal PropertySortOrderAscending(DomItem item)
            : base(item)
        { }
        public String SortOrder
        {
            get
            {
                try
                {
                    return GetProperty("SortOrder", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("SortOrder", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String SubCellIndex
        {
            get
            {
                try
                {
                    return GetProperty("SubCellIndex", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("SubCellIndex", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }

    /// <summary>
    /// Entry limit settings of a group label cell; all four properties read as empty and ignore
    /// writes when the node lacks them.
    /// </summary>
    public class PropertyMaxEntryCount : DomItem
    {

        internal PropertyMaxEntryCount(DomItem item)
            : base(item)
        { }

        public String MaxEntries
        {
            get
            {
                try
                {
                    return GetProperty("MaxEntries", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("MaxEntries", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Label
        {
            get
            {
                try
                {
                    return GetProperty("Label", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Label", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String WithOthers
        {
            get
            {
                try
                {
                    return GetProperty("WithOthers", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("WithOthers", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String MinimumPercentage
        {
            get
            {
                try
                {
                    return GetProperty("MinimumPercentage", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("MinimumPercentage", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }

    /// <summary>
    /// Auto-fill settings of a group label cell, all guarded against unknown properties.
    /// </summary>
    public class PropertyAutoFill : DomItem
    {
        internal PropertyAutoFill(DomItem item)
            : base(item)
        { }

        /// <summary>
        /// The stored key is "Contents", not "Content". On write an empty string is stored as "0",
        /// so reading back gives "0" rather than an empty string. A null value throws
        /// NullReferenceException at value.Length, which the catch does not handle.
        /// </summary>
        public String Content
        {
            get
            {
                try
                {
                    return GetProperty("Contents", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Contents", value.Length == 0 ? "0" : value); // workaround for ListLabel
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String EndValue
        {
            get
            {
                try
                {
                    return GetProperty("EndValue", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("EndValue", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Increment
        {
            get
            {
                try
                {
                    return GetProperty("Increment", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Increment", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String Label
        {
            get
            {
                try
                {
                    return GetProperty("Label", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Label", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
        public String StartValue
        {
            get
            {
                try
                {
                    return GetProperty("StartValue", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("StartValue", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
