using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the properties of a 3D pie chart.
    /// </summary>
    /// <remarks>
    /// The "First pie visual" contains the <see cref="PropertyVisual"/> items for each pie sector. The data for each pie sector is represented by a <see cref="PropertyChartRow"/>.  To enable advanced possibilities like shading or a specific visual color rendering, the underlying  <see cref="PropertyVisualRow"/> chart engine object is used.
    /// </remarks>
    public class PropertyChartEnginePie3D : PropertyChartEnginePieDonutBase
    {
        #region Constructors

        /// <summary>
                 /// [For internal use only]
                 /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEnginePie3D() : base(LlChartType.Pie3D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEnginePie3D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEnginePie3D(PropertyChartEngineBase item) : base(LlChartType.Pie3D, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// A <see cref="PropertyValueAxisPie3DArray"/> set that defines 0 to n value axis with the scaling in y-direction.
        /// </summary>
        public PropertyValueAxisPie3D YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisPie3D : new PropertyValueAxisPie3DArray(this.GetObject("YAxes", true))[0];
            internal set => this.ReplaceObject("YAxes", value);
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
        /// Gets or sets the perspective level of the chart.
        /// </summary>
        public string Perspective
        {
            get => this.GetProperty("Perspective", true);
            set => this.SetProperty("Perspective", value);
        }

        /// <summary>
        /// Gets a <see cref="PropertyGradient"/> object.
        /// </summary>
        public PropertyGradient Gradient => new PropertyGradient(this.GetObject("Gradient", true));
        #endregion
    }
}
