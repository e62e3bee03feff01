using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the base class of all 2D charts based on <see cref="PropertyChartEngineBarBase"/>.
    /// </summary>
    public abstract class PropertyChartEngineBar2DBase : PropertyChartEngineBarBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar2DBase(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar2DBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        protected PropertyChartEngineBar2DBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the label on the value axis.
        /// </summary>
        public PropertyCategoryAxisY YAxis
        {
            get => this.IsGhostMode ? this.GetObject("YAxis", true) as PropertyCategoryAxisY : new PropertyCategoryAxisY(this.GetObject("YAxis", true));
            internal set => this.ReplaceObject("YAxis", value);
        }

        /// <summary>
        /// The <see cref="PropertyValueZAxisArray"/> set that defines zero to n secondary axis with the scaling in z-direction. To use the axis generation logic you have to set the ValueAxisAssignment value to the <see cref="PropertyVisual"/> item that should use the axis. <see cref="PropertyCategoryAxisY"/> set.
        /// </summary>
        public PropertyValueZAxisArray ZAxes
        {
            get => this.IsGhostMode ? this.GetObject("ZAxes", true) as PropertyValueZAxisArray : new PropertyValueZAxisArray(this.GetObject("ZAxes", true));
            internal set => this.ReplaceObject("ZAxes", value);
        }
        #endregion
    }
}
