using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a vertical funnel chart.
    /// </summary>
    public class PropertyChartEngineFunnelVertical : PropertyChartEngineFunnelBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineFunnelVertical() : base(LlChartType.FunnelVertical) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineFunnelVertical"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineFunnelVertical(PropertyChartEngineBase item) : base(LlChartType.FunnelVertical, item) { }
        #endregion
    }
}
