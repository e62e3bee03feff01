/*
 * Keeps a list of sub item wrappers that mirrors the children of one DOM node and picks the
 * concrete wrapper class for each child from its object type. For "Table" children, the
 * "Subreport.Linked" property and the table id further choose between SubItemSubReport,
 * SubItemStaticTable and SubItemTable. InitializeList rebuilds the list, either from the
 * ghost-mode collection map or from the node's live children. CopyFrom first creates empty
 * children of matching internal types, seeding the properties InitializeList dispatches on. It
 * then rewraps them and copies contents pairwise by index.
 */
namespace evrilix.Reporting.Dom 
{
    /// <summary>
    /// Defines a collection of SubItemCore objects.
    /// </summary>
    /// <seealso cref="SubItemCore"/>
    public class CollectionSubItemCoreBase : DomCollectionBase<SubItemCore>
    {
        internal CollectionSubItemCoreBase() : base()
        {
        }

        internal CollectionSubItemCoreBase(DomItem item) : base(item)
        {
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void CopyFrom(DomCollectionBase<SubItemCore> source, bool overwriteInternalId, bool forceSaveInvalidFormula=false)
        {
            // Both collections must be of exactly the same type, otherwise an
            // LL_InvalidOperation_Exception is raised before anything is changed.
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            // Clear goes through the base RemoveItem, so the existing native sub objects are
            // deleted as well, not just their wrappers.
            if (this.Count != 0)
                this.Clear();

            for (int i = 0; i < source.Count; i++)
            {
                DomItem sourceItem = source.GetItem(i);
                // Creates a blank native child at the same position with the source's internal
                // type, so that index i refers to matching items in both collections for the copy
                // pass below.
                DomItem newItem = NewItem(i, sourceItem.InternalObjectType);
                // InitializeList treats a "Table" child with Subreport.Linked set to true as a
                // subreport, so this flag makes the copy come back wrapped as SubItemSubReport.
                if (sourceItem as SubItemSubReport != null)
                {
                    newItem.SetProperty("Subreport.Linked", "True");
                }

                // The table id is seeded now because InitializeList compares it with
                // "LLStaticTable" to choose the wrapper. A source without that property raises
                // LL_UnknownProperty_Exception, which is ignored so the item is still created.
                try
                {
                    newItem.SetProperty("TableID", sourceItem.GetProperty("TableID", true));
                }
                catch (LL_UnknownProperty_Exception)
                { }
            }

            // Wraps the freshly created children; the contents are copied only after this, because
            // GetItem reads the rebuilt managed list.
            InitializeList();

            for (int i = 0; i < source.Count; i++)
            {
                GetItem(i).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
            }
        }

        internal override void InitializeList()
        {
            Clear();
            // In ghost mode the children come from GhostModeCollectionMap rather than from the
            // node's native item count.
            if (DomItem.IsGhostMode)
            {
                var count = DomItem.GhostModeCollectionMap.Count;
                for (int i = 0; i < count; i++)
                {
                    SubItemCore temp = new SubItemCore(string.Empty, DomItem.GhostModeCollectionMap[i]);
                    switch (temp.ObjectType)
                    {
                        case "Table":
                            // The comparison ignores case through ToUpperInvariant, so "True" and
                            // "true" both select a subreport wrapper.
                            if (temp.PropertyExists("Subreport.Linked") && temp.GetProperty("Subreport.Linked", true).ToUpperInvariant() == "TRUE")
                            {
                                temp = new SubItemSubReport(DomItem.GhostModeCollectionMap[i]);
                                break;
                            }
                            // This wrapper is built only to read TableId; it is discarded once the
                            // concrete class is chosen.
                            var tb = new SubItemTableBase(DomItem.GhostModeCollectionMap[i]);
                            if (tb.TableId == "LLStaticTable")
                            {
                                temp = new SubItemStaticTable(DomItem.GhostModeCollectionMap[i]);
                                break;
                            }
                            temp = new SubItemTable(DomItem.GhostModeCollectionMap[i]);
                            break;
                        case "Crosstab":
                            temp = new SubItemCrosstab(DomItem.GhostModeCollectionMap[i]);
                            break;
                        case "Chart":
                            temp = new SubItemChart(DomItem.GhostModeCollectionMap[i]);
                            break;
                        case "Gantt":
                            temp = new SubItemGanttChart(DomItem.GhostModeCollectionMap[i]);
                            break;
                        case "Subreport":
                            temp = new SubItemSubReport(DomItem.GhostModeCollectionMap[i]);
                            break;
                        // Any unrecognised object type still gets a generic SubItemBase, so every
                        // child is represented in the list.
                        default:
                            temp = new SubItemBase(string.Empty, DomItem.GhostModeCollectionMap[i]);
                            break;
                    }

                    Insert(i, temp);
                }
            }
            else
            {
                var count = DomItem.ItemCount;
                for (int i = 0; i < count; i++)
                {
                    SubItemCore temp = new SubItemCore(string.Empty, DomItem[i]);

                    switch (temp.ObjectType)
                    {
                        case "Table":
                            if (temp.PropertyExists("Subreport.Linked") && temp.GetProperty("Subreport.Linked", true).ToUpperInvariant() == "TRUE")
                            {
                                temp = new SubItemSubReport(DomItem[i]);
                                break;
                            }
                            var tb = new SubItemTableBase(DomItem[i]);
                            if (tb.TableId == "LLStaticTable")
                            {
                                temp = new SubItemStaticTable(DomItem[i]);
                                break;
                            }
                            temp = new SubItemTable(DomItem[i]);
                            break;
                        case "Crosstab":
                            temp = new SubItemCrosstab(DomItem[i]);
                            break;
                        case "Chart":
                            temp = new SubItemChart(DomItem[i]);
                            break;
                        case "Gantt":
                            temp = new SubItemGanttChart(DomItem[i]);
                            break;
                        case "Subreport":
                            temp = new SubItemSubReport(DomItem[i]);
                            break;
                        default:
                            temp = new SubItemBase(string.Empty, DomItem[i]);
                            break;
                    }

                    Insert(i, temp);
                }
            }
        }

        /// <summary>
        /// Linear scan by Name that returns the first match, or null when no item has that name.
        /// </summary>
        private SubItemCore GetItem(string itemName)
        {
            foreach (SubItemCore t in this)
            {
                if (t.Name == itemName) return t;
            }
            return null;
        }

        /// <summary>
        /// Returns the item "itemName" from the collection.
        /// </summary>
        /// <param name="itemName">Name of the object</param>
        public SubItemCore this[string itemName]
        {
            get { return GetItem(itemName); }
        }

        #region "Methods"
        /// <summary>
        /// Adds a new table object to the collection.
        /// </summary>
        /// <returns>The new table object</returns>
        /// <seealso cref="SubItemTable"/>
        public SubItemTable AddNewTable()
        {
            return new SubItemTable(this);
        }


        /// <summary>
        /// Adds a new static table object to the collection.
        /// </summary>
        /// <returns>The new table object</returns>
        /// <seealso cref="SubItemStaticTable"/>
        public SubItemStaticTable AddNewStaticTable()
        {
            return new SubItemStaticTable(this);
        }

        /// <summary>
        /// Adds a new sub report object to the collection.
        /// </summary>
        /// <returns>The new sub report object</returns>
        /// <seealso cref="SubItemSubReport"/>
        public SubItemSubReport AddNewSubReport()
        {
            return new SubItemSubReport(this);
        }
        #endregion
    }
}
