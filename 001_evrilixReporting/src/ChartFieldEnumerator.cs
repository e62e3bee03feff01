using System.Collections;

namespace evrilix.Reporting
{
    /// <summary>Supports a simple iteration over a ChartFieldCollection.</summary>
    public class ChartFieldEnumerator : ElementBaseEnumerator
    {
        internal ChartFieldEnumerator(ListLabel ll, IDictionary values)
            : base(ll, values)
        {
        }

        /// <summary>Gets the current element of the collection.</summary>
        public override Element Current {
            get { return new ChartField(m_LL, Name, Value); }
        }
    }
}
