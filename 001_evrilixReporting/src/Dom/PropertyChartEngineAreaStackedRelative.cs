using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// The <see cref="PropertyChartEngineAreaStackedRelative"/> object describes a stacked and relative normalized 2D area chart besides other objects that have to be set.
    /// </summary>
    public class PropertyChartEngineAreaStackedRelative : PropertyChartEngineLineAreaBubbleBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineAreaStackedRelative() : base(LlChartType.AreaStackedRelative) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineAreaStackedRelative"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineAreaStackedRelative(PropertyChartEngineBase item) : base(LlChartType.AreaStackedRelative, item) { }
        #endregion
    }
}
