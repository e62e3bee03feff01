using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the <see cref="PropertyChartEngineDonut2D"/> class.
    /// </summary>
    public class PropertyChartEngineDonut2D : PropertyChartEnginePieDonutBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineDonut2D() : base(LlChartType.Donut2D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineDonut2D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineDonut2D(PropertyChartEngineBase item) : base(LlChartType.Donut2D, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Defines the relative scaling of the inner circle to the outer diameter. The value is expected to be between 0 (identical to pie) and 99. Care should be taken to maintain a complete data display, because the axes are scaled to the outer diameter.
        /// </summary>
        public string InnerRadiusPercentage
        {
            get => this.GetProperty("InnerRadiusPercentage", true);
            set => this.SetProperty("InnerRadiusPercentage", value);
        }


        /// <summary>
        /// Gets the Y axis.
        /// </summary>
        /// <value>
        /// The Y axis.
        /// </value>
        public PropertyValueAxisPie2D YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisPie2D : new PropertyValueAxisPie2DArray(this.GetObject("YAxes", true))[0];
            internal set => this.ReplaceObject("YAxes", value);
        }
        #endregion
    }
}
