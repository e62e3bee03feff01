/*
 * A plain record describing one flat item: a table name, the navigator of its parent node and its
 * navigation id, as FlatItemList stores them.
 */
using System.Diagnostics;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    [DebuggerDisplay("TableName: {TableName}, ParentItem: {ParentItem}, NavigationId: {NavigationId}")]
    internal sealed class FlatItem
    {
        public string TableName { get; set; }
        public XPathNavigator ParentItem { get; set; }
        public string NavigationId { get; set; }
    }
}
