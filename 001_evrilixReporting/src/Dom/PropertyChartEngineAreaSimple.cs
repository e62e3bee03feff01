using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// The <see cref="PropertyChartEngineAreaSimple"/> object describes a simple 2D area chart besides other objects that have to be set.
    /// </summary>
    public class PropertyChartEngineAreaSimple : PropertyChartEngineLineSimple
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        internal PropertyChartEngineAreaSimple() : base(LlChartType.AreaSimple) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineAreaSimple"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineAreaSimple(PropertyChartEngineBase item) : base(LlChartType.AreaSimple, item) { }
        #endregion
    }
}
