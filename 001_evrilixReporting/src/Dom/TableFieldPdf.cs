/*
 * Represents a PDF column of type "PDF", exposing its definition, its height and its
 * picture-export flag.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldPdf : TableFieldBase
    {
        internal TableFieldPdf() : base("PDF")
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldPdf(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldPdf(CollectionTableFieldBases itemCollection, int index) : base("PDF", itemCollection, index)
        {
        }
        internal TableFieldPdf(DomItem item) : base("PDF", item)
        {
        }

        /// <summary>
        /// Builds a new wrapper around the Definition object on each read.
        /// </summary>
        public PropertyPdfDefinition Definition => new PropertyPdfDefinition(GetObject("Definition"));
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
    }
}
