/*
 * Three levels of thread safety a data provider can declare, from none to full.
 */
namespace evrilix.Reporting.DataProviders
{
    public enum DataProviderThreadSafeness
    {
        None = 0,
        OneInstancePerThread = 1,
        Full = 2,
    }
}
