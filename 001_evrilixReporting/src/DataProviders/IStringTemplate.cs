/*
 * Evaluates a template into a string, using a dictionary that maps parameter names to values.
 */
using System.Collections.Generic;

namespace evrilix.Reporting.DataProviders
{
    internal interface IStringTemplate
    {
        string Evaluate(IDictionary<string, object> paramValues);
    }
}
