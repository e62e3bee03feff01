namespace evrilix.Reporting.Dom 
{
    /// <summary>Defines a collection of Paragraph objects.
    /// </summary>
    /// <seealso cref="Paragraph"/>
    public class CollectionParagraphs : DomCollectionBase<Paragraph>
    {
        internal CollectionParagraphs() : base()
        {}

        internal CollectionParagraphs(DomItem item) : base(item)
        {
        }

        #region "Methods"
        /// <summary>
        /// Adds a new paragraph to the collection.
        /// </summary>
        /// <returns>The new paragraph object</returns>
        /// <seealso cref="Paragraph"/>
        public Paragraph AddNew()
        {
            return new Paragraph(this);
        }
        #endregion
    }
}
