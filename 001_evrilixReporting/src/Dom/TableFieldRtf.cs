/*
 * Represents a rich-text column of type "RTFText", with its contents, picture-export flag and
 * fixed height stored as strings.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldRtf : TableFieldBase
    {
        internal TableFieldRtf() : base("RTFText")
        {
        }

        public TableFieldRtf(CollectionTableFieldBases itemCollection, int index) : base("RTFText", itemCollection, index)
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldRtf(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldRtf(DomItem item) : base("RTFText", item)
        {
        }

        public string Contents { get => GetProperty("Contents"); set => SetProperty("Contents", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string FixedHeight { get => GetProperty("FixedHeight"); set => SetProperty("FixedHeight", value); }
    }
}
