using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a 2D bar chart.
    /// </summary>
    public class PropertyChartEngineBar2D : PropertyChartEngineBarBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar2D() : base(LlChartType.Bar2D) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar2D"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar2D(PropertyChartEngineBase item) : base(LlChartType.Bar2D, item) { }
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
