/*
 * Walks a cloned XPath node iterator and wraps each current node in a new XmlTableRow, numbering
 * rows from 1.
 */
using System.Collections;
using System.Collections.Generic;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    internal class XmlEnumerator : IEnumerator<ITableRow>
    {
        private XPathNodeIterator _iter;
        private XmlTable _table;
        private XmlDataProvider _provider;
        private int _currentRecord;

        public XmlEnumerator(XmlDataProvider provider, XPathNodeIterator iter, XmlTable table)
        {
            // Cloning keeps the caller's iterator position separate from this enumeration.
            _iter = iter.Clone();
            _table = table;
            _provider = provider;
        }

        public ITableRow Current
        {
            get
            {
                // Each read builds a new row object, so columns that one row builds lazily are not
                // shared with the next read of Current.
                return new XmlTableRow(_provider, _iter.Current, _table, _currentRecord);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        ~XmlEnumerator()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
        }

        object IEnumerator.Current
        {
            get { return Current; }
        }

        public bool MoveNext()
        {
            // The counter goes up before the move, so the first row gets record 1. This matches
            // the 1-based step count ApplyFilter uses to find a row again.
            _currentRecord++;
            return _iter.MoveNext();
        }

        public void Reset()
        {
            throw new System.NotImplementedException();
        }
    }
}
