using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the base class of line, area and bubble charts based on <see cref="PropertyChartEngineBase"/>.
    /// </summary>
    public abstract class PropertyChartEngineLineAreaBubbleBase : PropertyChartEngineBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineLineAreaBubbleBase(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineLineAreaBubbleBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        protected PropertyChartEngineLineAreaBubbleBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets a <see cref="PropertyFilling"/> object that contains settings for filling the chart's background.
        /// </summary>
        public PropertyFilling Filling => new PropertyFilling(this.GetObject("Filling", true));

        /// <summary>
        /// A defining <see cref="PropertyChartSecondaryValueAxis"/> item that contains  the more axes description.
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis => new PropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis", true));

        /// <summary>
        /// Gets or sets the label of the category axis.
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get => this.IsGhostMode ? this.GetObject("XAxis", true) as PropertyCategoryAxisX : new PropertyCategoryAxisX(this.GetObject("XAxis", true));
            internal set => this.ReplaceObject("XAxis", value);
        }

        /// <summary>
        /// Gets or sets the label of the value axis.
        /// </summary>
        public PropertyCategoryAxisY YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxis", true) as PropertyCategoryAxisY : new PropertyCategoryAxisY(this.GetObject("YAxis", true));
            internal set => this.ReplaceObject("YAxis", value);
        }

        /// <summary>
        /// A <see cref="PropertyValueZAxisArray"/> set that defines zero to n secondary axis with the scaling in z-direction.
        /// </summary>
        public PropertyValueZAxisArray ZAxes => new PropertyValueZAxisArray(this.GetObject("ZAxes", true));
        #endregion
    }
}
