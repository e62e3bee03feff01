/*
 * OData option values; NoApply, at zero, is the only member.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum ODataOptions
    {
        NoApply = 0,
    }
}
