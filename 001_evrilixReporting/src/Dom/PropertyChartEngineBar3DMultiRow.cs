using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 3D multi row chart.
    /// </summary>
    public class PropertyChartEngineBar3DMultiRow : PropertyChartEngineBar3DExtendedBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar3DMultiRow() : base(LlChartType.Bar3DMultiRow) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3DMultiRow"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar3DMultiRow(PropertyChartEngineBase item) : base(LlChartType.Bar3DMultiRow, item) { }
        #endregion
    }
}
