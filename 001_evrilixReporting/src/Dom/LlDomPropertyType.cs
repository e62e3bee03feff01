/*
 * Lists the value kinds a DOM property can hold, numbered consecutively, not as bit flags.
 */
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public enum LlDomPropertyType
    {
        /// <summary>
        /// Zero, so an unassigned field of this type reads as Unknown.
        /// </summary>
        Unknown = 0,
        Double = 1,
        Date = 2,
        String = 3,
        Bool = 4,
        Drawing = 5,
        Barcode = 6,
    }
}
