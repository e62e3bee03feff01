/*
 * Defines two column types built on extension objects: an HTML column with the fixed type
 * "LLX:LlHTMLObject", and a general extension column whose type is "LLX:" followed by an object
 * name the caller supplies. Each type can be created bare, created in a field collection at an
 * index or at the end, or wrapped around an existing DOM item.
 */
namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Html
    /// </summary>
    public class TableFieldHtml : TableFieldBase
    {
        internal TableFieldHtml() : base("LLX:LlHTMLObject")
        {
        }

        public TableFieldHtml(CollectionTableFieldBases itemCollection, int index) : base("LLX:LlHTMLObject", itemCollection, index)
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldHtml(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldHtml(DomItem item) : base("LLX:LlHTMLObject", item)
        {
        }

        public string Contents { get => GetProperty("Contents"); set => SetProperty("Contents", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string ContentType { get => GetProperty("ContentType"); set => SetProperty("ContentType", value); }
        public string FitToObject { get => GetProperty("FitToObject"); set => SetProperty("FitToObject", value); }
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
    }

    /// <summary>
    /// ExtensionObjects
    /// </summary>
    public class TableFieldExtensionObject : TableFieldBase
    {
        /// <summary>
        /// With the objectName "MyObject", the stored type becomes "LLX:MyObject"; the name is not
        /// checked, so an empty name gives just "LLX:".
        /// </summary>
        internal TableFieldExtensionObject(string objectName) : base("LLX:" + objectName)
        {
        }

        public TableFieldExtensionObject(string objectName, CollectionTableFieldBases itemCollection, int index) : base("LLX:" + objectName, itemCollection, index)
        {
        }

        /// <summary>
        /// Passes the raw objectName on to the indexed constructor, which adds the "LLX:" prefix,
        /// so the prefix is applied only once.
        /// </summary>
        public TableFieldExtensionObject(string objectName, CollectionTableFieldBases itemCollection) : this(objectName, itemCollection, itemCollection.Count)
        {
        }
        internal TableFieldExtensionObject(string objectName, DomItem item) : base("LLX:" + objectName, item)
        {
        }

        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
    }
}
