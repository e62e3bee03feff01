namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Various types
    /// </summary>
    public enum LlDomSourceContentsType
    {
        /// <summary>
        /// Contains Strings
        /// </summary>
        Text = 0x10000000,

        /// <summary>
        /// Contains Booleans
        /// </summary>
        Boolean = 0x02000000,

        /// <summary>
        /// Contains numbers
        /// </summary>
        Numeric = 0x08000000,

        /// <summary>
        /// Contains dates
        /// </summary>
        Date = 0x04000000
    }
}
