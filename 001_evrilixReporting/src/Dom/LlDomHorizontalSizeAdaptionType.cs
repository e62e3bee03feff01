using System;

namespace evrilix.Reporting.Dom
{

    /// <summary>
    /// Defines how the horizontal size adaption is done 
    /// </summary>
    [Flags()]
    public enum LlDomHorizontalSizeAdaptionType
    {
        /// <summary>
        /// No size adaption
        /// </summary>
        None = 0x0000,

        /// <summary>
        /// Size adaption is proportional to the parent window
        /// </summary>
        Proportional = 0x0100,

        /// <summary>
        /// Size adaption is inverse proportional to the parent window
        /// </summary>
        Inverse = 0x0200,
    }
}
