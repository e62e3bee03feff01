/*
 * Serves as the common base for table columns, binding a wrapper either to a new DOM item created
 * in a field collection or to an existing item. Reads and writes go by property name through the
 * inherited DomItem accessors, and child objects are wrapped anew on each read.
 */
namespace evrilix.Reporting.Dom
{
    public class TableField : DomItem
    {
        /// <summary>
        /// Sets only the object type; no DOM handle is attached by this constructor.
        /// </summary>
        internal TableField(string objectType)
        {
            this.InternalObjectType = objectType;
        }

        /// <summary>
        /// Creates the DOM item in the collection at index, adopts its handle and parent, then
        /// inserts this wrapper at the same position; NewItem must come first because the handle is
        /// taken from the item it returns.
        /// </summary>
        protected TableField(string objectType, CollectionTableFieldBases itemCollection, int index)
        {
            DomItem tmpItem = itemCollection.NewItem(index, objectType);
            this.domHandle = tmpItem.Handle;
            SetParentComponent(tmpItem.Parent);
            itemCollection.Insert(index, this);
            this.InternalObjectType = objectType;
        }

        internal TableField(string objectType, DomItem item) : base(item)
        {
            this.InternalObjectType = objectType;
        }

        internal void RenderAsSvg(string fileName)
        {
            // Passes this item's DOM handle and the target file name to the native render call.
            LlCore.LlDomRenderObject(this.Handle, fileName);
        }

        public string Condition { get => GetProperty("Condition"); set => SetProperty("Condition", value); }
        public PropertyFillingWithBitmap Filling => new PropertyFillingWithBitmap(GetObject("Filling"));
        public string Name { get => GetProperty("Name"); set => SetProperty("Name", value); }
        internal string ObjectType => GetProperty("ObjectType");
        public PropertyFrameExt Frame => new PropertyFrameExt(GetObject("Frame"));
        public string Width { get => GetProperty("Width"); set => SetProperty("Width", value); }
        public CollectionDrillDownLinks DrillDownLinks
        {
            get
            {
                // Returns null instead of throwing when the item has no DrillDownLinks property.
                try { var tmp = new CollectionDrillDownLinks(GetObject("DrillDownLinks")); tmp.InitializeList(); return tmp; }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }
        /// <summary>
        /// Reads ObjectTypeLLX only when ObjectType is exactly "LLX"; for any other type, such as
        /// "Text", it returns an empty string without touching the DOM again.
        /// </summary>
        internal string ObjectTypeLLX { get { if (ObjectType == "LLX") return this.GetProperty("ObjectTypeLLX"); else return string.Empty; } }
    }
}
