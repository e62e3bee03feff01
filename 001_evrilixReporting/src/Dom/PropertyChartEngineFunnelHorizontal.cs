using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a horizontal funnel chart.
    /// </summary>
    public class PropertyChartEngineFunnelHorizontal : PropertyChartEngineFunnelBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineFunnelHorizontal() : base(LlChartType.FunnelHorizontal) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineFunnelHorizontal"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineFunnelHorizontal(PropertyChartEngineBase item) : base(LlChartType.FunnelHorizontal, item) { }
        #endregion
    }
}
