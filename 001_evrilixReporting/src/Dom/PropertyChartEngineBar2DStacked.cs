using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a stacked 2D bar chart.
    /// </summary>
    public class PropertyChartEngineBar2DStacked : PropertyChartEngineBar2DBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar2DStacked() : base(LlChartType.Bar2DStacked) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar2DStacked"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar2DStacked(PropertyChartEngineBase item) : base(LlChartType.Bar2DStacked, item) { }
        #endregion
    }
}
