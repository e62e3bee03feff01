using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a stacked and relative normalized 2D line chart.
    /// </summary>
    public class PropertyChartEngineLineStackedRelative : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineStackedRelative() : base(LlChartType.LineStackedRelative) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineStackedRelative"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineLineStackedRelative(PropertyChartEngineBase item) : base(LlChartType.LineStackedRelative, item) { }
        #endregion
    }
}
