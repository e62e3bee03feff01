using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines traits of the layout engine in the DOM Builder
    /// </summary>
    [Flags()]
    public enum LlDomSettings
    {
        /// <summary>
        /// If used, ignore layouting errors
        /// </summary>
        IgnoreErrors = 0x08000000,

        /// <summary>
        /// If used, the print device (printer) is NOT initialized once the layout settings change.
        /// </summary>
        NoPrinterInitialization = 0x04000000
    }
}
