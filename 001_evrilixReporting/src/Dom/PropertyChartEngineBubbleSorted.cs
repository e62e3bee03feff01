using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a sorted bubble chart.
    /// </summary>
    public class PropertyChartEngineBubbleSorted : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBubbleSorted() : base(LlChartType.BubbleSorted) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBubbleSorted"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBubbleSorted(PropertyChartEngineBase item) : base(LlChartType.BubbleSorted, item) { }
        #endregion
    }
}
