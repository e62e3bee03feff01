/*
 * Wraps the native print, expression and option calls of the reporting engine for the job handle
 * _hJob. Each method picks the 32-bit or 64-bit native export from CurrentProcessType and throws
 * PlatformNotSupportedException for any other process type. A print run starts in LlPrintStart or
 * LlPrintWithBoxStart, which call m_Parent.UpdateLLXBase(true), can force FixedPrinterName into
 * every region, and on success set IsPrinting and clear the used-field, chart-field and variable
 * caches. LlPrintFields, LlPrintFieldsEnd and LlPrintOptionsDialog end the job through
 * LlPrintEnd(0) when they fail mid-print. Expression helpers hand out native handles that must be
 * released with LlExprFree, and keep per-instance caches of parsed aggregate expressions,
 * aggregate results and used-identifier lists. Several string getters read in two passes, first
 * into a DefaultBufferSize buffer, then into a resized buffer when the engine returns -44.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Microsoft.Win32;
using System.Web;
using evrilix.Reporting.Dom;
using System.IO.MemoryMappedFiles;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;


#pragma warning disable CS1591
#pragma warning disable 1591
namespace evrilix.Reporting
{
    public sealed partial class LlCore : IDisposable
    {

        #region Print

        /// <summary>
        /// Returns the native code. -998, -996, and any code while IsPrinting is false, are passed
        /// back without CheckReturn, so callers must inspect them themselves. Any other non-zero
        /// code during printing first ends the job with LlPrintEnd(0), and the method then returns
        /// whatever LLException.CheckReturn yields for that code.
        /// </summary>
        public int LlPrintFields()
        {
            int retCode = 0;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintFields32(this._hJob);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintFields64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            // LlPrintEnd runs before CheckReturn so the job is released even if CheckReturn does
            // not return normally for this code.
            if ((retCode != 0) && (retCode != -998) && (retCode != -996) && IsPrinting)
            {
                LlPrintEnd(0);          // Error -> free print job
                return LLException.CheckReturn(retCode);
            }
            return retCode;
        }

        /// <summary>
        /// Uses the same return-code rules as LlPrintFields. -998, -996 and codes outside a running
        /// print come back unchecked, and other non-zero codes end the job before CheckReturn sees
        /// them.
        /// </summary>
        public int LlPrintFieldsEnd()
        {
            int retCode = 0;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintFieldsEnd32(this._hJob);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintFieldsEnd64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            if ((retCode != 0) && (retCode != -998) && (retCode != -996) && IsPrinting)
            {
                LlPrintEnd(0);          // Error -> free print job
                return LLException.CheckReturn(retCode);
            }
            return retCode;
        }

        /// <summary>
        /// The page number comes straight from the native call with no CheckReturn, so a negative
        /// code reaches the caller as an ordinary integer.
        /// </summary>
        public int LlPrintGetCurrentPage()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetCurrentPage32(this._hJob);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetCurrentPage64(this._hJob);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Unchecked pass-through like LlPrintGetCurrentPage; the caller gets the raw native
        /// integer.
        /// </summary>
        public int LlPrintGetItemsPerPage()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetItemsPerPage32(this._hJob);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetItemsPerPage64(this._hJob);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Unchecked pass-through; the native integer is returned as is.
        /// </summary>
        public int LlPrintGetItemsPerTable()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetItemsPerTable32(this._hJob);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetItemsPerTable64(this._hJob);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// field is handed to the native call unchanged, with no null or empty test here, and the
        /// raw result is returned without CheckReturn.
        /// </summary>
        public int LlPrintGetRemainingItemsPerTable(string field)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetRemainingItemsPerTable32(this._hJob, field);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetRemainingItemsPerTable64(this._hJob, field);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// The enum is cast to its int value. Unlike LlPrintSetOption, which routes through
        /// CheckReturn, this getter returns the native integer unchecked.
        /// </summary>
        public int LlPrintGetOption(LlPrintOption option)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetOption32(this._hJob, (int)option);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetOption64(this._hJob, (int)option);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// printerName and printerPort must not be null because ToString is called on them. Their
        /// text seeds two buffers of at least DefaultBufferSize characters, and each buffer's
        /// Capacity is passed as the size limit the native call may write.
        /// </summary>
        public void LlPrintGetPrinterInfo(ref string printerName, ref string printerPort)
        {

            StringBuilder bufPrinterName = new StringBuilder(printerName.ToString(), DefaultBufferSize);
            StringBuilder bufPrinterPort = new StringBuilder(printerPort.ToString(), DefaultBufferSize);
            int retCode = 0;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintGetPrinterInfo32(this._hJob, bufPrinterName, bufPrinterName.Capacity, bufPrinterPort, bufPrinterPort.Capacity);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintGetPrinterInfo64(this._hJob, bufPrinterName, bufPrinterName.Capacity, bufPrinterPort, bufPrinterPort.Capacity);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            // The ref parameters are overwritten before CheckReturn, so the caller sees whatever
            // the native call left in the buffers even when it reported an error.
            printerName = bufPrinterName.ToString();
            printerPort = bufPrinterPort.ToString();
            LLException.CheckReturn(retCode);
        }

        /// <summary>
        /// Unlike LlPrintFields, every non-zero code ends a running print job here, with no codes
        /// exempted, before CheckReturn is applied to it.
        /// </summary>
        public void LlPrintOptionsDialog(IntPtr windowHandle, string text)
        {
            int retCode = 0;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintOptionsDialog32(this._hJob, windowHandle, text);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintOptionsDialog64(this._hJob, windowHandle, text);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            if ((retCode != 0) && IsPrinting)
            {
                LlPrintEnd(0);          // Error -> free print job
            }
            LLException.CheckReturn(retCode);
        }

        /// <summary>
        /// windowHandle is the owner passed to the native dialog; the result goes through
        /// CheckReturn.
        /// </summary>
        public void LlPrintSelectOffsetEx(IntPtr windowHandle)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSelectOffsetEx32(this._hJob, windowHandle));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSelectOffsetEx64(this._hJob, windowHandle));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }
        /// <summary>
        /// Lets the Windows Forms message queue run before updating the progress box, unless the
        /// parent reports a web application. A NotImplementedException thrown by either call is
        /// swallowed, so the box text is still sent.
        /// </summary>
        public void LlPrintSetBoxText(string text, int progressPercentage)
        {
            try
            {
                if (!m_Parent.IsRunningInWebApp())
                {
                    DoApplicationEvents();
                }
            }
            catch (NotImplementedException)
            {
            }
            int returnCode;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    returnCode = NativeMethods.LlPrintSetBoxText32(this._hJob, text, progressPercentage);
                    break;
                case ProcessType.pt64Bit:
                    returnCode = NativeMethods.LlPrintSetBoxText64(this._hJob, text, progressPercentage);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            if (returnCode != -99)                  // Application may have cancelled PrintStart
            {
                LLException.CheckReturn(returnCode);
            }
        }

        /// <summary>
        /// Application.DoEvents processes queued window messages on the calling thread, so event
        /// handlers can run inside this call while a print job is in progress.
        /// </summary>
        private void DoApplicationEvents()
        {
            System.Windows.Forms.Application.DoEvents();
        }
        /// <summary>
        /// Typed overload; it differs from the int overload below only by the enum-to-int cast.
        /// </summary>
        public void LlPrintSetOption(LlPrintOption option, int value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOption32(this._hJob, (int)option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOption64(this._hJob, (int)option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Accepts raw option numbers, including ones the LlPrintOption enum does not name.
        /// </summary>
        public void LlPrintSetOption(int option, int value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOption32(this._hJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOption64(this._hJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Asks the native side to refresh the progress box of the current job; the result goes
        /// through CheckReturn.
        /// </summary>
        public void LlPrintUpdateBox()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintUpdateBox32(this._hJob));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintUpdateBox64(this._hJob));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /// <summary>
        /// Loads the project settings for projectType, points every region's device at
        /// FixedPrinterName and clears its Devmode. For example, FixedPrinterName Office gives
        /// Device.Name 'Office', single quotes included. Only Card, Label and List are accepted.
        /// Any other type throws before an object is created, so the finally block finds null and
        /// skips Dispose.
        /// </summary>
        private void SetFixedPrinterName(LlProject projectType)
        {
            ProjectBase projectSetting = null;
            try
            {
                switch (projectType)
                {
                    case LlProject.Card:
                        projectSetting = new ProjectCard(this.m_Parent);
                        break;
                    case LlProject.Label:
                        projectSetting = new ProjectLabel(this.m_Parent);
                        break;
                    case LlProject.List:
                        projectSetting = new ProjectList(this.m_Parent);
                        break;
                    default:
                        throw new LL_InvalidOperation_Exception();
                }
                projectSetting.GetFromParent();
                // NoAutoPropertyCorrection is set to 1 just for the region edits and reset to 0
                // after the loop completes.
                this.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);
                foreach (Region region in projectSetting.Regions)
                {
                    // string.Format wraps the name in single quotes, and the empty Devmode drops
                    // any device settings the region held before.
                    region.Device.Name = string.Format("'{0}'", FixedPrinterName);
                    region.Device.Devmode = string.Empty;
                }
                this.LlSetOption(LlOption.NoAutoPropertyCorrection, 0);
            }
            finally
            {
                // projectSetting is disposed whether the edits finished or threw.
                if (projectSetting != null)
                {
                    projectSetting.Dispose();
                }
            }
        }
        
        /// <summary>
        /// When FixedPrinterName is set, SetFixedPrinterName runs before the native start and again
        /// after it succeeded. IsPrintingEx is raised before the native call, while IsPrinting is
        /// only set once the start returned 0.
        /// </summary>
        public void LlPrintStart(LlProject projectType, string projectFile, LlPrintMode printMode)
        {
            if (m_Parent != null)
            {
                // Pairs with RemoveLLXBase(true) in the failure branch below, so a failed start
                // undoes this call.
                m_Parent.UpdateLLXBase(true);
            }
            if (!string.IsNullOrEmpty(FixedPrinterName))
            {
                SetFixedPrinterName(projectType);
            }
            IsPrintingEx = true;
            int retCode;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintStart32(this._hJob, (int)projectType, projectFile, (int)printMode, 0);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintStart64(this._hJob, (int)projectType, projectFile, (int)printMode, 0);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            if (retCode != 0)                           // Directly free print job in case of an error
            {
                // Rollback on failure. The pending file name and FixedPrinterName are cleared, so
                // the later FixedPrinterName test finds it empty if execution continues past
                // CheckReturn.
                IsPrintingEx = false;
                _fileNamePendingPrint = string.Empty;
                FixedPrinterName = string.Empty;
                if (m_Parent != null)
                {
                    m_Parent.RemoveLLXBase(true);   
                }
            }
            LLException.CheckReturn(retCode);
            if (!string.IsNullOrEmpty(FixedPrinterName))
            {
                SetFixedPrinterName(projectType);
            }
            IsPrinting = true;                          // Succeeded -> do not denie drilldown
            IsDrilldownDenied = true;                   // drilldown only in preview
            // The three caches are emptied on every successful start so entries from an earlier
            // job are not reused for this one.
            _usedFieldsCache.Clear();
            _usedChartFieldsCache.Clear();
            _usedVariablesCache.Clear();
        }

        /// <summary>
        /// Follows the same sequence as LlPrintStart and adds a progress box with owner and title.
        /// FixedPrinterName is applied only after a successful start, not before.
        /// m_Parent.LastProjectFile is recorded whatever the return code.
        /// </summary>
        public void LlPrintWithBoxStart(LlProject projectType, string projectFile, LlPrintMode printMode, LlBoxType boxType,
                    IntPtr windowHandle, string title)
        {
            if (m_Parent != null)
            {
                m_Parent.UpdateLLXBase(true);
            }
            // Marquee is sent as a fixed int value; every other box type is passed as its enum
            // value.
            int wintype = (int)boxType;
            if (boxType == LlBoxType.Marquee)
            {
                wintype = -2147483641;
            }
            IsPrintingEx = true;
            int retCode;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlPrintWithBoxStart32(this._hJob, (int)projectType, projectFile, (int)printMode, wintype, windowHandle, title);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlPrintWithBoxStart64(this._hJob, (int)projectType, projectFile, (int)printMode, wintype, windowHandle, title);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            // Only the part of projectFile before the first ';' is kept. Example:
            // C:\Reports\a.lst;x is stored as the full path C:\Reports\a.lst, and a relative name
            // is resolved against the current directory by FileInfo. Repository IDs keep their
            // text unchanged.
            if (m_Parent != null)
            {
                if (IsRepositoryID(projectFile))
                {
                    m_Parent.LastProjectFile = projectFile.Split(new Char[] { ';' })[0];
                }
                else
                {
                    FileInfo fi = new FileInfo(projectFile.Split(new Char[] { ';' })[0]);
                    m_Parent.LastProjectFile = fi.FullName;
                }
            }
            // Failure rollback matches LlPrintStart: the flags and names are cleared and the
            // parent registration is removed before CheckReturn.
            if (retCode != 0)
            {
                IsPrintingEx = false;
                _fileNamePendingPrint = string.Empty;
                FixedPrinterName = string.Empty;
                if (m_Parent != null)
                {
                    m_Parent.RemoveLLXBase(true);
                }
            }
            LLException.CheckReturn(retCode);
            if (!string.IsNullOrEmpty(FixedPrinterName))
            {
                SetFixedPrinterName(projectType);
            }
            IsPrinting = true;                          // succeeded ... therefore don't denie drilldown
            IsDrilldownDenied = true;                   // drilldown only in preview
            // The caches are cleared only after CheckReturn, as in LlPrintStart.
            _usedFieldsCache.Clear();
            _usedChartFieldsCache.Clear();
            _usedVariablesCache.Clear();            
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static bool IsRepositoryID(string value)
        {
            return value != null && value.StartsWith("repository://", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Opens the native printer setup for projectFile of projectType under windowHandle; the
        /// result goes through CheckReturn.
        /// </summary>
        public void LlPrinterSetup(IntPtr windowHandle, LlProject projectType, string projectFile)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrinterSetup32(this._hJob, windowHandle, (int)projectType, projectFile));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrinterSetup64(this._hJob, windowHandle, (int)projectType, projectFile));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// projectFile must not be null. Its text is the initial buffer content, and it is replaced
        /// by the buffer contents before CheckReturn, so the ref changes even when an error code is
        /// returned. IntPtr.Zero fills the last native argument.
        /// </summary>
        public void LlSelectFileDlgTitleEx(IntPtr windowHandle, string title, LlProject projectType, ref string projectFile)
        {
            int retCode;
            StringBuilder bufProjectFile = new StringBuilder(projectFile.ToString(), DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    retCode = NativeMethods.LlSelectFileDlgTitleEx32(this._hJob, windowHandle, title, (int)projectType,
                                bufProjectFile, bufProjectFile.Capacity, IntPtr.Zero);
                    break;
                case ProcessType.pt64Bit:
                    retCode = NativeMethods.LlSelectFileDlgTitleEx64(this._hJob, windowHandle, title, (int)projectType,
                                bufProjectFile, bufProjectFile.Capacity, IntPtr.Zero);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            projectFile = bufProjectFile.ToString();
            LLException.CheckReturn(retCode);
        }

        /// <summary>
        /// Static, because the native call takes no job handle; its return value is ignored.
        /// </summary>
        public static void LlSetDlgboxMode(int mode)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlSetDlgboxMode32(mode);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlSetDlgboxMode64(mode);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Static counterpart of LlSetDlgboxMode; the raw native value is returned.
        /// </summary>
        public static int LlGetDlgboxMode()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlGetDlgboxMode32();
                case ProcessType.pt64Bit:
                    return NativeMethods.LlGetDlgboxMode64();
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }
        #endregion

        #region Expressions

        /// <summary>
        /// Null or empty expressions map to the shared NullExpressionResult and are never cached.
        /// Otherwise, the first request for an exact expression string builds a
        /// NativeExpressionParseResult bound to this LlCore, and later requests with the same
        /// string get that same instance back.
        /// </summary>
        internal NativeExpressionParseResult GetParsedNativeAggregateExpression(string expression)
        {
            if (string.IsNullOrEmpty(expression))
            {
                return NativeExpressionParseResult.NullExpressionResult;
            }
            NativeExpressionParseResult parseresult = null;
            if (_parsedAggregateExpressionsCache.TryGetValue(expression, out parseresult))
            {
                return parseresult;
            }
            parseresult = new NativeExpressionParseResult(expression, this);
            _parsedAggregateExpressionsCache.Add(expression, parseresult);
            return parseresult;
        }

        /// <summary>
        /// Returns the cached result for functionCallId, or runs valueFactory to compute it. The
        /// ContainsKey test after the factory means that if the factory itself stored a value under
        /// the same id, that entry is kept, although this call still returns the value the factory
        /// produced.
        /// </summary>
        internal object TryGetCachedNativeAggregateResult(int functionCallId, NativeAggregateFunctionExecutor valueFactory)
        {
            object value = null;
            if (_nativeAggregateResultCache.TryGetValue(functionCallId, out value))
            {
                return value;
            }
            value = valueFactory();
            if (!_nativeAggregateResultCache.ContainsKey(functionCallId))
            {
                _nativeAggregateResultCache.Add(functionCallId, value);
            }
            return value;
        }
        /// <summary>
        /// Returns the native expression handle. LlExprGetUsedVars treats IntPtr.Zero as a parse
        /// failure, and any other handle must later be passed to LlExprFree on this job.
        /// </summary>
        public IntPtr LlExprParse(string expression, bool includeFields)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlExprParse32(this._hJob, expression, includeFields);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlExprParse64(this._hJob, expression, includeFields);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// The native type code goes through CheckReturn, and the int that comes back is cast to
        /// the LlExprType enum.
        /// </summary>
        public LlExprType LlExprType(IntPtr hExpression)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return (LlExprType)LLException.CheckReturn(NativeMethods.LlExprType32(this._hJob, hExpression));
                case ProcessType.pt64Bit:
                    return (LlExprType)LLException.CheckReturn(NativeMethods.LlExprType64(this._hJob, hExpression));
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads into a single DefaultBufferSize buffer with no retry and no return check, unlike
        /// LlExprEvaluate, so the text is limited to what fits in that capacity.
        /// </summary>
        public string LlExprError()
        {
            StringBuilder bufError = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlExprError32(this._hJob, bufError, bufError.Capacity);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlExprError64(this._hJob, bufError, bufError.Capacity);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return bufError.ToString();
        }

        /// <summary>
        /// Releases a handle from LlExprParse; the native result is ignored.
        /// </summary>
        public void LlExprFree(IntPtr hExpression)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlExprFree32(this._hJob, hExpression);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlExprFree64(this._hJob, hExpression);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads in two passes. The first call uses a DefaultBufferSize buffer. If it returns -44,
        /// a call with a null buffer and size 0 supplies an int that becomes the new StringBuilder
        /// capacity, and a third call fills that buffer and is checked. Any other first result goes
        /// straight to CheckReturn.
        /// </summary>
        public String LlExprEvaluate(IntPtr hExpression)
        {
            StringBuilder bufString = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        int retCode = NativeMethods.LlExprEvaluate32(this._hJob, hExpression, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlExprEvaluate32(this._hJob, hExpression, null, 0));
                            LLException.CheckReturn(NativeMethods.LlExprEvaluate32(this._hJob, hExpression, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        int retCode = NativeMethods.LlExprEvaluate64(this._hJob, hExpression, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlExprEvaluate64(this._hJob, hExpression, null, 0));
                            LLException.CheckReturn(NativeMethods.LlExprEvaluate64(this._hJob, hExpression, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return bufString.ToString();
        }

        /// <summary>
        /// Raw native bool for the given handle, with no return check.
        /// </summary>
        public bool LlExprIsConstant(IntPtr hExpression)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlExprIsConstant32(this._hJob, hExpression);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlExprIsConstant64(this._hJob, hExpression);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Returns distinct identifiers in first-seen order; for example, names A, B, A give [A,
        /// B]. Only requests with originalName true are cached, keyed by the exact expression text,
        /// and every caller then shares the same ReadOnlyCollection instance.
        /// </summary>
        public ReadOnlyCollection<string> LlExprGetUsedVars(string expression, bool originalName)
        {
            ReadOnlyCollection<string> cachedCollection;
            if (originalName && _usedIdentifiersCache.TryGetValue(expression, out cachedCollection))
            {
                return cachedCollection;
            }
            IntPtr hExpr = this.LlExprParse(expression, true);
            if (hExpr == IntPtr.Zero)
            {
                throw new LL_Expression_Exception(string.Format("Expression {0} could not be parsed", expression));
            }
            List<string> vars = this.LlExprGetUsedVarsExt(hExpr, originalName);
            // De-duplication keeps the first occurrence of each name and compares
            // case-sensitively, because List.Contains uses the default string equality.
            List<string> filteredList = new List<string>();
            foreach (string item in vars)
            {
                if (!filteredList.Contains(item))
                {
                    filteredList.Add(item);
                }
            }
            // The handle is freed once the names have been copied into managed strings.
            this.LlExprFree(hExpr);
            // AsReadOnly wraps filteredList, which is not referenced anywhere else afterwards, so
            // the returned collection cannot change.
            cachedCollection = filteredList.AsReadOnly();
            if (originalName)
            {
                _usedIdentifiersCache[expression] = cachedCollection;
            }
            return cachedCollection;
        }

        /// <summary>
        /// The native call fills usedVars by ref. ObjectToStringList turns an object[] into
        /// strings, and anything else into an empty list.
        /// </summary>
        internal List<string> LlExprGetUsedVarsExt(IntPtr hExpression, bool orginalName)
        {
            Object usedVars = new Object();
            switch (currentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlExprGetUsedVarsExV32(this._hJob, hExpression, ref usedVars, orginalName));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlExprGetUsedVarsExV64(this._hJob, hExpression, ref usedVars, orginalName));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return ObjectToStringList(usedVars);
        }

        /// <summary>
        /// Uses each element's ToString. A non-array argument, null included, yields an empty list.
        /// </summary>
        private List<string> ObjectToStringList(object objectArray)
        {
            List<string> stringArray = new List<String>();
            if (objectArray is object[])
            {
                foreach (object item in objectArray as object[])
                {
                    stringArray.Add(item.ToString());
                }
            }
            return stringArray;
        }
        /// <summary>
        /// Shortcut that always asks for original names.
        /// </summary>
        internal List<string> LlExprGetUsedVars(IntPtr hExpression)
        {
            return LlExprGetUsedVarsExt(hExpression, true);
        }

        /// <summary>
        /// result starts as null and is filled through ref by the native call; IntPtr.Zero goes as
        /// the last argument. The boxed value is returned after CheckReturn.
        /// </summary>
        public Object LlExprEvaluateVar(IntPtr hExpression)
        {
            Object result = null;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlExprEvaluateVar32(this._hJob, hExpression, ref result, IntPtr.Zero));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlExprEvaluateVar64(this._hJob, hExpression, ref result, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return result;
        }

        #endregion

        #region General

        /// <summary>
        /// Every LlSetOption overload ends here. For VarsAreCaseSensitive, varsCaseSensitive is set
        /// from value &gt; 0 before the native call, so the field changes even if that call then
        /// reports an error. Example: 1 sets it true, while 0 or a negative value sets it false.
        /// </summary>
        public void LlSetOption(int option, IntPtr value)
        {
            if (option == (int)LlOption.VarsAreCaseSensitive)
            {
                varsCaseSensitive = ((int)value > 0);
            }
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOption32(this._hJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOption64(this._hJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Widens the int to IntPtr so the case-sensitivity tracking above also applies to int
        /// callers.
        /// </summary>
        public void LlSetOption(int option, int value)
        {
            LlSetOption(option, (IntPtr)value);
        }

        /// <summary>
        /// Sets a preview option on this job; the result goes through CheckReturn.
        /// </summary>
        public void LlSetPreviewOption(int option, int value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPreviewOption32(this._hJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPreviewOption64(this._hJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Internal typed overload for pointer-sized values; it forwards the enum as an int.
        /// </summary>
        internal void LlSetOption(LlOption option, IntPtr value)
        {
            LlSetOption((int)option, value);
        }

        /// <summary>
        /// Typed int overload; it goes through the same IntPtr path as the others.
        /// </summary>
        public void LlSetOption(LlOption option, int value)
        {
            LlSetOption((int)option, (IntPtr)value);
        }

        /// <summary>
        /// Returns the raw pointer-sized option value without CheckReturn.
        /// </summary>
        public IntPtr LlGetOption(int option)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlGetOption32(this._hJob, option);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlGetOption64(this._hJob, option);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Static variant with an explicit job handle. LoadString(int) uses it to read the
        /// DllInstance option.
        /// </summary>
        internal static IntPtr LlGetOption(int hJob, int option)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlGetOption32(hJob, option);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlGetOption64(hJob, option);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads a string resource from the given module into a 2048-character buffer. A result of
        /// 0 or less from Win32 LoadString gives an empty string, and a longer resource is
        /// truncated to fit the buffer.
        /// </summary>
        internal static string LoadString(IntPtr libraryHandle, int resourceId)
        {
            StringBuilder stringBuilder = new StringBuilder(2048);
            if (NativeMethods.LoadString(libraryHandle, (uint)resourceId, stringBuilder, stringBuilder.Capacity) > 0)
            {
                return stringBuilder.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Fetches the module handle through LlOption.DllInstance on first use and keeps it in
        /// _libraryHandle for later calls.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string LoadString(int ressourceId)
        {
            if (_libraryHandle == IntPtr.Zero)
            {
                _libraryHandle = LlCore.LlGetOption(_hJob, (int)LlOption.DllInstance);
            }
            return LoadString(_libraryHandle, ressourceId);
        }

        /// <summary>
        /// Returns the preview option as a raw int, without CheckReturn.
        /// </summary>
        public int LlGetPreviewOption(int option)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlGetPreviewOption32(this._hJob, option);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlGetPreviewOption64(this._hJob, option);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Typed getter; it matches LlGetOption(int) except for the cast.
        /// </summary>
        public IntPtr LlGetOption(LlOption option)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlGetOption32(this._hJob, (int)option);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlGetOption64(this._hJob, (int)option);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Typed string setter; the result goes through CheckReturn.
        /// </summary>
        public void LlSetOptionString(LlOptionString option, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOptionString32(this._hJob, (int)option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOptionString64(this._hJob, (int)option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Raw-number overload of LlSetOptionString, for options the enum does not name.
        /// </summary>
        public void LlSetOptionString(int option, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOptionString32(this._hJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetOptionString64(this._hJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Delegates to the int overload and its two-pass read.
        /// </summary>
        public string LlGetOptionString(LlOptionString option)
        {
            return LlGetOptionString((int)option);
        }

        /// <summary>
        /// Uses the same two-pass read as LlExprEvaluate. On -44 it queries the length with a null
        /// buffer and size 0, then reads again into a buffer of that capacity, and only that second
        /// read is checked.
        /// </summary>
        public string LlGetOptionString(int option)
        {
            StringBuilder bufString = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        int retCode = NativeMethods.LlGetOptionString32(this._hJob, option, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlGetOptionString32(this._hJob, option, null, 0));
                            LLException.CheckReturn(NativeMethods.LlGetOptionString32(this._hJob, option, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        int retCode = NativeMethods.LlGetOptionString64(this._hJob, option, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlGetOptionString64(this._hJob, option, null, 0));
                            LLException.CheckReturn(NativeMethods.LlGetOptionString64(this._hJob, option, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return bufString.ToString();

        }

        /// <summary>
        /// Sets a string option of the running print job; the result goes through CheckReturn.
        /// </summary>
        public void LlPrintSetOptionString(LlPrintOptionString option, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOptionString32(this._hJob, (int)option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOptionString64(this._hJob, (int)option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Raw-number overload of LlPrintSetOptionString.
        /// </summary>
        public void LlPrintSetOptionString(int option, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOptionString32(this._hJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintSetOptionString64(this._hJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Delegates to the int overload below.
        /// </summary>
        public string LlPrintGetOptionString(LlPrintOptionString option)
        {
            return LlPrintGetOptionString((int)option);
        }

        /// <summary>
        /// Uses the same two-pass read as LlGetOptionString, applied to print-job string options.
        /// </summary>
        public string LlPrintGetOptionString(int option)
        {
            StringBuilder bufString = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        int retCode = NativeMethods.LlPrintGetOptionString32(this._hJob, option, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlPrintGetOptionString32(this._hJob, option, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintGetOptionString32(this._hJob, option, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        int retCode = NativeMethods.LlPrintGetOptionString64(this._hJob, option, bufString, bufString.Capacity);
                        if (retCode == -44)
                        {
                            bufString = new StringBuilder(NativeMethods.LlPrintGetOptionString64(this._hJob, option, null, 0));
                            LLException.CheckReturn(NativeMethods.LlPrintGetOptionString64(this._hJob, option, bufString, bufString.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(retCode);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return bufString.ToString();

        }

        /// <summary>
        /// Private overload taking a raw menu id; it sends the same native call as the typed
        /// overload below.
        /// </summary>
        private void LlDesignerProhibitAction(int menuId)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitAction32(_hJob, menuId));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitAction64(_hJob, menuId));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }
        /// <summary>
        /// Internal typed overload; the LlDesignerAction value is cast to its int and passed
        /// through CheckReturn.
        /// </summary>
        internal void LlDesignerProhibitAction(LlDesignerAction action)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitAction32(_hJob, (int)action));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDesignerProhibitAction64(_hJob, (int)action));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }
        #endregion
    }
}
