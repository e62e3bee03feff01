/*
 * Two response formats, XML at zero and JSON at one.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum SharePointResponseType
    {
        Xml = 0,
        Json = 1,
    }
}
