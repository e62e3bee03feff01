namespace evrilix.Reporting.Dom 
{
    /// <summary>
    /// Defines a base collection of all kind of table lines.
    /// </summary>
    public abstract class CollectionTableLinesTBase<T> : CollectionTableLinesBase where T : TableLineBase
    {
        internal CollectionTableLinesTBase(DomItem item)
            : base(item)
        {
        }

        public T this[string itemName]
        {
            get { return GetItem(itemName); }
        }

        /// <overloads>
        /// Overloaded.
        /// </overloads>
        /// <summary>
        /// Returns the table line "itemName" from the collection.
        /// </summary>
        /// <param name="itemName">Name of the line</param>
        private T GetItem(string itemName)
        {
            foreach (T t in this)
            {
                if (t.Name == itemName) return t;
            }
            return null;
        }
    }
}
