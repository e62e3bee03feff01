/*
 * Flags for table and view elements; None clears both, and Table | View (3) selects both.
 */
using System;

namespace evrilix.Reporting.DataProviders
{
    [Flags]
    public enum DbConnectionElementTypes
    {
        None = 0,
        Table = 1,
        View = 2,
    }
}
