/*
 * Outcomes of parameter collection; Continue is zero, and the other two are distinct negative
 * codes.
 */
namespace evrilix.Reporting
{
    public enum ReportParametersCollectedReturnType
    {
        Aborted = -99,
        CheckConsistency = -998,
        Continue = 0,
    }
}
