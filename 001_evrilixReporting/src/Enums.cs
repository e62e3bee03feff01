/*
 * Declares the enums and constant holders shared across the component, grouped by namespace: core
 * job options and project parameters, object-model chart, barcode and gauge kinds, preview licence
 * and job-state flags, designer-extension units and object options, and repository load types.
 * Members marked with Flags are bit sets combined with OR. The other enums are single choices that
 * callers cast to int, or to uint, before handing them to the engine.
 */
namespace evrilix.Reporting
{
    using System;

    // Enums and constants the component passes to the engine. The numbers matter only to the engine (here: its stand-in).
    public enum LlProject { Unknown = 0, Label = 1, List = 2, Card = 3, Index = 4, ReverseSide = 5, TableOfContents = 6, Inplace = 65536, DisableProject = 131072 }
    public enum LlPrintMode { Normal = 0, Preview = 1, Export = 2, MultiplePreview = 3 }
    public enum LlOption { DllInstance = 1, VarsAreCaseSensitive = 2, AddVarsToFields = 3, NoAutoPropertyCorrection = 4, RequestRepository = 5, RibbonDefaultEnabledState = 6, TextClipping = 7, DrillDownParameter = 8, DesignerObject = 9, DataProvider = 10 }
    public enum LlOptionString { List_PrinterSettingsFileExtension = 1, Label_PrinterSettingsFileExtension = 2, Card_PrinterSettingsFileExtension = 3 }
    public enum LlPrintOption { Copies = 0, Page = 1, Offset = 2, PrintOptionsFlags = 3 }
    public enum LlBoxType { None = 0, Normal = 1, Marquee = 2 }
    public enum LlAutoMasterMode { None = 0, AsFields = 1, AsVariables = 2 }
    /// <summary>
    /// Members run without gaps from 0 through 30, so any int in that range casts back to a named
    /// parameter.
    /// </summary>
    public enum LlProjectParameter { ActiveLayout = 0, FaxQueue = 1, FaxRecipName = 2, FaxRecipNumber = 3, FaxSenderBillingCode = 4, FaxSenderCompany = 5, FaxSenderDepartment = 6, FaxSenderName = 7, IssueCount = 8, LabelCopyCount = 9, MailBCC = 10, MailCC = 11, MailFrom = 12, MailReplyTo = 13, MailSubject = 14, MailTo = 15, MinPageCount = 16, MultiPassCondition = 17, MultiPassCount = 18, PageCondition = 19, PageWrapCondition = 20, PrintJobLanguage = 21, ProjectDescription = 22, SaveAsFilename = 23, SaveAsFormat = 24, SaveAsNoSaveQuery = 25, SaveAsShowDialog = 26, SaveAsShowResult = 27, SingleFileDrilldown = 28, SlideShowXformID = 29, SortOrderID = 30 }
    public enum LlProjectParameterCategory { User = 0 }
    /// <summary>
    /// Public and Formula both equal 0x0, so a value with neither Value, Global nor Private set
    /// means a public, local formula parameter.
    /// </summary>
    [Flags] public enum LlProjectParameterFlag { Public = 0x0, Formula = 0x0, Value = 0x1, Global = 0x2, Private = 0x4, SaveDefault = 0x10 }
    /// <summary>
    /// This enum and the two after it split the flag bits into separate axes: type uses 0x1, scope
    /// 0x2 and visibility 0x4. ORing the cast ints gives the same number as LlProjectParameterFlag,
    /// e.g. Value, Global and Private give 0x1 | 0x2 | 0x4 = 0x7.
    /// </summary>
    public enum LlProjectParameterType { Formula = 0x0, Value = 0x1 }
    public enum LlProjectParameterScope { Local = 0x0, Global = 0x2 }
    public enum LlProjectParameterVisibility { Public = 0x0, Private = 0x4 }
    public enum LlPrinterIndex { AllPages = 0, FirstPage = 1, OtherPages = 2 }
    public enum LlPrinterConfiguration { Get = 0, Set = 1 }
    public enum LlRTFTextMode { RTF = 0, Plain = 1, Evaluated = 2 }
    public enum LlSetPrinterInPrinterFileModes { Standard = 0 }
    public enum LlStgsysOption { None = 0, PageText = 1 }
    [Flags] public enum LlStgsysPrintFlag { None = 0 }
    public enum LlViewerAction { None = 0 }
    [Flags] public enum LsMailConfigurationFlags { None = 0 }
    public enum InplaceDesignerAction { CanClose = 0, Close = 1 }
    /// <summary>
    /// LlCore.IsSubscriptionVersion logs the masked licence kind under Licensing.
    /// </summary>
    public enum LogCategory { Net = 0, DataProvider = 1, Licensing = 2 }
    public enum LlVersion { Major = 1, Minor = 2 }
    /// <summary>
    /// Backed by uint so the bits can be handed on without a signed conversion. Setting both
    /// members gives 0x1 | 0x8000 = 0x8001.
    /// </summary>
    [Flags] public enum ErrorModes : uint { SEM_FAILCRITICALERRORS = 0x1, SEM_NOOPENFILEERRORBOX = 0x8000 }
    public enum LlTableOptions { None = 0 }
    public enum LlRTFContentMode { AllText = 0 }
    public enum LlRTFEditorAction { cmdFont = 0, cmdParagraph = 1 }
    public enum DataBindingMode { NoAutomaticBindings = 0, DelayAutomaticBindings = 1 }

    /// <summary>Text clipping values of LlOption.TextClipping (passed as int).</summary>
    public static class LlTextClipping { public const int CellBoundery = 1; }

    /// <summary>Return values of callbacks.</summary>
    public static class LLCallers { public const int LL_WRN_BUFFER_TOO_SMALL = (int)LlError.LL_ERR_BUFFERTOOSMALL; }
}

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Unknown takes the highest value, 32, so the named chart kinds occupy 0 through 31.
    /// </summary>
    public enum LlChartType { AreaSimple = 0, AreaStacked = 1, AreaStackedRelative = 2, Bar2D = 3, Bar2DClustered = 4, Bar2DStacked = 5, Bar2DStackedRelative = 6, Bar3D = 7, Bar3DClustered = 8, Bar3DMultiRow = 9, Bar3DStacked = 10, Bar3DStackedRelative = 11, BubbleScattered = 12, BubbleSorted = 13, Donut2D = 14, Donut3D = 15, FunnelHorizontal = 16, FunnelVertical = 17, LineMultiRow = 18, LineSimple = 19, LineStacked = 20, LineStackedRelative = 21, Pie2D = 22, Pie3D = 23, RadarClustered = 24, RadarSimple = 25, RadarStacked = 26, RadarStackedRelative = 27, Rscript = 28, ShapeFile = 29, TreeMapClustered = 30, TreeMapSimple = 31, Unknown = 32 }
    public enum LlBarcodeType { Aztec = 1, CodablockF = 2, Datamatrix = 3, EAN128 = 4, EPC = 5, Maxicode = 6, Maxicode_UPS = 7, MicroPDF417 = 8, PDF417 = 9, PremiumAddress = 10, QRCode = 11 }
    public enum LlDomControlType { Text = 0, Date = 1, MultiSelect = 2 }
    public enum LlDomCurrentObjectLevel { Object = 0, Project = 1 }
    public enum LlDomGaugeType { LinearHorizontal = 0, LinearVertical = 1, Round = 2 }
    public enum EnumCrosstabCellType { Other = 0, GroupLabel = 1, SumLabel = 2 }
    public enum LlPrintOptionString { None = 0 }
}

namespace evrilix.Reporting.Preview
{
    /// <summary>Licence kind as the engine reports it (option 184).</summary>
    [System.Flags] public enum LicenseType { None = 0, Trial = 1, Professional = 2, Enterprise = 3, VersionMask = 0xFF, NoCheck = 0x1000 }
    /// <summary>
    /// LlJobStateSave and LlJobStateRestore cast this enum to int and pass it to their int
    /// overloads, whose default is 63. Because only None is named here, any other combination has
    /// to be passed through those int overloads directly.
    /// </summary>
    [System.Flags] public enum JobStateFlags { None = 0 }
}

namespace evrilix.Reporting.DesignerExtensions
{
    public enum LlUnits { SysDefault = 0, Millimeter_1_10 = 1, Millimeter_1_100 = 2, Millimeter_1_1000 = 3, Inch_1_100 = 4, Inch_1_1000 = 5 }
    /// <summary>
    /// These bits combine, e.g. Placement together with PageIsOutOfPrintingRange gives 0x1 | 0x4 =
    /// 0x5.
    /// </summary>
    [System.Flags] public enum LlxObjectOptions { None = 0, Placement = 0x1, PrinterDC = 0x2, PageIsOutOfPrintingRange = 0x4 }

    /// <summary>COM result codes.</summary>
    public static class Constants { public const int E_NOTIMPL = unchecked((int)0x80004001); }
}

namespace evrilix.Reporting.Repository
{
    public enum LlProjectLoadType { DesignOrDOM = 0, Print = 1 }

    /// <summary>COM result codes.</summary>
    public static class WinApi { public const int S_OK = 0; public const int S_FALSE = 1; public const int E_FAIL = unchecked((int)0x80004005); }
}
