/*
 * Bit flags that can be combined to describe what a data definition pass should supply.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    [Flags]
    public enum DataDefinitionModes
    {
        BaseIdentifiers = 1,
        ParentIdentifiers = 2,
        /// <summary>
        /// Being zero, this value has no bit of its own: a combination equals it only when no other
        /// flag is set, and HasFlag with it is always true.
        /// </summary>
        SyntaxParsingForPrint = 0,
        SyntaxParsingForDesign = 16,
        RealDataForPrint = 32,
        RowModeField = 256,
    }
}
