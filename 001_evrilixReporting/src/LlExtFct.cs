using System.Runtime.InteropServices;


namespace evrilix.Reporting
{
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlExtFct
	{
		public int     nSize;

		public string  pszContents;            // type: char* (r/o) or LL_FIELDTYPE_DELAYED_VALUE (r/o)
		public bool bEvaluate;

		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 16385)]
		public string szNewValue;          // type: LPTSTR (w/o)
		public bool bError;              // type: BOOL (w/o)

		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
		public string szError;             // type: LPTSTR (w/o)
	}
}
