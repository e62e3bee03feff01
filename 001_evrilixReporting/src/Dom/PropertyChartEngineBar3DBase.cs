using System;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents the abstract base class for all bar charts plotted in 3D.
    /// </summary>
    public abstract class PropertyChartEngineBar3DBase : PropertyChartEngineBarBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        /// <param name="chartType"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineBar3DBase(LlChartType chartType) : base(chartType) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3DBase"/> class.
        /// </summary>
        /// <param name="chartType">Type of the chart.</param>
        /// <param name="item">The dom item on which to base the new instance.</param>
        protected PropertyChartEngineBar3DBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }
        #endregion

        #region Properties

        /// <summary>
        /// Defines whether isotropic 3D-coordinates are used when rendering the chart (true). When isotropic 3D-coordinates are used, category-axis length and value-axis length are equal. VisualHeight value and VisualWidth value set to the bounding box define the depth of the 3D representation. If isotropic 3D-coordinates are not defined (false, which is the default value), the entire available space by default is used by the chart rendering engine.
        /// </summary>
        public string Isotropic
        {
            get => this.GetProperty("Isotropic", true);
            set => this.SetProperty("Isotropic", value);
        }

        /// <summary>
        /// Gets or sets the perspective level of the chart.
        /// </summary>
        /// <value>
        /// The perspective level of the chart.
        /// </value>
        public string Perspective
        {
            get
            {
                try
                {
                    return this.GetProperty("Perspective", true);
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set => this.SetProperty("Perspective", value);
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
        /// Gets or sets the degree of the rotation Degrees = <see cref="ZRotation"/> value applied to the chart in z-direction.
        /// </summary>
        public string ZRotation
        {
            get => this.GetProperty("ZRotation", true);
            set => this.SetProperty("ZRotation", value);
        }
        #endregion
    }
}
