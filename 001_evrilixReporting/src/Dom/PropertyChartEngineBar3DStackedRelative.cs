using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 3D normalized stacked bar chart.
    /// </summary>
    public class PropertyChartEngineBar3DStackedRelative : PropertyChartEngineBar3DExtendedBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar3DStackedRelative() : base(LlChartType.Bar3DStackedRelative) { }
        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3DStackedRelative"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar3DStackedRelative(PropertyChartEngineBase item) : base(LlChartType.Bar3DStackedRelative, item) { }
        #endregion
    }
}
