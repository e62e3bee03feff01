namespace evrilix.Reporting.Dom 
{
    /// <summary>
    /// Defines a collection of table lines of kind "data".
    /// </summary>
    public class CollectionTableLinesData : CollectionTableLinesTBase<TableLineData>
    {
        internal CollectionTableLinesData(DomItem item) : base(item)
        {
        }

        internal override void InitializeList()
        {
            this.Clear();
            if (DomItem.IsGhostMode)
            {
                var count = DomItem.GhostModeCollectionMap.Count;
                for (int i = 0; i < count; i++)
                {
                    Insert(i, new TableLineData(DomItem.GhostModeCollectionMap[i]));
                }
            }
            else
            {
                var count = DomItem.ItemCount;
                TableLineData temp;
                for (int i = 0; i < count; i++)
                {
                    temp = new TableLineData(DomItem[i]);
                    Insert(i, temp);
                }
            }
        }

        #region "Methods"
        /// <summary>
        /// Adds a new data line to the collection.
        /// </summary>
        /// <returns>The new data line object</returns>
        /// <seealso cref="TableLineData"/>
        public TableLineData AddNew()
        {
            return new TableLineData(this);
        }
        #endregion
    }
}
