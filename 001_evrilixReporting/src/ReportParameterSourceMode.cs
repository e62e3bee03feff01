/*
 * Where a parameter's values come from: a database, a choice, or editable text.
 */
namespace evrilix.Reporting
{
    public enum ReportParameterSourceMode
    {
        Database = 0,
        Choice = 1,
        EditableText = 2,
    }
}
