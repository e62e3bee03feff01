/*
 * Represents a nested table column of type "SubTableList". Its sub-items collection is built and
 * initialized on first access and then kept, so every later read returns the same instance.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldTable : TableFieldBase
    {
        /// <summary>
        /// Cache for SubItems: null until the first read, then shared by every later read.
        /// </summary>
        CollectionSubItemCoreBase subItemCollection;

        internal TableFieldTable() : base("SubTableList")
        {
        }

        public TableFieldTable(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldTable(CollectionTableFieldBases itemCollection, int index) : base("SubTableList", itemCollection, index)
        {
        }
        internal TableFieldTable(DomItem item) : base("SubTableList", item)
        {
        }

        public CollectionSubItemCoreBase SubItems
        {
            get
            {
                // Builds and initializes the collection only once, so changes made through one
                // reference stay visible through later reads.
                if (subItemCollection == null)
                {
                    this.subItemCollection = new CollectionSubItemCoreBase(GetObject("SubItems"));
                    this.subItemCollection.InitializeList();
                }
                return this.subItemCollection;
            }
        }
        /// <summary>
        /// Both accessors tolerate items without ReservedMinHeight: reads give an empty string and
        /// writes are dropped.
        /// </summary>
        public string ReservedMinHeight { get { try { return this.GetProperty("ReservedMinHeight"); } catch (LL_UnknownProperty_Exception) { return string.Empty; } } set { try { SetProperty("ReservedMinHeight", value); } catch (LL_UnknownProperty_Exception) { }; } }
    }
}
