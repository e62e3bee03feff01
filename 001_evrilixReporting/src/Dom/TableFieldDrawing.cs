/*
 * Represents a drawing column of type "Drawing", with string settings for alignment, contents,
 * height, aspect handling and picture export, each mapped to a DOM property by name.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldDrawing : TableFieldBase
    {
        internal TableFieldDrawing() : base("Drawing")
        {
        }

        public TableFieldDrawing(CollectionTableFieldBases itemCollection, int index) : base("Drawing", itemCollection, index)
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldDrawing(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldDrawing(DomItem item) : base("Drawing", item)
        {
        }

        public string DrawingAlignment
        {
            get => GetProperty("DrawingAlignment");
            set => SetProperty("DrawingAlignment", value);
        }

        public string Contents { get => GetProperty("Contents"); set => SetProperty("Contents", value); }
        /// <summary>
        /// The C# name differs from the stored one: reads and writes go to the DOM property
        /// "DwgSaveAsJPEG".
        /// </summary>
        public string SaveAsPictureType { get => GetProperty("DwgSaveAsJPEG"); set => SetProperty("DwgSaveAsJPEG", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        public string Isotropic { get => GetProperty("Isotropic"); set => SetProperty("Isotropic", value); }
    }
}
