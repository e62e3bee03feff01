/*
 * Flags for when a schema row is used: design, print, both (3) or none.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    [Flags]
    public enum SchemaRowUsageMode
    {
        None = 0,
        Design = 1,
        Print = 2,
    }
}
