namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Represents a clustered 3D bar chart.
    /// </summary>
    public class PropertyChartEngineBar3DClustered : PropertyChartEngineBar3DExtendedBase
    {
        #region Constructors

        /// <summary>
        /// [For internal use only]
        /// </summary>
        internal PropertyChartEngineBar3DClustered() : base(LlChartType.Bar3DClustered) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyChartEngineBar3DClustered"/> class.
        /// </summary>
        /// <param name="item">The dom item on which to base the new instance.</param>
        public PropertyChartEngineBar3DClustered(PropertyChartEngineBase item) : base(LlChartType.Bar3DClustered, item) { }
        #endregion

        #region Properties
        /// <summary>
        /// Defines whether two visuals that belongs to the same category have the same color ("CategoryProportional"), or whether a colors cycle is created over the whole chart ("Chart"). ColorModePie may be used for pie and donut charts and determines whether the color cycle for the row chart is reset for each category or whether it is extended over the entire diagram.
        /// </summary>
        public string ColorMode
        {
            get => this.GetProperty("ColorMode", true);
            set => this.SetProperty("ColorMode", value);
        }
        #endregion
    }
}
