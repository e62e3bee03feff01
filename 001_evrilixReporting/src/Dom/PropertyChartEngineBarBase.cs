using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the <see cref="PropertyChartEngineBarBase"/> class of all bar charts.
    /// </summary>
    public abstract class PropertyChartEngineBarBase : PropertyChartEngineBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBarBase(LlChartType chartType) : base(chartType)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBarBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        protected PropertyChartEngineBarBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the label of the category axis.
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get => this.IsGhostMode ? this.GetObject("XAxis", true) as PropertyCategoryAxisX : new PropertyCategoryAxisX(this.GetObject("XAxis", true));
            internal set => this.ReplaceObject("XAxis", value);
        }

        /// <summary>
        /// A defining <see cref="PropertyChartSecondaryValueAxis"/> item that contains  the more axes description.
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis => new PropertyChartSecondaryValueAxis(this.GetObject("SecondaryValueAxis", true));

        /// <summary>
        /// Gets or sets the alignment of the label.
        /// </summary>
        public string LabelAlignment
        {
            get
            {
                try
                {
                    return GetProperty("LabelAlignment", true);

                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }

            }
            set
            {
                try
                {
                    SetProperty("LabelAlignment", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        /// <summary>
        /// Gets or sets the orientation.
        /// </summary>
        /// <value>The orientation.</value>
        public string Orientation
        {
            get => this.GetProperty("Orientation", true);
            set => this.SetProperty("Orientation", value);
        }

        /// <summary>
        /// Gets a <see cref="PropertyFilling"/> object that contains settings for filling the chart's background.
        /// </summary>
        public PropertyFilling Filling => new PropertyFilling(this.GetObject("Filling", true));
        #endregion
    }
}
