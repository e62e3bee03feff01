using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines what should be done if a string is replaced using the DOM Builder "ReplaceText" function
    /// </summary>
    [Flags()]
    public enum LlReplaceAction
    {
        /// <summary>
        /// Always replace strings without any further user interaction
        /// </summary>
        Replace = 0,

        /// <summary>
        /// Skip replacing the current string
        /// </summary>
        Skip = 1,

        /// <summary>
        /// Do not ask again in this session
        /// </summary>
        CancelGlobally = 2
    }
}
