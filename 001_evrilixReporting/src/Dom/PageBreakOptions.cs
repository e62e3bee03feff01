/*
 * Exposes a report item's page-break settings as two string properties that are read from and
 * written to the underlying DOM item by name.
 */
namespace evrilix.Reporting.Dom
{
    public class PageBreakOptions : DomItem
    {
        internal PageBreakOptions(DomItem item) : base(item) { }
        public string ResetPageNumberOption
        {
            get { return GetProperty("ResetPageNumberOption", false); }
            set
            {
                // Writing to an item that lacks this property throws LL_UnknownProperty_Exception,
                // which is caught here, so the assignment silently does nothing.
                try { SetProperty("ResetPageNumberOption", value); }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        public string BreakBefore
        {
            get { return GetProperty("BreakBefore", false); }
            set
            {
                // Catches the unknown-property exception in the same way, so BreakBefore can be
                // set on any item without first checking for support.
                try { SetProperty("BreakBefore", value); }
                catch (LL_UnknownProperty_Exception) { }
            }
        }
    }
}
