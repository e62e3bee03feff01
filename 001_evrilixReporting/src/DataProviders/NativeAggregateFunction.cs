/*
 * Aggregates a provider may run natively, including sample and population forms of standard
 * deviation and variance.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum NativeAggregateFunction
    {
        Avg = 0,
        Count = 1,
        Max = 2,
        Min = 3,
        Sum = 4,
        StdDevSamp = 5,
        StdDevPop = 6,
        VarSamp = 7,
        VarPop = 8,
    }
}
