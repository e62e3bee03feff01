/*
 * Receives the names of the relations in use and answers whether a named relation works as
 * one-to-one.
 */
using System.Collections.ObjectModel;

namespace evrilix.Reporting.DataProviders
{
    public interface ICanHandleUsedRelations
    {
        void SetUsedRelations(ReadOnlyCollection<string> relations);
        bool SupportedAs1To1Relation(string relationName);
    }
}
