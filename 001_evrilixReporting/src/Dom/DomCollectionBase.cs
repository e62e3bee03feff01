/*
 * Wraps the sub objects of one DOM node as an observable list and keeps the native DOM in step
 * with it. Removing, clearing and moving items delete or move the native sub objects through
 * LlCore calls. New children are created natively by NewItem and only appear in the list after
 * InitializeList rebuilds the wrappers, from the node's children or, in ghost mode, from
 * GhostModeCollectionMap. Copying runs three steps in order: create blank children of matching
 * types, rewrap, then copy contents index by index. GenerateCode emits CodeDom statements that
 * clear and re-declare each item, then lets every item write its own code.
 */
namespace evrilix.Reporting.Dom 
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.CodeDom;
    using System.Linq;

    /// <summary>
    /// The default InitializeList builds each T by reflection from a constructor that takes one
    /// DomItem. Derived collections override it when the wrapper class depends on the child's
    /// content.
    /// </summary>
    public abstract class DomCollectionBase<T> : ObservableCollection<T> where T : DomItem
    {
        /// <summary>
        /// When true, the managed order may differ from the native order, so RemoveItem locates the
        /// native child by handle instead of trusting the index.
        /// </summary>
        internal bool HasDifferentSorting { get; set; }
        protected DomItem _domItem;

        internal DomCollectionBase()
        {    
        }

        /// <summary>
        /// The parameterless constructor leaves DomItem unset, so it has to be assigned before any
        /// member that reads it is used.
        /// </summary>
        internal DomCollectionBase(DomItem item)
        {
            this.DomItem = item;
            // Only ghost-mode collections listen to their own changes, so that added items are
            // also recorded in the node's GhostModeCollectionMap.
            if (this.DomItem.IsGhostMode)
            {
                this.CollectionChanged += new System.Collections.Specialized.NotifyCollectionChangedEventHandler(this.OnCollectionChanged);
            }
        }

        internal DomItem DomItem
        {
            get { return this._domItem; }
            set { this._domItem = value; }
        }

        /// <summary>
        /// Removing one item at a time routes each removal through RemoveItem and deletes the
        /// native sub object. The final base call then only raises the reset notification on an
        /// already empty list.
        /// </summary>
        protected override void ClearItems()
        {
            while (this.Count > 0)
                RemoveAt(0);
            base.ClearItems();
        }

        protected override void MoveItem(int oldIndex, int newIndex)
        {
            // MoveSubobject takes a relative offset. Moving from 2 to 5 passes 3, and from 4 to 1
            // passes -3. The native move happens before the managed one.
            this.DomItem.MoveSubobject(oldIndex, newIndex - oldIndex);
            base.MoveItem(oldIndex, newIndex);
        }

        private void OnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e )
        {
            if (e.NewItems != null)
            {
                foreach (var item in e.NewItems)
                {
                    var itemAsDomItem = item as DomItem;
                    // Items are matched by InternalId, so an item whose id is already in the map
                    // is not appended a second time.
                    if((itemAsDomItem != null) && (!this.DomItem.GhostModeCollectionMap.Any(x => x.InternalId == itemAsDomItem.InternalId)))
                    {
                        this.DomItem.GhostModeCollectionMap.Add(item as DomItem);
                    }
                }
            }
        }

        protected override void RemoveItem(int index)
        {
            // Scans native positions 0 to Count-1 for the handle of the item being removed. If no
            // handle matches, no native child is deleted, but the managed item is still removed
            // below.
            if (HasDifferentSorting)
            {
                IntPtr handle = this.Items[index].Handle;
                for (int i = 0; i < this.Count; i++)
                {
                    if (LlCore.LlDomGetSubObject(DomItem.Handle, i) == handle)
                    {
                        LlCore.LlDomDeleteSubObject(DomItem.Handle, i);
                        break;
                    }
                }
            }
            else
            { 
                // Without different sorting, the managed index is used directly as the native
                // index.
                LlCore.LlDomDeleteSubObject(DomItem.Handle, index);
            }
            
            // The cache entry removed is the one keyed by the owning node's handle, not the
            // removed item's handle.
            this.DomItem.Parent.Core.InternalIdCache.Remove(this.DomItem.Handle);
            base.RemoveItem(index);
        }

        /// <summary>
        /// The type name of T serves as the object type. For T = Paragraph, a "Paragraph" child is
        /// created.
        /// </summary>
        internal DomItem NewItem(int index)
        {
            return NewItem(index, typeof(T).Name);
        }

        /// <summary>
        /// Only the native child is created; the managed list does not change until InitializeList
        /// is called.
        /// </summary>
        internal DomItem NewItem(int index, string objectType)
        {
            DomItem item = DomItem.CreateSubobject(index, objectType);
            var core = this.DomItem.GetParentComponent().Core;
            // In a web report designer host, any cached internal id for the new handle is dropped.
            if (core.IsWebReportDesignerHost && core.InternalIdCache.ContainsKey(item.Handle))
            {
                core.InternalIdCache.Remove(item.Handle);
            }
            return item;
        }

        /// <summary>
        /// No range check is done, so an index outside 0 to Count-1 throws from the underlying
        /// list.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public DomItem GetItem(int index)
        {
            return this.Items[index];
        }

        internal virtual void InitializeList()
        {
            // Clear deletes native children through RemoveItem. The callers shown empty the list
            // before creating new children, so here it normally has nothing to remove.
            this.Clear();
            if (DomItem.IsGhostMode)
            {
                var count = DomItem.GhostModeCollectionMap.Count;
                for (int i = 0; i < count; i++)
                {
                    // The reflection call accepts non-public constructors, since the wrappers'
                    // DomItem constructors may be internal.
                    base.Insert(i, (T)Activator.CreateInstance(typeof(T), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public, null, new object[] { DomItem.GhostModeCollectionMap[i] }, null));
                }
            }
            else
            {
                var count = DomItem.ItemCount;
                for (int i = 0; i < count; i++)
                {
                    base.Insert(i, (T)Activator.CreateInstance(typeof(T), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public, null, new object[] { DomItem[i] }, null));
                }
            }
        }

        /// <summary>
        /// Items are matched by native Handle rather than by reference, so a different wrapper of
        /// the same native object is found. Only the first match is removed, and false is returned
        /// when there is none.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool RemoveDomItem(DomItem item)
        {
            int i;
            bool found = false;
            for (i = 0; i < this.Count; i++)
            {
                if (this.Items[i].Handle == item.Handle)
                {
                    this.RemoveAt(i);
                    found = true;
                    break;
                }
            }
            return found;
        }

        /// <summary>
        /// Removes a subobject from the collection and the underlying Dom structure.
        /// </summary>
        /// <returns>true if the deletion was successful, false otherwise</returns>
        public bool Remove(T item)
        {
            return RemoveDomItem(item);
        }

        /// <summary>
        /// Generates code for generating the collection
        /// </summary>
        /// <param name="method">Method which will get the new code</param>
        /// <param name="prefix">Variable prefix for generating variables</param>
        public void GenerateCode(CodeMemberMethod method, string prefix)
        {
            // NoAutoPropertyCorrection is switched on before and off after the generated
            // statements. objectNames is shared across all nested calls so that items can be
            // looked up by name later.
            ListLabelCodeDomHelper.AddOption(method, prefix, "LlOption.NoAutoPropertyCorrection", "1");

            System.Collections.Hashtable objectNames = new System.Collections.Hashtable();
            GenerateCode(method, prefix, ref objectNames);

            ListLabelCodeDomHelper.AddOption(method, prefix, "LlOption.NoAutoPropertyCorrection", "0");
        }

        internal virtual void GenerateCode(CodeMemberMethod method, string prefix, ref System.Collections.Hashtable objectNames)
        {
            string name = "";

            // An empty collection emits no Clear() call. The member reference on the prefix yields
            // "prefix.Clear()".
            if (this.Count > 0)
            {
                CodeExpression expression = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), "Clear()");
                method.Statements.Add(expression);
            }
  
            System.Collections.IEnumerator enumerator = this.GetEnumerator();
            object parameter = null;

            while (enumerator.MoveNext())
            {
                DomItem item = (DomItem)enumerator.Current;
                name = ListLabelCodeDomHelper.GetObjectName(item, ref objectNames, true);

                // arguments for declaration of variables
                CodeExpressionCollection initializers = null;

                // Project parameters get their Name as a constructor argument. This list is
                // replaced if one of the later kinds also matches.
                if (item.ToString().IndexOf("ProjectParameter") != -1)
                {
                    parameter = item.GetProperty("Name", true);
                    initializers = new CodeExpressionCollection();
                    CodePrimitiveExpression primitiveExpression = new CodePrimitiveExpression();
                    primitiveExpression.Value = parameter;
                    
                    initializers.Add(primitiveExpression);
                }

                CodeVariableDeclarationStatement variable = null;

                // Item kinds are recognised by searching the item's ToString text. Chart kinds get
                // two constructor arguments: LlChartType.<engine> taken from the chart definition,
                // and the prefix.
                if (item.ToString().IndexOf("SubItemChart") > 0)
                {
                    SubItemChart temp = (SubItemChart)item;
                    CodeExpression chartType = new CodeFieldReferenceExpression(
                        new CodeTypeReferenceExpression("LlChartType"), Helper.SafeChartTypeCast(temp.Definition.ChartEngine).ToString());
                    initializers = new CodeExpressionCollection();
                    initializers.Add(chartType);
                    CodeSnippetExpression codeSnippetExpression = new CodeSnippetExpression(prefix);
                    initializers.Add(codeSnippetExpression);

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, initializers);
                }
                else if (item.ToString().IndexOf("ObjectGauge") > 0)
                {
                    ObjectGauge temp = (ObjectGauge)item;
                    CodeExpression gaugeType = new CodeFieldReferenceExpression(
                        new CodeTypeReferenceExpression("LlDomGaugeType"), Helper.SafeDomGaugeTypeCast(temp.Definition).ToString());
                    initializers = new CodeExpressionCollection();
                    initializers.Add(gaugeType);
                    CodeSnippetExpression codeSnippetExpression = new CodeSnippetExpression(prefix);
                    initializers.Add(codeSnippetExpression);

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, initializers);
                }
                else if (item.ToString().IndexOf("TableFieldChart") > 0)
                {
                    TableFieldChart temp = (TableFieldChart)item;
                    CodeExpression chartType = new CodeFieldReferenceExpression(
                        new CodeTypeReferenceExpression("LlChartType"), Helper.SafeChartTypeCast(temp.Definition.ChartEngine).ToString());
                    initializers = new CodeExpressionCollection();
                    initializers.Add(chartType);
                    CodeSnippetExpression codeSnippetExpression = new CodeSnippetExpression(prefix);
                    initializers.Add(codeSnippetExpression);

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, initializers);
                }
                else if (item.ToString().Contains("ObjectChart"))
                {
                    ObjectChart temp = (ObjectChart)item;
                    CodeExpression chartType = new CodeFieldReferenceExpression(
                        new CodeTypeReferenceExpression("LlChartType"), Helper.SafeChartTypeCast(temp.Definition.ChartEngine).ToString());
                    initializers = new CodeExpressionCollection();
                    initializers.Add(chartType);
                    CodeSnippetExpression codeSnippetExpression = new CodeSnippetExpression(prefix);
                    initializers.Add(codeSnippetExpression);

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, initializers);
                }
                else if (item.ToString().IndexOf("TableFieldGauge") > 0)
                {
                    TableFieldGauge temp = (TableFieldGauge)item;
                    CodeExpression gaugeType = new CodeFieldReferenceExpression(
                        new CodeTypeReferenceExpression("LlDomGaugeType"), Helper.SafeDomGaugeTypeCast(temp.Definition).ToString());
                    initializers = new CodeExpressionCollection();
                    initializers.Add(gaugeType);
                    CodeSnippetExpression codeSnippetExpression = new CodeSnippetExpression(prefix);
                    initializers.Add(codeSnippetExpression);

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, initializers);
                }
                else if (item.ToString().IndexOf("DesignerObject") > 0)
                {
                    // The raw Name property is spliced into the argument text. When it is missing
                    // or empty, the literal "" is used, giving arguments such as "" followed by
                    // the prefix.
                    var strName = "";

                    if (item.PropertyExists("Name")) strName = item.GetProperty("Name", true);
                    if (String.IsNullOrEmpty(strName)) strName = "\"\"";

                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, strName + "," + prefix, initializers);
                }
                else
                {
                    // All other items get the prefix as the constructor argument, plus the
                    // project-parameter initializer if one was built above.
                    variable = ListLabelCodeDomHelper.DeclareVariables(item.GetType().ToString(), name, prefix, initializers);
                }

                if (variable != null)
                {
                    method.Statements.Add(variable);
                }
                
                if (item != null)
                {
                    // Each item then writes its own property code against the variable name
                    // assigned to it above.
                    item.GenerateCode(method, name, objectNames);
                }
            }
        }

        protected virtual void InitializeInternalList(DomCollectionBase<T> source)
        {
            for (int i = 0; i < source.Count; i++)
            {
                // Creates one blank native child per source item, of the same internal type and in
                // the same order.
                NewItem(i, source.GetItem(i).InternalObjectType);
            }
        }   

        protected virtual void SynchronizeList(DomCollectionBase<T> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            for (int i = 0; i < source.Count; i++)
            {
                // Relies on both lists having the same order and at least source.Count items,
                // which the two steps before it set up.
                GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
            }
        }  

        /// <summary>
        /// Copies one objects contents to another.
        /// </summary>
        /// <param name="source">Source object that will be copied</param>
        /// <param name="forceSaveInvalidFormula">If set to True InvalidFormula properties will be saved</param>
        public void CopyFrom(DomCollectionBase<T> source, bool forceSaveInvalidFormula = false)
        {
            // Never copies internal ids.
            CopyFrom(source, false, forceSaveInvalidFormula);
        }

        /// <summary>
        /// Copies one objects contents to another.
        /// </summary>
        /// <param name="source">Source object that will be copied</param>
        /// <param name="overwriteInternalId">Copies internal id as well. Note that this should not be used unless you really know, what you are doing</param>
        /// <param name="forceSaveInvalidFormula">If set to True InvalidFormula properties will be saved</param>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public virtual void CopyFrom(DomCollectionBase<T> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            // The order matters: InitializeList can only wrap children once they exist, and
            // SynchronizeList reads the rebuilt list.
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            if (this.Count != 0)
                this.Clear();

            InitializeInternalList(source);
            InitializeList();
            SynchronizeList(source, overwriteInternalId, forceSaveInvalidFormula);
        }

        /// <summary>
        /// Appends copies of the source items instead of replacing the existing ones.
        /// </summary>
        public virtual void ImportFrom(DomCollectionBase<T> source, bool forceSaveInvalidFormula = false)
        {
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            int maxCount = this.Count;

            for (int i = 0; i < source.Count; i++)
            {
                // Each new wrapper is created from the source item's runtime type with this
                // collection as its only constructor argument. The copy loop below expects these
                // new items at indices from maxCount onward.
                Activator.CreateInstance(source.Items[i].GetType(), new object[] { this });
            }

            for (int i = 0; i < source.Count; i++)
            {
                // With 3 existing items and 2 source items, source items 0 and 1 are copied into
                // positions 3 and 4.
                GetItem(i + maxCount).CopyFrom(source.GetItem(i), forceSaveInvalidFormula);
            }
        }
    }

}
