using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a scattered bubble chart.
    /// </summary>
    public class PropertyChartEngineBubbleScattered : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBubbleScattered() : base(LlChartType.BubbleScattered) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBubbleScattered"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBubbleScattered(PropertyChartEngineBase item) : base(LlChartType.BubbleScattered, item) { }
        #endregion
    }
}
