using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a simple 2D line chart.
    /// </summary>
    public class PropertyChartEngineLineSimple : PropertyChartEngineBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineSimple() : base(LlChartType.LineSimple) { }

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineSimple(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineSimple"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineLineSimple(PropertyChartEngineBase item) : base(LlChartType.LineSimple, item) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineSimple"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        internal PropertyChartEngineLineSimple(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// A defining <see cref="PropertyChartSecondaryValueAxis"/> item that contains  the more axes description.
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis => new PropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis", true));

        /// <summary>
        /// Gets a <see cref="PropertyFilling"/> object that contains settings for filling the chart's background.
        /// </summary>
        public PropertyFilling Filling => new PropertyFilling(this.GetObject("Filling", true));

        /// <summary>
        /// Gets or sets the label of the category axis.
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get => this.IsGhostMode ? this.GetObject("XAxis", true) as PropertyCategoryAxisX : new PropertyCategoryAxisX(this.GetObject("XAxis", true));
            internal set => this.ReplaceObject("XAxis", value);
        }

        /// <summary>
        /// A <see cref="PropertyValueAxisArray"/> set that defines 0 to n value axis with the scaling in y-direction.
        /// </summary>
        public PropertyValueAxisArray YAxes
        {
            get => this.IsGhostMode ? this.GetObject("YAxes", true) as PropertyValueAxisArray : new PropertyValueAxisArray(this.GetObject("YAxes", true));
            internal set => this.ReplaceObject("YAxes", value);
        }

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
