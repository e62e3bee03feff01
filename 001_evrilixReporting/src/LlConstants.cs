using System;
using System.ComponentModel;

namespace evrilix.Reporting
{
	public struct LlConstants
    {
		// value returned if data repeats
		public const int WrnRepeatData = (int)LlError.LL_WRN_REPEAT_DATA;

		// value returned if table changes
		public const int WrnTableChange = -996; // LL_WRN_TABLE_CHANGE

		public const string NullValue = "(NULL)";

		public const int PageHide = -32768;   //nPage/nFromPage value that prints no page

		public const int CopiesHide = -32768; //nCopies value that prints no copies
	
		public const int SkipReturnAtEndOfRtf = unchecked((int)(UInt32)0x4d);

		
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public const int HashFactorPrimeNumber = 23;
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public const int HashSeedPrimeNumber = 179426369;

		
		// identifier translation parameter
		public const int IdentifierTranslationOnLoad = 0x0001;
		public const int IdentifierTranslationOnSave = 0x0002;
	}
}
