using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// The <see cref="PropertyChartEngineAreaStacked"/> object describes a stacked 2D area chart besides other objects that have to be set.
    /// </summary>
    public class PropertyChartEngineAreaStacked : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineAreaStacked() : base(LlChartType.AreaStacked) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineAreaStacked"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineAreaStacked(PropertyChartEngineBase item) : base(LlChartType.AreaStacked, item) { }
        #endregion
    }
}
