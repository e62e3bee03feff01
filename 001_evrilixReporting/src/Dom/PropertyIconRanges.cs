/*
 * Wraps the icon ranges of a data graphic icon: two string settings plus the list of range items.
 */
namespace evrilix.Reporting.Dom
{
    public class PropertyIconRanges : DomItem
    {
        internal PropertyIconRanges(DomItem item) : base(item) { }

        public string Automatic { get => GetProperty("Automatic"); set => SetProperty("Automatic", value); }
        public string AbsoluteValues { get => GetProperty("AbsoluteValues"); set => SetProperty("AbsoluteValues", value); }
        /// <summary>
        /// Each read creates and initializes a fresh collection; it is not cached the way
        /// TableFieldTable caches SubItems.
        /// </summary>
        public CollectionIconRangeItems List { get { var tmp = new CollectionIconRangeItems(GetObject("List")); tmp.InitializeList(); return tmp; } }
    }
}
