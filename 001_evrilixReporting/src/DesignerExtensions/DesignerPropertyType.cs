/*
 * Editor kinds for designer properties, ranging from boolean and text values to colors, fonts and
 * dialog-based values.
 */
namespace evrilix.Reporting.DesignerExtensions
{
    internal enum DesignerPropertyType
    {
        Boolean = 0,
        Text = 1,
        Numeric = 2,
        Dictionary = 3,
        Unit = 4,
        Percentage = 5,
        PointSize = 6,
        Color = 7,
        Font = 8,
        DialogBased = 9,
    }
}
