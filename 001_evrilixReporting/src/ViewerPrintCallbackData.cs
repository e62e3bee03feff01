/*
 * Native-layout record of page, copy, device, project and job details. Sequential layout keeps the
 * fields in declared order, and CharSet.Unicode marshals the three strings as wide-character
 * pointers.
 */
using System.Runtime.InteropServices;

namespace evrilix.Reporting
{
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    internal struct ViewerPrintCallbackData
    {
        public int size;
        public int pages;
        public int aBCABCCopies;
        public int page;
        public int copy;
        public int aBCABCCopy;
        public string device;
        public string project;
        public string jobName;
        public int aAABBBCCCCopies;
    }
}
