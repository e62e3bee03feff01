/*
 * Value type of a report parameter source: text, numeric, date or boolean.
 */
namespace evrilix.Reporting
{
    public enum ReportParameterSourceType
    {
        Text = 0,
        Numeric = 1,
        Date = 2,
        Boolean = 3,
    }
}
