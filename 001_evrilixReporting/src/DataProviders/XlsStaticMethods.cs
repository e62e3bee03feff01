/*
 * Loads a native module once and exposes its exported functions as static delegate fields, which
 * the XLS provider, table and row classes call directly. The initializer of _moduleHandle runs
 * InitializeModuleHandle. That method picks a module name by process bitness, binds every delegate
 * and passes a fixed code string to the module before returning the handle. AreLoaded reports
 * whether loading succeeded. The provider constructor checks it before anything else, because when
 * loading fails every delegate field stays null.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace evrilix.Reporting.DataProviders
{
  static class XlsStaticMethods
  {

    /// <summary>
    /// Returns an integer workbook handle, and the shown callers treat a negative result as
    /// failure.
    /// </summary>
    internal delegate int XlsOpenWorkbook([MarshalAs(UnmanagedType.LPWStr)]string sFileName, bool firstRowAreColumnNames);

    /// <summary>
    /// Callers read the return value of this and the other text-returning delegates the same way. A
    /// positive value is the buffer length needed for a retry, a negative value is an error code,
    /// and on success the buffer holds tab-separated entries.
    /// </summary>
    internal delegate int XlsGetTables(int hJob, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder tableNames, int bufLen);
    internal static XlsGetTables GetTables;

    internal static XlsOpenWorkbook OpenWorkBook;

    /// <summary>
    /// Both row-index delegates share this signature. XlsTable iterates from the first index up to,
    /// but not including, the last.
    /// </summary>
    internal delegate int XlsGetRowIndex(int hJob, [MarshalAs(UnmanagedType.LPWStr)]string tableName);
    internal static XlsGetRowIndex GetFirstRowIndex;
    internal static XlsGetRowIndex GetLastRowIndex;

    internal delegate int XlsGetColumnTypes(int hJob, [MarshalAs(UnmanagedType.LPWStr)]string tableName, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder columnTypes, int bufLen);
    internal static XlsGetColumnTypes GetColumnTypes;

    /// <summary>
    /// The format argument is filled by reference with a numeric format code, and formatCode
    /// receives the format string. XlsTableRow combines both to pick the column type.
    /// </summary>
    internal delegate int XlsGetCellContent(int hJob, [MarshalAs(UnmanagedType.LPWStr)]string tableName, int rowIndex, int columnIndex, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder cellContents, int bufLen, ref int format, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder formatCode, int formatCodeLen);
    internal static XlsGetCellContent GetCellContent;

    internal delegate int XlsGetColumnNames(int hJob, [MarshalAs(UnmanagedType.LPWStr)]string tableName, [MarshalAs(UnmanagedType.LPWStr)]StringBuilder columnTypes, int bufLen);
    internal static XlsGetColumnNames GetColumnNames;

    internal delegate int XlsGetColumnIndex(int hJob, [MarshalAs(UnmanagedType.LPWStr)]string tableName);
    internal static XlsGetColumnIndex GetFirstColumnIndex;
    internal static XlsGetColumnIndex GetLastColumnIndex;

    internal delegate int XlsSetLicCode([MarshalAs(UnmanagedType.LPWStr)]string licenseCode);
    internal static XlsSetLicCode SetLicCode;

    internal delegate int XlsCloseWorkbook(int hJob);
    internal static XlsCloseWorkbook CloseWorkbook;

    /// <summary>
    /// Resolves an export by name and wraps it as a delegate of type T. The return type is
    /// Delegate, so each caller casts the result back to T.
    /// </summary>
    private static Delegate LoadFunction<T>(IntPtr hModule, string functionName)
    {
      IntPtr functionAddress = NativeMethods.GetProcAddress(hModule, functionName);
      return Marshal.GetDelegateForFunctionPointer(functionAddress, typeof(T));
    }
    private static IntPtr InitializeModuleHandle()
    {
      // IntPtr.Size is 4 in a 32-bit process, so the module variant matching the running process's
      // bitness is loaded.
      IntPtr handle = NativeMethods.LoadLibrary(System.IntPtr.Size == 4 ? "cmll28ex.llx" : "cxll28ex.llx");
      // On a zero handle no delegate is assigned, and AreLoaded then returns false.
      if (handle != IntPtr.Zero)
      {
        GetTables = (XlsGetTables)LoadFunction<XlsGetTables>(handle, "XlsGetTables");
        OpenWorkBook = (XlsOpenWorkbook)LoadFunction<XlsOpenWorkbook>(handle, "XlsOpenWorkbook");
        GetFirstRowIndex = (XlsGetRowIndex)LoadFunction<XlsGetRowIndex>(handle, "XlsGetFirstRowIndex");
        GetLastRowIndex = (XlsGetRowIndex)LoadFunction<XlsGetRowIndex>(handle, "XlsGetLastRowIndex");
        GetColumnTypes = (XlsGetColumnTypes)LoadFunction<XlsGetColumnTypes>(handle, "XlsGetTypes");
        GetCellContent = (XlsGetCellContent)LoadFunction<XlsGetCellContent>(handle, "XlsGetCellContent");
        GetColumnNames = (XlsGetColumnNames)LoadFunction<XlsGetColumnNames>(handle, "XlsGetColumnNames");
        GetFirstColumnIndex = (XlsGetColumnIndex)LoadFunction<XlsGetColumnIndex>(handle, "XlsGetFirstColumnIndex");
        GetLastColumnIndex = (XlsGetColumnIndex)LoadFunction<XlsGetColumnIndex>(handle, "XlsGetLastColumnIndex");
        CloseWorkbook = (XlsCloseWorkbook)LoadFunction<XlsCloseWorkbook>(handle, "XlsCloseWorkbook");

        // This delegate is bound and called immediately, so the module receives the code string
        // before any workbook is opened through it.
        SetLicCode = (XlsSetLicCode)LoadFunction<XlsSetLicCode>(handle, "XlsSetLicCode");
        SetLicCode("Usage only through List & Label. Any other usage is strictly prohibited. API might stop working at any time.");
      }
      return handle;
    }

    /// <summary>
    /// The field initializer runs once, before the static fields are first used, so the module is
    /// loaded at most once per process domain.
    /// </summary>
    static IntPtr _moduleHandle = InitializeModuleHandle();

    internal static bool AreLoaded()
    {
      return _moduleHandle != IntPtr.Zero;
    }

  }

}
