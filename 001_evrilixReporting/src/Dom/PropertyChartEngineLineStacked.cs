using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a stacked 2D line chart.
    /// </summary>
    public class PropertyChartEngineLineStacked : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineStacked() : base(LlChartType.LineStacked) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineStacked"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineLineStacked(PropertyChartEngineBase item) : base(LlChartType.LineStacked, item) { }
        #endregion
    }
}
