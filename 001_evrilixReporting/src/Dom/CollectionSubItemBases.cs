namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines a collection of sub items.
    /// </summary>
    /// <seealso cref="SubItemBase"/>
    public class CollectionSubItemBases : CollectionSubItemCoreBase
    {
        internal CollectionSubItemBases() : base()
        {
        }

        internal CollectionSubItemBases(DomItem item) : base(item)
        {
        }

        #region "Methods"

        /// <summary>
        /// Adds a new chart object to the collection.
        /// </summary>
        /// <param name="type">Type of the chart object</param>
        /// <returns>The new chart object</returns>
        /// <seealso cref="SubItemChart"/>
        public SubItemChart AddNewChart(LlChartType type)
        {
            return new SubItemChart(type, this);
        }

        /// <summary>
        /// Adds a new crosstab object to the collection.
        /// </summary>
        /// <returns>The new crosstab object</returns>
        /// <seealso cref="SubItemCrosstab"/>
        public SubItemCrosstab AddNewCrosstab()
        {
            return new SubItemCrosstab(this);
        }

        /// <summary>
        /// Adds a new gantt chart object to the collection.
        /// </summary>
        /// <returns>The new gantt chart object</returns>
        /// <seealso cref="SubItemGanttChart"/>
        public SubItemGanttChart AddNewGantt()
        {
            return new SubItemGanttChart(this);
        }
        #endregion
    }
}
