/*
 * Lets a provider compute aggregates itself. SupportsNativeAggregateFunction says which
 * NativeAggregateFunction values it handles, CheckNativeAggregateFunctionSyntax validates a call,
 * and ExecuteNativeAggregateFunction returns the result.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ISupportNativeAggregateFunctions
    {
        object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args);
        bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args);
        bool SupportsNativeAggregateFunction(NativeAggregateFunction functionInstance);
    }
}
