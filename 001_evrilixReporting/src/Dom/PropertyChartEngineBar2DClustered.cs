using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a clustered 2D bar chart.
    /// </summary>
    public class PropertyChartEngineBar2DClustered : PropertyChartEngineBar2DBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar2DClustered() : base(LlChartType.Bar2DClustered) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar2DClustered"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar2DClustered(PropertyChartEngineBase item) : base(LlChartType.Bar2DClustered, item) { }
        #endregion
    }
}
