/*
 * Marks a provider as parametrized, exposes its IParameterBinder, and refreshes the parameters of
 * one table by name; hidden from property grids and IntelliSense.
 */
using System.ComponentModel;

namespace evrilix.Reporting.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface ISupportsParameters
    {
        bool IsParametrized { get; }
        IParameterBinder ParameterBinder { get; }
        void RefreshParametersForTable(string tableName);
    }
}
