/*
 * Two event argument types: GetNodeTypeEventArgs carries a node with a default NodeType that a
 * handler may replace, and PreParseXPathNavigatorEventArgs carries a navigator for which a handler
 * can set ParsedType, ParsedContent and SkipDefaultProcessing.
 */
using System;
using System.Xml.XPath;
using System.Xml.Schema;

namespace evrilix.Reporting.DataProviders
{
    public sealed class GetNodeTypeEventArgs : EventArgs
    {
        private GetNodeTypeEventArgs()
        {
        }

        public GetNodeTypeEventArgs(XPathNavigator node, NodeType defaultNodeType)
        {
            NodeType = defaultNodeType;
            Node = node;
        }

        public NodeType NodeType { get; set; }
        /// <summary>
        /// Only code in this assembly can reassign the node; to handlers it is read-only.
        /// </summary>
        public XPathNavigator Node { get; internal set; }
    }

    public sealed class PreParseXPathNavigatorEventArgs : EventArgs
    {
        private PreParseXPathNavigatorEventArgs()
        {
        }

        public PreParseXPathNavigatorEventArgs(XPathNavigator navigator)
        {
            Navigator = navigator;
        }

        public XPathNavigator Navigator { get; internal set; }
        public Type ParsedType { get; set; }
        public object ParsedContent { get; set; }
        public bool SkipDefaultProcessing { get; set; }
    }
}
