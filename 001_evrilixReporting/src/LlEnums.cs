/*
 * Named integer values and fixed-layout structs through which the reporting wrapper passes
 * commands, options, error codes and callback data across an interop boundary. Most enums are
 * plain code lists, and their numbers must stay exactly as written because only the integer
 * crosses over. Several enums are bit sets meant to be combined with OR. LlFieldType packs a
 * category bit in the high bits with a subtype in the low bits. The structs are read in
 * declaration order, so fields must not be reordered, added or retyped, and LlConstants takes its
 * repeat-data warning value from LlError.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace evrilix.Reporting
{
	/// <summary>
	/// Values are single bits (0x4, 0x10, 0x10000), so they can be OR-ed, e.g. AddToSysMenu |
	/// AlsoChildren = 0x14. The enum carries no [Flags] attribute, so ToString of such a
	/// combination prints the bare number, 20.
	/// </summary>
	public enum LlCtlOption
	{
		AddToSysMenu = 0x00000004,
		AlsoChildren = 0x00000010,
		ConverControls = 0x00010000,
	}

	/// <summary>
	/// Bit set. Disabled is zero, so it means no other bit is set rather than being a bit to test,
	/// and HasFlag(Disabled) is true for any value. Enabled | LogToFile gives 0x41.
	/// </summary>
	[Flags]
	public enum LlDebug
	{
		Disabled = 0x0000,     // no debugging
		Enabled = 0x0001,     // enable debugging
		DWG = 0x0002,     // use DRAWDIB replacement
		NoCallbacks = 0x0004,     // dry calls: disable user callbacks
		NoStorage = 0x0008,     // disable storage class
		LogToFile = 0x0040,     //write log
		NoSysInfo = 0x0020,     //no system check
		PrinterInfo = 0x0100,     //printer check
		LicInfo = 0x0200,     //license information
	}

	/// <summary>
	/// The two values are distinct bits, so ForObjects | ForTablefields = 3 covers both.
	/// </summary>
	public enum LlDeclareChartRow
	{
		ForObjects = 0x1,
		ForTablefields = 0x2
	}

	/// <summary>
	/// Minimize and Maximize are negative and so cannot collide with the positive menu command
	/// numbers that follow.
	/// </summary>
	public enum LlDesignerAction
    {
		Minimize = -1,
		Maximize = -2,

		// menu 'File'
		FileNew = 0x020c,
		FileOpen = 0x0207,
		FileImport = 0x02d6,
		FileSave = 0x0202,
		FileSaveAs = 0x0203,
		FileExport = 0x01fd,
		FilePrintSamplePrintSamplewithFrames = 0x0201,
		FilePrintSamplePrintSamplewithoutFrames = 0x0222,
		/// <summary>
		/// Both values are derived from the entry above: 0x0222 + 3 = 0x0225 for the first page and
		/// 0x0222 + 2 = 0x0224 for the following page. Changing
		/// FilePrintSamplePrintSamplewithoutFrames moves both.
		/// </summary>
		FilePrintSampleFirstPage = FilePrintSamplePrintSamplewithoutFrames + 3,
		FilePrintSampleFollowingPage = FilePrintSamplePrintSamplewithoutFrames + 2,
		FileExit = 0x01ff,
		FileLRUlist = 0x03de,

		// menu 'Edit'
		EditUndo = 0x021c,
		EditCut = 0x01f7,
		EditCopy = 0x01f6,
		EditPaste = 0x0204,
		EditDelete = 0x01fb,
		EditRestore = 0x0339,
		EditFormatPainter = 0x0397,
		EditFormatPainterMultiple = 0x0398,
		EditCopyProjectPath = 0x0399,

		// menu 'Project'
		ProjectPageSetup = 0x0200,
		ProjectInclude = 0x023e,
		ProjectTableOfContentsAndIndex = 0x0392,
		ProjectLayerDefinitions = 0x0254,
		ProjectFilter = 0x023d,
		ProjectSumVariables = 0x02d1,
		ProjectUserVariables = 0x02d5,
		ProjectOptions = 0x02c4,
		ProjectCollectionVariables = 0x0394,
		ProjectReportParameters = 0x0393,
		ApplyProjectDesignScheme = 0x02da, 

		// menu 'Objects'
		ObjectsSelectSelectionMode = 0x0214,
		ObjectsSelectSelectAll = 0x0217,
		ObjectsSelectToggleSelection = 0x0218,
		ObjectsSelectNextObject = 0x0219,
		ObjectsSelectPreviousObject = 0x021a,

		ObjectsInsertText = 0x0212,
		ObjectsInsertGauge = 0x02e6,
		ObjectsInsertPDF = 0x02e7,
		ObjectsInsertGantt = 0x02e8,
		ObjectsInsertCheckbox = 0x02ea,
		ObjectsInsertHtml = 0x02eb,
		ObjectsInsertOLEContainer = 0x02ec,
		ObjectsInsertRectangle = 0x0210,
		ObjectsInsertEllipse = 0x0251,
		ObjectsInsertLine = 0x020e,
		ObjectsInsertPicture = 0x020f,
		ObjectsInsertBarcode = 0x020d,
		ObjectsInsertTable = 0x0211,
		ObjectsInsertFormattedText = 0x02d4,
		ObjectsInsertFormControl = 0x0215,
		ObjectsInsertFormTemplate = 0x0231,
		ObjectsInsertLLXObjects = 0x031f,
		ObjectsInsertMultipleCopies = 0x02d3,

		ObjectsArrangeToFront = 0x020a,
		ObjectsArrangeToBack = 0x0208,
		ObjectsArrangeOneForward = 0x020b,
		ObjectsArrangeOneBackward = 0x0209,
		ObjectsArrangeAlignment = 0x0223,

		ObjectsGroup = 0x02bf,
		ObjectsUngroup = 0x02c0,
		ObjectsAssigntoLayer = 0x02d2,
		ObjectsCopytoLayer = 0x02cf,
		ObjectsProperties = 0x01f8,
		ObjectsContents = 0x01f5,
		ObjectsFont = 0x02d9,
		ObjectsLocked = 0x0232,
		ObjectsObjectList = 0x0230,

		// menu 'View'
		ViewFull = 0x021d,
		ViewTimes2 = 0x021e,
		ViewTimes4 = 0x021f,
		ViewTimes8 = 0x0220,
		ViewLayout = 0x02dd,
		ViewLayoutPreview = 0x02de,
		ViewPreview = 0x02df,

		ViewWindowsPreview = 0x0068,
		ViewWindowsVariables = 0x0067,
		ViewWindowsLayers = 0x006b,
		ViewWindowsObjectList = 0x006e,
		ViewWindowsPropertyWindow = 0x006f,
		ViewWindowsTableStructure = 0x0348,
		ViewWindowsRulers = 0x0066,
		ViewWindowsToolbarActions = 0x0069,
		ViewWindowsToolbarObjects = 0x006a,

		ViewLineTypesHeader = 0x008f,
		ViewLineTypesData = 0x008e,
		ViewLineTypesFooter = 0x008d,
		ViewLineTypesGroupHeader = 0x008c,
		ViewLineTypesGroupFooter = 0x008b,

		// menu 'Help'
		HelpContextSensitive = 0x02ce,
		HelpContents = 0x024e,

		ZoomTimes2 = 0x034a,
		ZoomRevert = 0x034b,
		ZoomFit = 0x034c,

		AlignToLeftFrameEdge = 0x0229,
		AlignToRightFrameEdge = 0x022a,
		AlignToTopFrameEdge = 0x022b,
		AlignToBottomFrameEdge = 0x022c,
		ExpandToFitFrameHorizontally = 0x022d,
		ExpandToFitFrameVertically = 0x022e,
		EvenlyDistributeSpacesHorizontally = 0x02c8,
		EvenlyDistributeSpacesVertically = 0x02c9,

		Zoomfactor = 0x038e,
		DesignLanguage = 0x0390,

		Search = 0x02c1,
		SearchAgain = 0x02be,
		Replace = 0x0329,
	}

	/// <summary>
	/// Preview and export steps run in the same order, and each export value is its preview
	/// counterpart plus 4. For example, StartPreview 1 pairs with StartExport 5, and
	/// GetPreviewJobState 4 pairs with GetExportJobState 8.
	/// </summary>
	public enum LlDesignerPrintJob
    {
		StartPreview = 1,                     //start printing preview
		AbortPreview = 2,                     //abort print job
		FinalizePreview = 3,                     //get total page count
		GetPreviewJobState = 4,                     //returns LL_FALSE while LL is working

		StartExport = 5,
		AbortExport = 6,
		FinalizeExport = 7,
		GetExportJobState = 8,
	}

	/// <summary>
	/// Create and CreateNew are single high bits, and OpenOrCreate is their union, 0x30000000;
	/// Import is a further bit at 0x40000000. Open is zero, so it is what remains when no bit is
	/// set. HasFlag(Open) is true for every value, so test for Open by comparing with zero.
	/// </summary>
	[Flags]
	public enum LlDesignerWorkspaceFileMode
    {
		Open = 0x00000000,                     //opens always, fails if file does not exist
		Create = 0x10000000,                     //creates always
		CreateNew = 0x20000000,                     //fails if file already exists
		OpenOrCreate = Create | CreateNew,             //opens file if exists, otherwise creates it

		Import = 0x40000000,                     //opens as import (ask for rename if exists)
	}

	/// <summary>
	/// NoSaveQuery and NoSave are separate bits, so both together give 3; Default, being zero,
	/// means neither bit is set.
	/// </summary>
	[Flags]
	public enum LlDesignerWorkspaceSaveMode
    {
		Default = 0x0000,                     //default means all needed queries are open
		NoSaveQuery = 0x0001,                     //do not open query
		NoSave = 0x0002,                     //do not save the file
	}

	/// <summary>
	/// Destinations are single bits (1, 2, 4), though the enum is not marked [Flags].
	/// </summary>
	public enum LlDestination
    {
		Printer = 0x01,
		Preview = 0x02,
		File = 0x04
	}

	/// <summary>
	/// The values here and in the next two enums (Texts_3D 0x8000, Without_Bitmaps 0x2000, Alt_1
	/// 0x1000, Alt_2 0x4000) each sit on one bit above the 0–13 range of LlDialogMode, so OR-ing
	/// one onto a mode number leaves both readable. With_Bitmaps is 1, the same value as
	/// LlDialogMode.SAA.
	/// </summary>
	public enum LlDialog3DText
    {
		Texts_2D = 0,
		Texts_3D = 32768
	}

	public enum LlDialogBitmapButton
    {
		Without_Bitmaps = 8192,
		With_Bitmaps = 1
	}

	public enum LlDialogFrame
    {
		Standard = 0,
		Alt_1 = 4096,
		Alt_2 = 16384
	}

	/// <summary>
	/// Modes run from 0 to 13 with no gaps, so any mode fits in the low four bits.
	/// </summary>
	public enum LlDialogMode
    {
		DontCare = 0,
		SAA = 1,
		evrilix_1 = 2,
		evrilix_2 = 3,
		evrilix_3 = 4,
		evrilix_4 = 5,
		evrilix_5 = 6,
		evrilix_6 = 7,
		CTL3D = 8,
		Win95 = 9,
		Win98 = 10,
		Win98_Gray = 11,
		OfficeXP = 12,
		Office2003 = 13
	}

	/// <summary>
	/// Numbering starts at 1, as in LlDrilldownJob, LlDesignerPrintJob and LlExtensionType, so a
	/// zeroed default value of these enums matches none of their members.
	/// </summary>
	public enum LlDictionaryType
    {
		Static = 1,
		Identifier = 2,
		Table = 3,
		Relation = 4,
		SortOrder = 5,
	}

	/// <summary>
	/// No StructLayout attribute is given, but C# structs default to sequential layout. By default
	/// a bool field here is marshaled as a four-byte Win32 BOOL, not a single byte, and the same
	/// holds for the bool fields of LlGroup.
	/// </summary>
	public struct LlDlgEditLineExParams
    {
		public int nSize;
		public bool bEnableAskString;
    }

	/// <summary>
	/// Enable and DoModal are distinct bits; together they give 3.
	/// </summary>
	public enum LlDlgExprVarbtn
    {
		Enable = 0x0001,
		DoModal = 0x0002
	}

	public enum LlDrilldownJob
    {
		Start = 1,
		Finalize = 2,
		PrintJob_Finalize = 3,
	}

	/// <summary>
	/// Sequential layout with the Unicode charset means each string field is marshaled as a pointer
	/// to a UTF-16 string. The two IntPtr fields are 4 bytes in a 32-bit process and 8 bytes in a
	/// 64-bit one, so the offsets of all later fields depend on process bitness.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LlDrilldownJobInfo
    {
		/// <summary>
		/// Size comes first, as nSize does in the other structs here;
		/// Marshal.SizeOf(typeof(LlDrilldownJobInfo)) gives the marshaled byte count for the
		/// current process.
		/// </summary>
		public int Size;
		public int Function;
		public int UserParameter;
		public string ParentTableName;
		public string RelationName;
		public string TableName;
		public string ParentKey;
		public string ChildKey;
		public string KeyValue;
		public string ProjectFileName;
		public string PreviewFileName;
		public string TooltipText;
		public string TabText;
		public IntPtr WindowHandle;
		public int JobId;
		public IntPtr AttachInfo;
		public string ReportId;
		public string ExportFormat;
	}

	/// <summary>
	/// All codes are negative, and each trailing "#n" comment gives the absolute value.
	/// LL_ERR_BAD_OBJECTTYPE and LL_ERR_BAD_PROJECTTYPE share -3, so converting -3 back to a name
	/// may yield either one; compare these codes numerically. The -998 entry is a warning rather
	/// than an error, and LlConstants.WrnRepeatData reads its value from it.
	/// </summary>
	public enum LlError
	{
		LL_ERR_BAD_JOBHANDLE = -1,    // #1
		LL_ERR_TASK_ACTIVE = -2,    // #2
		LL_ERR_BAD_OBJECTTYPE = -3,    // #3
		LL_ERR_BAD_PROJECTTYPE = -3,    // #3
		LL_ERR_PRINTING_JOB = -4,    // #4

		LL_ERR_NO_BOX = -5,    // #5
		LL_ERR_ALREADY_PRINTING = -6,    // #6
		LL_ERR_NOT_YET_PRINTING = -7,    // #7

		LL_ERR_NO_PROJECT = -10,    // #10
		LL_ERR_NO_PRINTER = -11,    // #11
		LL_ERR_PRINTING = -12,    // #12

		LL_ERR_NEEDS_VB = -14,    // #14
		LL_ERR_BAD_PRINTER = -15,    // #15
		LL_ERR_NO_PREVIEWMODE = -16,    // #16
		LL_ERR_NO_PREVIEWFILES = -17,    // #17

		LL_ERR_PARAMETER = -18,    // #18
		LL_ERR_BAD_EXPRESSION = -19,    // #19
		LL_ERR_BAD_EXPRMODE = -20,    // #20
		LL_ERR_NO_TABLE = -21,    // #21

		LL_ERR_CFGNOTFOUND = -22,    // #22
		LL_ERR_EXPRESSION = -23,    // #23
		LL_ERR_CFGBADFILE = -24,    // #24

		LL_ERR_BADOBJNAME = -25,    // #25
		LL_ERR_NOOBJECT = -26,    // #26
		LL_ERR_UNKNOWNOBJECT = -27,    // #27
		LL_ERR_NO_TABLEOBJECT = -28,    // #28

		LL_ERR_NO_OBJECT = -29,    // #29
		LL_ERR_NO_TEXTOBJECT = -30,    // #30
		LL_ERR_UNKNOWN = -31,    // #31
		LL_ERR_BAD_MODE = -32,    // #32
		LL_ERR_CFGBADMODE = -33,    // #33

		LL_ERR_ONLYWITHONETABLE = -34,    // #34
		LL_ERR_UNKNOWNVARIABLE = -35,    // #35
		LL_ERR_UNKNOWNFIELD = -36,    // #36

		LL_ERR_UNKNOWNSORTORDER = -37,    // #37
		LL_ERR_NOPRINTERCFG = -38,    // #38
		LL_ERR_SAVEPRINTERCFG = -39,    // #39
		LL_ERR_RESERVED = -40,    // #40
		LL_ERR_NOVALIDPAGES = -41,    // #41

		LL_ERR_NOTINHOSTPRINTERMODE = -42,    // #42
		LL_ERR_NOTFINISHED = -43,    // #43
		LL_ERR_BUFFERTOOSMALL = -44,    // #44
		LL_ERR_BADCODEPAGE = -45,    // #45
		LL_ERR_CANNOTCREATETEMPFILE = -46,    // #46

		LL_ERR_NODESTINATION = -47,    // #47
		LL_ERR_NOCHART = -48,    // #48

		LL_ERR_USER_ABORTED = -99,    // #99
		LL_ERR_BAD_DLLS = -100,   // #100
		LL_ERR_NO_LANG_DLL = -101,   // #101
		LL_ERR_NO_MEMORY = -102,   // #102
		LL_ERR_WIN32ONLY = -103,   // #103
		LL_ERR_EXCEPTION = -104,   // #104

		// Warning Messages
		LL_WRN_REPEAT_DATA = -998,   // #998 - warning: repeat data

		// Error Messages about LlStgsysOpenStorage
		LL_ERR_STG_NOSTORAGE = -1000,   // #1000 - system not installed
		LL_ERR_STG_BADVERSION = -1001,   // #1001 - unknown version
		LL_ERR_STG_READ = -1002,   // #1002 - reading failed
		LL_ERR_STG_WRITE = -1003,   // #1003 - writing failed
		LL_ERR_STG_UNKNOWNSYSTEM = -1004,   // #1004 - unknown system
		LL_ERR_STG_BADHANDLE = -1005,   // #1005 - bad handle
		LL_ERR_STG_ENDOFLIST = -1006,   // #1006 - no project found
		LL_ERR_STG_BADJOB = -1007,   // #1007 - bad job data
		LL_ERR_STG_ACCESSDENIED = -1008,   // #1008 - access denied
		LL_ERR_STG_BADSTORAGE = -1009,   // #1009 - bad storage format
		LL_ERR_STG_CANNOTGETMETAFILE = -1010    // #1010 - cannot get metafile from document
	}

	/// <summary>
	/// Members run consecutively from 0 to 179 with no gaps, so each option is identified purely by
	/// its position. Inserting a member anywhere but the end would shift every following number.
	/// </summary>
	public enum LlExportOption
    {
		ExportAllInOneFile = 0,
		ExportFile = 1,
		ExportPath = 2,
		ExportTarget = 3,
		ExportQuiet = 4,
		ExportShowResult = 5,
		ExportShowResultAvailable = 6,
		ExportSendAsMail = 7,
		ExportSendAsMailAvailable = 8,
		ExportMailBody = 9,
		ExportMailHtmlBody = 10,
		ExportMailAttachmentList = 11,
		ExportMailSecureConnection = 12,
		ExportMailSmtpServerTimeOut = 13,
		ExportMailSmtpServerAddress = 14,
		ExportMailSmtpServerPort = 15,
		ExportMailSmtpUser = 16,
		ExportMailSmtpPassword = 17,
		ExportMailSmtpProxyType = 18,
		ExportMailSmtpProxyAddress = 19,
		ExportMailSmtpProxyPort = 20,
		ExportMailSmtpProxyUser = 21,
		ExportMailSmtpProxyPassword = 22,
		ExportMailSmtpSenderAddress = 23,

		ExportMailSmtpSenderName = 24,
		ExportMailSmtpReplyTo = 25,
		/// <summary>
		/// The attribute only raises a compiler warning where this member is named. The value 26
		/// stays distinct from ExportMailFrom's 27, so a stored 26 still converts to this member.
		/// </summary>
		[Obsolete("Please use ExportMailFrom instead as this option is not protocol specific.")]
		ExportMailSmtpFrom = 26,
		ExportMailFrom = 27,
		ExportMailSmtpPopBeforeSmtp = 28,
		ExportMailSmtpServerUser = 29,
		ExportMailSmtpServerPassword = 30,

		ExportMailTo = 31,
		ExportMailCc = 32,
		ExportMailBcc = 33,
		ExportMailProvider = 34,
		ExportMailSubject = 35,
		ExportMailShowDialog = 36,
		ExportMailSendResultAs = 37,
		ExportSaveAsZip = 38,
		ExportSaveAsZipAvailable = 39,
		ExportZipFile = 40,
		ExportZipPath = 41,

		ExportOnlyTableData = 42,
		ExportInfinitePage = 43,
		ExportSignResult = 44,
		ExportSignResultAvailable = 45,
		ExportSignatureProvider = 46,
		ExportSignatureProviderOption = 47,

		ExportSignatureFormat = 48,
		PictureFormat = 49,
		PictureJpegEncoding = 50,
		PictureJpegQuality = 51,
		PictureBitsPerPixel = 52,

		PictureCropFile = 53,
		PictureCropFrameWidth = 54,
		UsePosFrame = 55,

		VerbosityRectangle = 56,
		VerbosityBarcode = 57,
		VerbosityDrawing = 58,
		VerbosityEllipse = 59,
		VerbosityLine = 60,
		VerbosityText = 61,
		VerbosityTextFrames = 62,
		VerbosityRtf = 63,
		VerbosityRtfFrames = 64,
		VerbosityTable = 65,
		VerbosityTableCell = 66,
		VerbosityTableFrames = 67,

		VerbosityLLXObject = 68,
		VerbosityLLXObjectHtmlObject = 69,
		HtmlTitle = 70,
		HtmlFormHeader = 71,
		HtmlFormFooter = 72,
		LayouterPercentaged = 73,
		LayouterFixedPageHeight = 74,

		PdfTitle = 75,
		PdfSubject = 76,
		PdfKeywords = 77,
		PdfAuthor = 78,
		PdfCreator = 79,
		PdfEncryptionEncryptFile = 80,
		PdfEncryptionEnablePrinting = 81,
		PdfEncryptionEnableChanging = 82,
		PdfEncryptionEnableCopying = 83,
		PdfEncryptionEnableFillingForms = 84,
		PdfEncryptionEnableAnnotating = 85,
		PdfOwnerPassword = 86,
		PdfUserPassword = 87,
		PdfExcludedFonts = 88,
		PdfFileAttachments = 89,
		PdfConformance = 90,

		Resolution = 91,
		TxtFrameChar = 92,
		TxtSeparatorChar = 93,
		TxtIgnoreGroupLines = 94,
		TxtIgnoreHeaderFooterLines = 95,
		TxtCharset = 96,
		TtyEmulation = 97,
		TtyDestination = 98,
		TtyDefaultFilename = 99,
		TtyAdvanceAfterPrint = 100,
		TiffCompressionType = 101,
		TiffCompressionQuality = 102,
		XlsFontScalingPercentage = 103,
		XlsPrintingZoom = 104,
		XlsIgnoreGroupLines = 105,
		XlsIgnoreHeaderFooterLines = 106,
		XlsIgnoreLineWrapForDataOnlyExport = 107,
		XlsConvertNumeric = 108,
		XlsAllPagesOneSheet = 109,
		XlsWorksheetName = 110,
		XlsFileFormat = 111,
		XlsAutoFit = 112,
		XlsShowGridlines = 113,
		XmlTitle = 114,
		XhtmlUseAdvancedCss = 115,
		XhtmlToolbarType = 116,
		XhtmlTitle = 117,
		XhtmlUseSeparateCss = 118,
		JqmTitle = 119,
		JqmCDN = 120,
		JqmListDataFilter = 121,
		JqmUseDividerLines = 122,
		JqmBaseTheme = 123,
		JqmHeaderTheme = 124,
		JqmDividerTheme = 125,
		JqmColumnMode = 126,
		DocxFontScalingPercentage = 127,
		DocxLineSpacingPercentage = 128,
		DocxAllPagesOneFile = 129,
		DocxCellScalingPercentageHeight = 130,
		DocxCellScalingPercentageWidth = 131,
		DocxFloatingTableMode = 132,
		SvgTitle = 133,
		PdfZUGFeRDConformanceLevel = 134,
		PdfZUGFeRDXmlPath = 135,
		PdfZUGFeRDVersion = 136,

		PptxFontScalingPercentage = 137,
		PptxAnimation = 138,

		ExportMailPop3SocketTimeout = 139,
		ExportMailPop3SenderDomain = 140,
		ExportMailPop3ServerPort = 141,
		ExportMailPop3ServerAddress = 142,
		ExportMailPop3ServerUser = 143,
		ExportMailPop3ServerPassword = 144,
		ExportMailPop3ProxyAddress = 145,
		ExportMailPop3ProxyPort = 146,
		ExportMailPop3ProxyUser = 147,
		ExportMailPop3ProxyPassword = 148,
		ExportMailXmapiServerUser = 149,
		ExportMailXmapiServerPassword = 150,
		ExportMailXmapiSuppressLogonFailure = 151,
		ExportMailXmapiDeleteAfterSend = 152,

		ExportMailSignatureName = 153,
		JsonIndent = 154,

		DocxAuthor = 155,
		DocxTitle = 156,
		DocxKeywords = 157,
		DocxSubject = 158,
		XhtmlFixedHeader = 159,
		XlsAutoFormula = 160,
		XlsProtectionProtectSheets = 161,
		XlsProtectionProtectSheetsPassword = 162,
		XlsProtectionProtectSheetsMode = 163,
		XlsHeaderContent = 164,
		XlsHeaderMargin = 165,
		XlsFooterContent = 166,
		XlsFooterMargin = 167,

		ExportMailGraphAuthType = 168,
		ExportMailGraphClientId = 169,
		ExportMailGraphTenantId = 170,
		ExportMailGraphScope = 171,
		ExportMailGraphRedirectUri = 172,
		ExportMailGraphSecretClientKeyId = 173,
		ExportMailGraphSecretClientKeyValue = 174,
		ExportMailGraphUserName = 175,
		ExportMailGraphUserObjectId = 176,
		ExportMailGraphUserPassword = 177,
		ExportMailGraphBearerToken = 178,

		ExportMailSmtpOAuth2BearerToken = 179,
    }

	/// <summary>
	/// Targets are numbered consecutively from 0 to 23, and Preview is listed among them alongside
	/// the file formats.
	/// </summary>
	public enum LlExportTarget
    {
		Pdf = 0,
		Html = 1,
		Rtf = 2,
		Bitmap = 3,
		MetaFile = 4,
		Tiff = 5,
		MultiTiff = 6,
		Jpeg = 7,
		Png = 8,
		Xls = 9,
		Xlsx = 10,
		Docx = 11,
		Xps = 12,
		Mhtml = 13,
		Xhtml = 14,
		Svg = 15,
		Jqm = 16,
		Xml = 17,
		Text = 18,
		TextLayout = 19,
		Tty = 20,
		Preview = 21,
		Pptx = 22,
		Json = 23,
	}

	/// <summary>
	/// Numbering starts at 1, so default(LlExprType), which is zero, matches no member.
	/// </summary>
	public enum LlExprType
    {
		Double = 0x001,
		Date = 0x002,
		String = 0x003,
		Bool = 0x004,
		Drawing = 0x005,
		Barcode = 0x006,     // supported for programming only
	}

	/// <summary>
	/// Unknown is 0, so it is what default(LlExpressionPart) yields. Operators fall into
	/// consecutive bands: unary 5–6, binary 7–13 and relations 14–22. Three further unary kinds are
	/// appended at 26–28, after Function, Field and Initialize.
	/// </summary>
	public enum LlExpressionPart
    {
		Unknown = 0,

		Boolean = 1,
		Text = 2,
		Number = 3,
		Date = 4,

		UnaryOperatorSign = 5,
		UnaryOperatorNegation = 6,

		BinaryOperatorAdd = 7,
		BinaryOperatorSubtract = 8,
		BinaryOperatorMultiply = 9,
		BinaryOperatorDivide = 10,
		BinaryOperatorModulo = 11,
		BinaryOperatorAppend = 12,
		BinaryOperatorAddDateTime = 13,

		RelationXor = 14,
		RelationOr = 15,
		RelationAnd = 16,
		RelationEqual = 17,
		RelationNotEqual = 18,
		RelationGreaterThan = 19,
		RelationGreaterThanOrEqual = 20,
		RelationLessThan = 21,
		RelationLessThanOrEqual = 22,

		Function = 23,
		Field = 24,

		Initialize = 25,

		UnaryOperatorTrue = 26,
		UnaryOperatorTrueAsArgument = 27,
		UnaryOperatorFalseAsArgument = 28,
	}

	public enum LlExtensionType
    {
		Export = 0x01,
		Barcode = 0x02,
		Object = 0x03,	// Extension DLL that may create additional rendering output (such as a new file)
		Wizard = 0x04,	// Extension DLL that allows the addition of wizard-like entires to the "New .." dialog
	}

	/// <summary>
	/// Each value joins a category bit in the high bits with a subtype in the low bits. The
	/// categories are drawing 0x20000000, text 0x10000000, numeric 0x08000000, date 0x04000000,
	/// boolean 0x02000000, RTF 0x01000000, barcode 0x40000000, and HTML and PDF just below; e.g.
	/// Numeric_Integer = 0x08000000 + 2. Several names share a value (Text and Text_Allow_Wordwrap;
	/// Barcode and Barcode_EAN13; Date_Delphi, Date_MS and Date_OLE), so Enum.GetName on such a
	/// value may return any of them.
	/// </summary>
	public enum LlFieldType
    {
		Text = 0x10000000,
		Text_Allow_Wordwrap = 0x10000000,	// Marked as Text with automatic line breaks
		Text_Deny_Wordwrap = 0x10000001,		// Marked as Text without line breaks
		Text_Force_Wordwrap = 0x10000002,	// Marked as Text with automatic line breaks
		Numeric = 0x08000000,
		Numeric_Localized = 0x08000001,
		Numeric_Integer = 0x08000002,
		Boolean = 0x02000000,
		Drawing = 0x20000000,
		Drawing_hMeta = 0x20000001,
		Drawing_UserObject = 0x20000002,
		Drawing_UserObject_Dialog = 0x20000003,
		Drawing_hBitmap = 0x20000004,
		Drawing_hIcon = 0x20000005,
		Drawing_hEMeta = 0x20000006,
		RTF = 0x01000000,
		Barcode = 0x40000000,
		Barcode_EAN13 = 0x40000000,
		Barcode_EAN8 = 0x40000001,
		Barcode_UPCA = 0x40000002,
		Barcode_UPCE = 0x40000003,
		Barcode_Code3of9 = 0x40000004,
		Barcode_Code2of5_Industrial = 0x40000005,
		Barcode_Code2of5_Interleaved = 0x40000006,
		Barcode_Code2of5_Datalogic = 0x40000007,
		Barcode_Code2of5_Matrix = 0x40000008,
		Barcode_Postnet = 0x40000009,
		Barcode_FIM = 0x4000000A,
		Barcode_Codabar = 0x4000000B,
		Barcode_EAN128 = 0x4000000C,
		Barcode_CODE128 = 0x4000000D,
		Barcode_DP_Leitcode = 0x4000000E,
		Barcode_DP_Identcode = 0x4000000F,
		Barcode_German_Parcel = 0x40000010,
		Barcode_Code93 = 0x40000011,
		Barcode_MSI = 0x40000012,
		Barcode_Code11 = 0x40000013,
		Barcode_MSI_10_CD = 0x40000014,
		Barcode_MSI_10_10 = 0x40000015,
		Barcode_MSI_11_10 = 0x40000016,
		Barcode_MSI_10_Plain = 0x40000017,

		Barcode_PDF417 = 0x40000040,
		Barcode_Maxicode = 0x40000041,
		Barcode_Maxicode_UPS = 0x40000042,
		/// <summary>
		/// Barcode_With_Text 0x100 and Barcode_Without_Text 0x200 lie above the low range used by
		/// the barcode subtypes, which reaches 0x49. OR-ing one onto a barcode type therefore keeps
		/// both parts, e.g. Barcode_EAN13 | Barcode_With_Text = 0x40000100. Barcode_Text_DontCare
		/// is zero and adds nothing.
		/// </summary>
		Barcode_With_Text = 0x00000100,
		Barcode_Without_Text = 0x00000200,
		Barcode_Text_DontCare = 0x00000000,
		Barcode_Datamatrix = 0x40000044,
		Barcode_Aztec = 0x40000045,
		Barcode_QR = 0x40000046,

		Barcode_PZN = 0x4000001C,
		Barcode_Code39_Ext = 0x4000001D,
		Barcode_Japanese_Postal = 0x4000001E,
		Barcode_SSCC = 0x40000021,
		Barcode_ISBN = 0x40000022,
		Barcode_GS1 = 0x40000023,
		Barcode_GS1_Truncated = 0x40000024,
		Barcode_GS1_Stacked = 0x40000025,
		Barcode_GS1_Stacked_Omni = 0x40000026,
		Barcode_GS1_Limited = 0x40000027,
		Barcode_GS1_Expanded = 0x40000028,
		Barcode_PZN8 = 0x4000002A,
		Barcode_IntelligentMail = 0x40000029,
		Barcode_MicroPDF417 = 0x40000048,
		Barcode_PremiumAddress = 0x40000047,
		Barcode_EPC = 0x40000049,

		Barcode_CodablockF = 0x4000002D,
		Barcode_Pharmacode = 0x4000002E,

		Date = 0x04000000,
		Date_Delphi1 = 0x04000001,
		Date_Delphi = 0x04000002,
		Date_MS = 0x04000002,        // COM => Date
		Date_OLE = 0x04000002,        // OLE Date
		Date_VFoxPro = 0x04000003,
		Date_DMY = 0x04000004,
		Date_MDY = 0x04000005,
		Date_YMD = 0x04000006,
		Date_YYYYMMDD = 0x04000007,
		Date_Localized = 0x04000008,
		HTML = 0x00800000,
		PDF = 0x00400000,
		/// <summary>
		/// 0x80000000 does not fit in int, so the cast must be unchecked; it yields int.MinValue,
		/// the sign bit alone, making this the only negative field type.
		/// </summary>
		DelayedValue = unchecked((int)0x80000000),
		/// <summary>
		/// The table field values, from 0x8000 down to 0x800, are single bits lying between the
		/// barcode text bits (0x100, 0x200) and the category bits. Unknown is 0x801, numerically
		/// TableGroupFooterField plus 1, not a separate bit.
		/// </summary>
		TableFooterField = 0x00008000,
		TableGroupField = 0x00004000,
		TableHeaderField = 0x00002000,
		TableBodyField = 0x00001000,
		TableGroupFooterField = 0x00000800,
		Unknown = 0x00000801

	}

	public enum LlFileType
    {
		Sketch = 0,
		Project = 1,
		PrinterSettings = 2,
	}

	public enum LlGetChartObjectCount
    {
		ChartObjects = 1,
		ChartObjectsBeforeTable = 2,
		ChartObjectsChartColumns = 3,
	}

	/// <summary>
	/// Sequential layout by default. The IntPtr handles and pointers change size with process
	/// bitness, so the byte offsets of later fields differ between 32-bit and 64-bit processes. The
	/// bool fields marshal as four-byte values.
	/// </summary>
	public struct LlGroup
    {
		public int nSize;

		public IntPtr hRefDC;
		public IntPtr hPaintDC;
		public RECT rcPaint;

		public IntPtr fntHeader;
		public IntPtr fntBody;
		public IntPtr fntFooter;

		public int nHeight;

		public bool bPaint;
		public bool bFrameLeft;
		public bool bFrameRight;
		public int lParam;
		public IntPtr lpParam;

		public int nColumns;
		public IntPtr lpColumns;
	}

	/// <summary>
	/// The values are 1, 3 and 4; no member uses 2.
	/// </summary>
	public enum LlHelpType
    {
		ShowContextHelp = 0x0001,
		ShowIndex = 0x0003,
		ShowHelpOnHelp = 0x0004,
	}

	public enum LlHyperlinkAction
    {
		QueryTooltip = 0,
		RightButtonAllowed = 1,
		LeftClicked = 2,
		RightClicked = 3,
	}

	/// <summary>
	/// Bit set: Variables | Fields = 3, and all six bits together give 0x3F.
	/// </summary>
	[Flags]
	public enum LlIdentifierType
    {
		Variables = 0x0001,
		Fields = 0x0002,
		ChartFields = 0x0004,
		Tables = 0x0008,
		Relations = 0x0010,
		Files = 0x0020,	// Project files such as pictures, templates, layouts etc.
	}

	/// <summary>
	/// The attributes hide this enum from IntelliSense and from property grids, but it stays public
	/// and usable from code.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum LlItemPathReplaceFileType
	{
		Drawing = 0,
		Drilldown = 1,
		Template = 2,
		ReportSection_TOC = 3,
		ReportSection_Index = 4,
		ReportSection_GTC = 5,
	}

	/// <summary>
	/// Language numbers are not consecutive. Default is -1, below German's 0, the lowest real code.
	/// </summary>
	public enum LlLanguage
    {
		Default = -1,
		German = 0,
		English = 1,
		Chinese = 9,
		Czech = 11,
		Dutch = 13,
		French = 18,
		Italian = 24,
		Japanese = 25,
		Portuguese = 31,
		Russian = 33,
		Slovak = 34,
		Spanish = 37
	}

	/// <summary>
	/// Five four-byte int fields, so Marshal.SizeOf gives 20 whatever the process bitness.
	/// </summary>
	public struct LlMeterInfo
    {
		public int nSize;
		public int hWnd;
		public int nTotal;
		public int nCurrent;
		public int nJob;
	}

	public enum LlMeterJob
    {
		Load = 1,
		Save = 2,
		ConsistencyCheck = 3
	}

	public enum LlMetric
    {
		Inch_1_100 = 0,
		Millimeter_1_10 = 1
	}

	/// <summary>
	/// Disable is zero, so default(LlNewExpressions) is Disable.
	/// </summary>
	public enum LlNewExpressions
    {
		Disable = 0,
		Formula = 1,
		Enhanced = 2,
	}
}
