/*
 * Represents a text column of type "Text", with string settings, wrappers for font, alignment and
 * wrapping, an output formatter and a cached list of conditional formatters. Through the last two
 * properties it meets the conditional-formatter and output-formatter item interfaces.
 */
namespace evrilix.Reporting.Dom
{
    public class TableFieldText : TableFieldBase, IDomItemWithConditionalFormatter, IDomItemWithOutputFormatter
    {
        /// <summary>
        /// Cache for ConditionalFormatter; it stays null until the first read.
        /// </summary>
        CollectionConditionalFormatterItems _conditionalFormatter;

        internal TableFieldText() : base("Text")
        {
        }

        /// <summary>
        /// Appends by inserting at the collection's current Count.
        /// </summary>
        public TableFieldText(CollectionTableFieldBases itemCollection) : this(itemCollection, itemCollection.Count)
        {
        }

        public TableFieldText(CollectionTableFieldBases itemCollection, int index) : base("Text", itemCollection, index)
        {
        }
        internal TableFieldText(DomItem item) : base("Text", item)
        {
        }

        public string Adjusted { get => GetProperty("Adjusted"); set => SetProperty("Adjusted", value); }
        public string LineSpacing { get => GetProperty("LineSpacing"); set => SetProperty("LineSpacing", value); }

        /// <summary>
        /// Wraps the AlignmentHorizontal object anew on each read.
        /// </summary>
        public PropertyAlignmentHorizontal AlignmentHorizontal =>
            new PropertyAlignmentHorizontal(GetObject("AlignmentHorizontal"));

        public string AlignmentVertical { get => GetProperty("AlignmentVertical"); set => SetProperty("AlignmentVertical", value); }
        public string Contents { get => GetProperty("Contents"); set => SetProperty("Contents", value); }
        public string Direction { get => GetProperty("Direction"); set => SetProperty("Direction", value); }
        public string ExportAsPicture { get => GetProperty("ExportAsPicture"); set => SetProperty("ExportAsPicture", value); }
        public string FixedHeight { get => GetProperty("FixedHeight"); set => SetProperty("FixedHeight", value); }
        public PropertyFontExt Font => new PropertyFontExt(GetObject("Font"));
        public PropertyFieldWrapping Wrapping => new PropertyFieldWrapping(GetObject("Wrapping"));
        public string OptimizeSpaces { get => GetProperty("OptimizeSpaces"); set => SetProperty("OptimizeSpaces", value); }

        public PropertyOutputFormatterBase OutputFormatter
        {
            // Reading wraps the OutputFormatter object and passes it through
            // Helper.SafeFormatterCast; writing, which is allowed only inside the assembly,
            // replaces the whole DOM object with the given formatter.
            get => Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter")));
            internal set => ReplaceObject("OutputFormatter", value);
        }

        public CollectionConditionalFormatterItems ConditionalFormatter
        {
            get
            {
                // The collection is built and initialized on the first read only; later reads
                // return the same instance, so its list is not reloaded from the DOM.
                if (_conditionalFormatter == null)
                {
                    this._conditionalFormatter = new CollectionConditionalFormatterItems(GetObject("ConditionalFormatter"));
                    this._conditionalFormatter.InitializeList();
                }
                return this._conditionalFormatter;
            }
        }
    }
}
