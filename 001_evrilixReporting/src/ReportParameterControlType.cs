/*
 * Input control kinds for report parameters, including dates with and without a time.
 */
namespace evrilix.Reporting
{
    public enum ReportParameterControlType
    {
        Text = 0,
        Date = 1,
        BoolYesNo = 2,
        BoolTrueFalse = 3,
        DateWithTime = 4,
    }
}
