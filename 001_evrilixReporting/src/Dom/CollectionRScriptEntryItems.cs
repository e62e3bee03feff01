namespace evrilix.Reporting.Dom
{

    /// <summary>Defines a collection of RScriptDataEntryItem objects.
    /// </summary>
    /// <seealso cref="RScriptDataEntryItem"/>
    public class CollectionRScriptEntryItems : DomCollectionBase<RScriptDataEntryItem>
    {

        internal CollectionRScriptEntryItems() : base()
        {
        }

        internal CollectionRScriptEntryItems(DomItem item) : base(item)
        {
        }

        #region "Methods"
        /// <summary>
        /// Adds a new item to the collection.
        /// </summary>
        /// <returns>The new entry item object</returns>
        /// <seealso cref="RScriptDataEntryItem"/>
        public RScriptDataEntryItem AddNew()
        {
            return new RScriptDataEntryItem(this);
        }
        #endregion
    }
}
