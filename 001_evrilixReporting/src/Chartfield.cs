namespace evrilix.Reporting
{
    /// <summary>Represents a chart field.</summary>
    public class ChartField: Element
    {
        #region Constructor

        internal ChartField(ListLabel ll, string name, object value)
            : base(ll, name, value)
        {
        }

        #endregion


        #region Methods

        /// <summary>Defines whether this chart field is used in the list.</summary>
        /// <returns>Returns true if the chart field occurs in the list, false otherwise.</returns>
        /// <remarks>A chart field is only added to a list if used in the list.</remarks>
        public override bool IsUsed()
        {
            return m_LL.Core.LlPrintIsChartFieldUsed(m_Name);
        }

        #endregion
    }
}
