/*
 * Sets or reads a TableOption; both methods return a bool, and GetOption writes its result through
 * value by reference.
 */
namespace evrilix.Reporting.DataProviders
{
    public interface ISupportTableOptions
    {
        bool SetOption(TableOption option, object value);
        bool GetOption(TableOption option, ref object value);
    }
}
