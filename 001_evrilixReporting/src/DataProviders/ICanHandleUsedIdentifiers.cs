/*
 * Receives the identifiers in use as a read-only list of strings.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface ICanHandleUsedIdentifiers
    {
        void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers);
    }
}
