using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 2D pie chart.
    /// </summary>
    public class PropertyChartEnginePie2D : PropertyChartEnginePieDonutBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEnginePie2D() : base(LlChartType.Pie2D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEnginePie2D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEnginePie2D(PropertyChartEngineBase item) : base(LlChartType.Pie2D, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// A <see cref="PropertyValueAxisPie2DArray"/> set that defines 0 to n value axis with the scaling in y-direction.
        /// </summary>
        public PropertyValueAxisPie2D YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisPie2D : new PropertyValueAxisPie2DArray(this.GetObject("YAxes", true))[0];
            internal set => this.ReplaceObject("YAxes", value);
        }

        /// <summary>
        /// Gets a <see cref="PropertyGradient"/> object.
        /// </summary>
        public PropertyGradient Gradient => new PropertyGradient(this.GetObject("Gradient", true));
        #endregion
    }
}
