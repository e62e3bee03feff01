/*
 * Whether a designer boolean is shown as yes/no or as true/false.
 */
namespace evrilix.Reporting.DesignerExtensions
{
    public enum BoolDesignerPropertyType
    {
        YesNo = 0,
        TrueFalse = 1,
    }
}
