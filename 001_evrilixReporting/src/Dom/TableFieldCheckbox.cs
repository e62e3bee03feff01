/*
 * Represents a checkbox column with the object type "LLX:LLCheckbox", which is either created in a
 * field collection or wrapped around an existing item.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldCheckbox : TableFieldBase
    {
        internal TableFieldCheckbox() : base("LLX:LLCheckbox")
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldCheckbox(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldCheckbox(CollectionTableFieldBases itemCollection, int index) : base("LLX:LLCheckbox", itemCollection, index)
        {
        }
        internal TableFieldCheckbox(DomItem item) : base("LLX:LLCheckbox", item)
        {
        }
        
        /// <summary>
        /// Each read wraps the Definition object anew, so the returned objects are not shared
        /// between reads.
        /// </summary>
        public PropertyCheckboxDefinition Definition => new PropertyCheckboxDefinition(GetObject("Definition"));
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
    }
}
