/*
 * Adds to advanced filtering a switch that marks the applied filter as temporary.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface IAdvancedFilteringWithTemporaryFilterSupport : IAdvancedFiltering
    {
        void SetFilterIsTemporary(bool filterIsTemporary);
    }
}
