/*
 * Compiles each XPath string once and caches the compiled expression by its exact text, with the
 * namespace resolver given at construction attached so prefixed names resolve.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    internal class XmlExpressionCache
    {
        private Dictionary<string, XPathExpression> _expressionCache;
        private XPathNavigator _compiler;
        private IXmlNamespaceResolver _resolver;
        public XmlExpressionCache(IXmlNamespaceResolver resolver)
        {
            _expressionCache = new Dictionary<string, XPathExpression>();
            // The empty document's navigator is used only to compile expressions.
            _compiler = new XmlDocument { XmlResolver = null }.CreateNavigator();
            _resolver = resolver;
        }
        public XPathExpression GetExpression(string xpath)
        {
            XPathExpression expression;
            // On a miss the expression is compiled and stored; repeated strings return the same
            // shared instance.
            if (!_expressionCache.TryGetValue(xpath, out expression))
            {
                expression = _compiler.Compile(xpath);
                expression.SetContext(_resolver);
                _expressionCache.Add(xpath, expression);
            }

            return expression;
        }
    }
}
