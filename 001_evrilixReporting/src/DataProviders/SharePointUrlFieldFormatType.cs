/*
 * Two display formats for a URL field: a hyperlink or an image.
 */
namespace evrilix.Reporting.DataProviders
{
    internal enum SharePointUrlFieldFormatType
    {
        HyperLink = 0,
        Image = 1,
    }
}
