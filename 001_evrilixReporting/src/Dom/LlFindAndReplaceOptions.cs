using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines traits of the find and replace functionality of the DOM Builder
    /// </summary>
    [Flags()]
    public enum LlFindAndReplaceOptions
    {
        /// <summary>
        /// No options enabled
        /// </summary>
        None = 0x0000,

        /// <summary>
        /// If used, replace is case sensitive. If not used it is not case sensitive.
        /// </summary>
        CaseSensitive = 0x0001
    }
}
