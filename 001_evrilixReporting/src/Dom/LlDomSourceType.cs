namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Various types
    /// </summary>
    public enum LlDomSourceType
    {
        /// <summary>
        /// For database sources
        /// </summary>
        Database = 0,

        /// <summary>
        /// For choice sources
        /// </summary>
        Choice = 1,

        /// <summary>
        /// For text sources
        /// </summary>
        Text = 2,
    }
}
