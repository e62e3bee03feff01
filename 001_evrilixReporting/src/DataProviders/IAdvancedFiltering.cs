/*
 * Filtering through an expression string with parameters; TranslateFilterSyntax converts one
 * expression part and may replace name through its ref parameter.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface IAdvancedFiltering
    {
        void ApplyAdvancedFilter(string filter, object[] parameters);
        object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments);
    }
}
