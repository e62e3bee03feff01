using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the properties of a 3D donut chart.
    /// </summary>
    /// <remarks>
    /// The "First pie visual" contains the <see cref="PropertyVisual"/> items for each pie sector. The data for each pie sector is represented by a <see cref="PropertyChartRow"/>.  To enable advanced possibilities like shading or a specific visual color rendering, the underlying  <see cref="PropertyVisualRow"/> chart engine object is used.
    /// </remarks>
    public class PropertyChartEngineDonut3D : PropertyChartEnginePieDonutBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineDonut3D() : base(LlChartType.Donut3D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineDonut3D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineDonut3D(PropertyChartEngineBase item) : base(LlChartType.Donut3D, item) { }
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
        /// Gets or sets the degree of the rotation Degrees = <see cref="XRotation"/> value applied to the chart in x-direction.
        /// </summary>
        public string XRotation
        {
            get => this.GetProperty("XRotation", true);
            set => this.SetProperty("XRotation", value);
        }


        /// <summary>
        /// Gets the Y axis.
        /// </summary>
        /// <value>
        /// The Y axis.
        /// </value>
        public PropertyValueAxisPie3D YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisPie3D : new PropertyValueAxisPie3DArray(this.GetObject("YAxes", true))[0];
            internal set => this.ReplaceObject("YAxes", value);
        }
        #endregion
    }
}
