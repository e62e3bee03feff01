/*
 * Represents a data graphic column of type "DataGraphic" and exposes its fixed height, its
 * picture-export flag and its definition.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldDataGraphic : TableFieldBase
    {
        internal TableFieldDataGraphic() : base("DataGraphic")
        {
        }

        /// <summary>
        /// Inserting at itemCollection.Count appends the field; for example, a collection holding 3
        /// fields gets the new one at index 3.
        /// </summary>
        public TableFieldDataGraphic(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldDataGraphic(CollectionTableFieldBases itemCollection, int index) : base("DataGraphic", itemCollection, index)
        {
        }
        internal TableFieldDataGraphic(DomItem item) : base("DataGraphic", item)
        {
        }

        public string FixedHeight { get => GetProperty("FixedHeight"); set => SetProperty("FixedHeight", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        /// <summary>
        /// Each read returns a fresh wrapper around the Definition object.
        /// </summary>
        public PropertyDataGraphicDefinition Definition => new PropertyDataGraphicDefinition(GetObject("Definition"));
    }
}
