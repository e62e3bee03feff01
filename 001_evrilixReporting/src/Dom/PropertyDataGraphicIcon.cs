/*
 * Wraps a DOM item that describes one icon of a data graphic, mapping each string property
 * straight to the DOM property of the same name.
 */
namespace evrilix.Reporting.Dom
{
    public class PropertyDataGraphicIcon : DomItem
    {
        internal PropertyDataGraphicIcon(DomItem item) : base(item) { }

        public string Alignment { get => GetProperty("Alignment"); set => SetProperty("Alignment", value); }
        public string AlignmentVertical { get => GetProperty("AlignmentVertical"); set => SetProperty("AlignmentVertical", value); }
        public string Condition { get => GetProperty("Condition"); set => SetProperty("Condition", value); }
        public string Height { get => GetProperty("Height"); set => SetProperty("Height", value); }
        public string Icon { get => GetProperty("Icon"); set => SetProperty("Icon", value); }
        /// <summary>
        /// Builds a new wrapper around the IconRanges child on every read, so two reads give
        /// distinct objects over the same DOM data.
        /// </summary>
        public PropertyIconRanges IconRanges => new PropertyIconRanges(GetObject("IconRanges"));
    }
}
