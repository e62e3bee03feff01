/*
 * Adds to TableField the members shared by the concrete column types: animation settings, a link
 * URL and sort orders. The animation and sort-order reads give null when the item lacks the
 * object, instead of failing.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldBase : TableField
    {
        internal TableFieldBase(string objectType) : base(objectType)
        {
        }

        public TableFieldBase(string objectType, CollectionTableFieldBases itemCollection, int index) : base(objectType, itemCollection, index)
        {
        }

        public TableFieldBase(string objectType, DomItem item) : base(objectType, item)
        {
        }

        public PropertyAnimation Animation
        {
            get
            {
                // Returns null when the item has no Animation object.
                try { return new PropertyAnimation(GetObject("Animation")); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        public PropertyXhtmlAnimation XhtmlAnimation
        {
            get
            {
                // The DOM name read here is "HTMLAnimation", which differs from the C# property
                // name.
                try { return new PropertyXhtmlAnimation(GetObject("HTMLAnimation")); }
                catch (LL_UnknownProperty_Exception) { return null; }
            }
        }

        public string LinkUrl { get => GetProperty("LinkURL"); set => SetProperty("LinkURL", value); }

        //SortOrders ObjektList

        public PropertySortOrders SortOrders
        {
            get
            {
                // When GetObject returns null, SortOrders is null rather than a wrapper around
                // nothing.
                var tmp = GetObject("SortOrders", false);
                if (tmp == null) return null;
                return new PropertySortOrders(tmp);
            }
        }
    }
}
