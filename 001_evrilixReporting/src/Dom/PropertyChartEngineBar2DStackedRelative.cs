using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a stacked and relative normalized 2D bar chart.
    /// </summary>
    public class PropertyChartEngineBar2DStackedRelative : PropertyChartEngineBar2DBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar2DStackedRelative() : base(LlChartType.Bar2DStackedRelative) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar2DStackedRelative"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar2DStackedRelative(PropertyChartEngineBase item) : base(LlChartType.Bar2DStackedRelative, item) { }
        #endregion
    }
}
