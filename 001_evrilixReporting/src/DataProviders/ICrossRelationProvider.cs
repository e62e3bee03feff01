/*
 * Recognizes cross-relation identifiers and is told when a table's used identifiers change.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ICrossRelationProvider
    {
        bool IsCrossRelationIdentifier(string identifier);
        void NotifyTableUsedIdentifiersChanged(string tableName);
    }
}
