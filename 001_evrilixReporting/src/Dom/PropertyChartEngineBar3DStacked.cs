using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 3D stacked bar chart.
    /// </summary>
    public class PropertyChartEngineBar3DStacked : PropertyChartEngineBar3DExtendedBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar3DStacked() : base(LlChartType.Bar3DStacked) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3DStacked"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar3DStacked(PropertyChartEngineBase item) : base(LlChartType.Bar3DStacked, item) { }
        #endregion
    }

}
