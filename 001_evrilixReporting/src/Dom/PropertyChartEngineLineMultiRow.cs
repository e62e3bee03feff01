using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a multi row line chart.
    /// </summary>
    public class PropertyChartEngineLineMultiRow : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineMultiRow() : base(LlChartType.LineMultiRow) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineMultiRow"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineLineMultiRow(PropertyChartEngineBase item) : base(LlChartType.LineMultiRow, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the name of the <see cref="PropertyValueAxis"/> item that defines the value axis used to scale the chart in y-direction (free chart layout in which each visual may be scaled differently).
        /// </summary>
        public string LinearAxis
        {
            get => this.GetProperty("LinearAxis", true);
            set => this.SetProperty("LinearAxis", value);
        }
        #endregion
    }
}
