using System;
using System.Linq;
using System.Drawing;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Object for paragraphs within project structure.
    /// </summary>
    public class Paragraph : DomItem, IDomItemWithConditionalFormatter, IDomItemWithOutputFormatter
    {
        private CollectionConditionalFormatterItems _conditionalFormatter;

        /// <summary>
        /// This constructor is internally used to create a new paraph that can be created by cast.
        /// </summary>
        internal Paragraph() : base() { }

        internal Paragraph(DomItem item) : base(item) { }

        protected void Initialize(CollectionParagraphs paragraphCollection, int index)
        {
            DomItem handleItem = paragraphCollection.NewItem(index);

            domHandle = handleItem.Handle;

            SetParentComponent(handleItem.Parent);

            paragraphCollection.Insert(index, this);
        }

        /// <summary>
        /// Creates a new paragraph and adds it to the collection.
        /// </summary>
        /// <param name="paragraphCollection">Collection of paragraphs.</param>
        public Paragraph(CollectionParagraphs paragraphCollection)
            : base(paragraphCollection.DomItem, IntPtr.Zero)
        {
            Initialize(paragraphCollection, paragraphCollection.Count);
        }

        /// <summary>
        /// Creates a new paragraph and adds it to the collection at a specific index.
        /// </summary>
        /// <param name="paragraphCollection">Collection of paragraphs.</param>
        /// <param name="index">Index of the new paragraph in the collection.</param>
        public Paragraph(CollectionParagraphs paragraphCollection, int index)
            : base(paragraphCollection.DomItem, IntPtr.Zero)
        {
            Initialize(paragraphCollection, index);
        }

        /// <summary>
        /// Gets or sets whether to adjust space between characters to fit the paragraph to the defined box width.
        /// </summary>
        /// <value>
        /// Whether to adjust space between characters to fit the paragraph to the defined box width.
        /// </value>
		public string Adjusted
		{
			get { return GetProperty(nameof(Adjusted), true); }
			set { SetProperty(nameof(Adjusted), value); }
		}

        /// <summary>
        /// Gets or sets alignment of the paragraph.
        /// </summary>
        /// <value>
        /// Alignment of the paragraph.
        /// </value>
		public string Alignment
		{
            get { return GetProperty(nameof(Alignment), true); }
            set { SetProperty(nameof(Alignment), value); }
		}

		/// <summary>
		/// Gets or sets the condition for the paragraph.
		/// </summary>
		/// <value>
		/// Condition for the paragraph.
		/// </value>
		public string Condition
		{
			get { return GetProperty(nameof(Condition)); }
			set { SetProperty(nameof(Condition), value); }
		}


		/// <summary>
		/// Gets or sets the text contents of the paragraph.
		/// </summary>
		/// <value>
		/// Text contents of the paragraph.
		/// </value>
		public string Contents
		{
			get { return GetProperty(nameof(Contents)); }
            set { SetProperty(nameof(Contents), value); }
		}

        /// <summary>
        /// Gets the extended font object.
        /// </summary>
        /// <value>
        /// Extended font object.
        /// </value>
		public PropertyFontExt Font
		{
			get { return new PropertyFontExt(GetObject(nameof(Font))); }
		}

        /// <summary>
        /// Gets the conditional formatter collection object.
        /// </summary>
        /// <value>
        /// Conditional formatter collection object.
        /// </value>
		public CollectionConditionalFormatterItems ConditionalFormatter
		{
			get {
                if (_conditionalFormatter == null)
                {
					_conditionalFormatter = new CollectionConditionalFormatterItems(GetObject("ConditionalFormatter"));
					_conditionalFormatter.InitializeList();
                }

				return _conditionalFormatter;
			}
		}

		/// <summary>
		/// Gets or sets the line spacing.
		/// </summary>
		/// <value>
		/// Line spacing.
		/// </value>
		public string LineSpacing
		{
			get { return GetProperty(nameof(LineSpacing)); }
			set { SetProperty(nameof(LineSpacing), value); }
		}

        /// <summary>
        /// Gets settings for defining how line breaks and word wraps are founded while creating a paragraph.
        /// </summary>
        /// <value>
        /// Settings for defining how line breaks and word wraps are founded while creating a paragraph.
        /// </value>
        public PropertyParagraphWrapping Wrapping
        {
            get { return new PropertyParagraphWrapping(GetObject(nameof(Wrapping))); }
        }

        /// <summary>
        /// Gets or sets the value output formatter for the paragraph.
        /// </summary>
        /// <value>
        /// Text value output formatter for the paragraph.
        /// </value>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get { return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject(nameof(OutputFormatter)))); }
			internal set { ReplaceObject(nameof(OutputFormatter), value); }
        }

        /// <summary>
        /// Gets or sets whether to remove double spaces between words when output.
        /// </summary>
        /// <value>
        /// Whether to remove double spaces between words when output.
        /// </value>
        public string OptimizeSpaces
        {
            get { return GetProperty(nameof(OptimizeSpaces)); }
            set { SetProperty(nameof(OptimizeSpaces), value); }
		}

        /// <summary>
        /// Gets or sets the spacing between this paragraph and the next one.
        /// </summary>
        /// <value>
        /// Spacing between this paragraph and the next one.
        /// </value>
		public string ParagraphSpacing
		{
            get { return GetProperty(nameof(ParagraphSpacing)); }
            set { SetProperty(nameof(ParagraphSpacing), value); }
        }

        /// <summary>
        /// Gets or sets the alignment of the next tab symbol/marker.
        /// </summary>
        /// <value>
        /// Alignment of the next tab symbol/marker.
        /// </value>
        public string TabAlignment
        {
            get { return GetProperty(nameof(TabAlignment)); }
            set { SetProperty(nameof(TabAlignment), value); }
		}

        /// <summary>
        /// Gets or sets the position of the next tab symbol/marker.
        /// </summary>
        /// <value>
        /// Position of the next tab symbol/marker.
        /// </value>
        public string TabPosition
        {
            get { return GetProperty(nameof(TabPosition)); }
            set { SetProperty(nameof(TabPosition), value); }
        }
        
        /// <summary>
        /// Gets or sets whether the paragraph will be marked as an object that cannot be deleted.
        /// </summary>
        /// <value>
        /// Whether the paragraph will be marked as an object that cannot be deleted.
        /// </value>
        public string Unerasable
        {
			get { return GetProperty(nameof(Unerasable)); }
			set { SetProperty(nameof(Unerasable), value); }
		}
    }
}
