namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Report parameter types
    /// </summary>
    public enum ReportParameterValueType
    {
        /// <summary>
        /// Floating point value
        /// </summary>
        Double = 0x0001,

        /// <summary>
        /// Date value
        /// </summary>
        Date = 0x0002,

        /// <summary>
        /// String value
        /// </summary>
        String = 0x0004,

        /// <summary>
        /// Boolean
        /// </summary>
        Bool = 0x0008,

        /// <summary>
        /// Image or Drawing
        /// </summary>
        Drawing = 0x000A,

        /// <summary>
        /// A Barcode
        /// </summary>
        Barcode = 0x0014
    }
}
