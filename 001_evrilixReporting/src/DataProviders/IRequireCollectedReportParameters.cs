/*
 * Receives the collected report parameters as a dictionary that maps names to values.
 */
using System.Collections.Generic;

namespace evrilix.Reporting.DataProviders
{
    public interface IRequireCollectedReportParameters
    {
        void ReportParametersCollected(Dictionary<string, object> paramValues);
    }
}
