using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 3D bar chart.
    /// </summary>
    public class PropertyChartEngineBar3D : PropertyChartEngineBar3DBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar3D() : base(LlChartType.Bar3D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar3D(PropertyChartEngineBase item) : base(LlChartType.Bar3D, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// A <see cref="PropertyValueAxisArray"/> set that defines 0 to n value axis with the scaling in y-direction.
        /// </summary>
        public PropertyValueAxisArray YAxes
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisArray : new PropertyValueAxisArray(this.GetObject("YAxes", true));
            internal set => this.ReplaceObject("YAxes", value);
        }
        #endregion
    }
}
