/*
 * Two folder kinds, variables and fields, hidden from property grids and from IntelliSense.
 */
using System.ComponentModel;

namespace evrilix.Reporting.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public enum FolderType
    {
        Variables = 0,
        Fields = 1,
    }
}
