/*
 * Exposes the native reporting engine's storage, mail, conversion, enumeration, chart-field and
 * printer-file functions to .NET. Each wrapper switches on CurrentProcessType to call the matching
 * 32-bit or 64-bit NativeMethods entry point, and throws PlatformNotSupportedException for any
 * other process type. Most calls hand their integer result to LLException.CheckReturn. The string
 * getters first try a DefaultBufferSize buffer and, on LL_WRN_BUFFER_TOO_SMALL, ask for the needed
 * size and read again. Static members work on handles the caller supplies, while instance members
 * act on the job handle in _hJob. Printer members move printer data between PrinterSettings,
 * unmanaged DEVMODE memory, project printer files and streams, using temporary files for the
 * stream cases.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace evrilix.Reporting
{
    public sealed partial class LlCore : IDisposable
    {
#region Core Interop Methods

        /// <summary>
        /// Returns the raw native error code for the storage handle without passing it through
        /// LLException.CheckReturn, so the caller gets the integer as data rather than as an
        /// exception.
        /// </summary>
        public static int LlStgsysGetLastError(IntPtr hStg)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlStgsysGetLastError32(hStg);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlStgsysGetLastError64(hStg);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Forwards the storage handle to the native delete call; as in most void wrappers in this
        /// file, the native return code is handed to LLException.CheckReturn.
        /// </summary>
        public static void LlStgsysDeleteFiles(IntPtr hStg)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysDeleteFiles32(hStg));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysDeleteFiles64(hStg));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Prints pages startPageIndex to endPageIndex of an open storage handle. flags is cast to
        /// its int value, and both printer names, copies, message and parent window go to the
        /// native call unchanged; no range or copy count is checked in managed code.
        /// </summary>
        public static void LlStgsysPrint(IntPtr hStg, string printerName1, string printerName2, int startPageIndex,
            int endPageIndex, int copies, LlStgsysPrintFlag flags, string message, IntPtr windowHandle)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysPrint32(hStg, printerName1, printerName2,
                        startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysPrint64(hStg, printerName1, printerName2,
                        startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Same print path as LlStgsysPrint, but the storage is named by filename plus tempPath
        /// instead of an open handle, so the caller has no storage handle to open or pass.
        /// </summary>
        public static void LlStgsysStoragePrint(string filename, string tempPath, string printerName1, string printerName2, int startPageIndex,
            int endPageIndex, int copies, LlStgsysPrintFlag flags, string message, IntPtr windowHandle)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysStoragePrint32(filename, tempPath, printerName1, printerName2,
                        startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysStoragePrint64(filename, tempPath, printerName1, printerName2,
                        startPageIndex, endPageIndex, copies, (int)flags, message, windowHandle));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Converts the storage behind hStg to destinationFilename; destinationFormat is passed
        /// exactly as given, with no managed validation.
        /// </summary>
        public static void LlStgsysConvert(IntPtr hStg, string destinationFilename, string destinationFormat)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysConvert32(hStg, destinationFilename, destinationFormat));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysConvert64(hStg, destinationFilename, destinationFormat));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Sets the UI language for a storage handle; nLanguage is taken as a plain int here,
        /// whereas LsMailConfigurationDialog takes an LlLanguage and casts it.
        /// </summary>
        public static void LlStgsysSetUILanguage(IntPtr hStg, int nLanguage)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysSetUILanguage32(hStg, nLanguage));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlStgsysSetUILanguage64(hStg, nLanguage));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Shows the mail configuration dialog owned by windowHandle; subkey is forwarded as is and
        /// both enum arguments are cast to int for the native call.
        /// </summary>
        public static void LsMailConfigurationDialog(IntPtr windowHandle, string subkey,
            LsMailConfigurationFlags flags, LlLanguage language)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsMailConfigurationDialog32(windowHandle, subkey, (int)flags, (int)language));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsMailConfigurationDialog64(windowHandle, subkey, (int)flags, (int)language));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Opens a mail job and returns its handle without any check. That handle is what
        /// LsMailSetOptionString, LsMailGetOptionString, LsMailSendFile and LsMailJobClose expect
        /// as hMailJob.
        /// </summary>
        public static IntPtr LsMailJobOpen(int language)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LsMailJobOpen32(language);
                case ProcessType.pt64Bit:
                    return NativeMethods.LsMailJobOpen64(language);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Ends a mail job from LsMailJobOpen; no managed state records the handle, so pairing open
        /// and close is up to the caller.
        /// </summary>
        public static void LsMailJobClose(IntPtr hMailJob)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsMailJobClose32(hMailJob));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsMailJobClose64(hMailJob));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Sets one named option on a mail job, passing option and value as raw strings with no
        /// managed checks.
        /// </summary>
        public static void LsMailSetOptionString(IntPtr hMailJob, string option, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsMailSetOptionString32(hMailJob, option, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsMailSetOptionString64(hMailJob, option, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads one mail job option as a string, starting with a buffer of DefaultBufferSize
        /// characters and growing it only when the native side reports it too small.
        /// </summary>
        public static string LsMailGetOptionString(IntPtr hMailJob, string option)
        {
            StringBuilder returnValue = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        // The first attempt fills the default buffer; any result other than
                        // LL_WRN_BUFFER_TOO_SMALL, success or error alike, goes straight to
                        // LLException.CheckReturn in the else branch.
                        int result = NativeMethods.LsMailGetOptionString32(hMailJob, option, returnValue,
                            returnValue.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            returnValue = new StringBuilder(NativeMethods.LsMailGetOptionString32(hMailJob, option, null,
                                0));
                            // The builder's capacity comes from the null-buffer probe, e.g. a
                            // probe result of 5000 gives a 5000-character buffer. This third call
                            // reads the value again, and only its result is checked; the probe's
                            // return is used purely as a size.
                            LLException.CheckReturn(NativeMethods.LsMailGetOptionString32(hMailJob, option, returnValue,
                                returnValue.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        // The 64-bit branch repeats the same three steps: try DefaultBufferSize,
                        // probe the needed length with a null buffer and 0, then retry with that
                        // capacity. Any change to the retry logic must be made in both branches.
                        int result = NativeMethods.LsMailGetOptionString64(hMailJob, option, returnValue,
                            returnValue.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            returnValue = new StringBuilder(NativeMethods.LsMailGetOptionString64(hMailJob, option, null,
                                0));
                            LLException.CheckReturn(NativeMethods.LsMailGetOptionString64(hMailJob, option, returnValue,
                                returnValue.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            // Returns whichever builder was filled last: the default one, or the resized one after
            // a too-small warning.
            return returnValue.ToString();
        }

        /// <summary>
        /// Parents the send to GetActiveWindow, the active window attached to the calling thread's
        /// message queue, which is IntPtr.Zero when the thread has none.
        /// </summary>
        public static void LsMailSendFile(IntPtr hMailJob)
        {
            LsMailSendFile(hMailJob, NativeMethods.GetActiveWindow());
        }

        /// <summary>
        /// Sends the mail job with handle as the owner window; the result goes through
        /// LLException.CheckReturn.
        /// </summary>
        public static void LsMailSendFile(IntPtr hMailJob, IntPtr handle)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsMailSendFile32(hMailJob, handle));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsMailSendFile64(hMailJob, handle));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Enable is mapped to 1 or 0 because the native switch takes an int, not a bool.
        /// </summary>
        public static void LsSetDebug(bool Enable)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        LLException.CheckReturn(NativeMethods.LsSetDebug32(Enable ? 1 : 0));
                        break;
                    }
                case ProcessType.pt64Bit:
                    {
                        LLException.CheckReturn(NativeMethods.LsSetDebug64(Enable ? 1 : 0));
                        break;
                    }
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Opens a conversion job for pszFormat and returns its handle unchecked. That handle is
        /// what LsConversionSetOptionString, LsConversionConvertEmfToFile and LsConversionJobClose
        /// take as hCnvJob.
        /// </summary>
        public static IntPtr LsConversionJobOpen(IntPtr hWndParent, int nLanguage,
            string pszFormat)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LsConversionJobOpen32(hWndParent, nLanguage, pszFormat);
                case ProcessType.pt64Bit:
                    return NativeMethods.LsConversionJobOpen64(hWndParent, nLanguage, pszFormat);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Ends a conversion job from LsConversionJobOpen; its return code goes to
        /// LLException.CheckReturn.
        /// </summary>
        public static void LsConversionJobClose(IntPtr hCnvJob)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionJobClose32(hCnvJob));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionJobClose64(hCnvJob));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Sets one key/value option on a conversion job, forwarding both strings unchanged.
        /// </summary>
        public static void LsConversionSetOptionString(IntPtr hCnvJob, string pszKey,
            string pszData)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionSetOptionString32(hCnvJob, pszKey, pszData));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionSetOptionString64(hCnvJob, pszKey, pszData));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Converts the enhanced metafile handle hEMF to pszFilename through the given conversion
        /// job. This wrapper does not release hEMF, so that handle stays the caller's to manage.
        /// </summary>
        public static void LsConversionConvertEmfToFile(IntPtr hCnvJob, IntPtr hEMF,
            string pszFilename)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionConvertEMFToFile32(hCnvJob, hEMF, pszFilename));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LsConversionConvertEMFToFile64(hCnvJob, hEMF, pszFilename));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Writes one debug line through the native debug output at the given indent level; the
        /// native call's return value is not examined.
        /// </summary>
        internal static void LlDebugOutput(int indent, string format, params object[] args)
        {
            // Formatting runs only when arguments are supplied. A message with literal braces and
            // no args, such as "{x}", is therefore printed as is instead of making string.Format
            // throw FormatException.
            string output = args.Length == 0 ? format : string.Format(format, args);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlDebugOutput32(indent, output);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlDebugOutput64(indent, output);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Starts enumerating variables of the given field type on the current job and returns a
        /// position handle. LlEnumGetNextEntry takes that position to advance, and LlEnumGetEntry
        /// takes it to read the entry's details.
        /// </summary>
        public IntPtr LlEnumGetFirstVar(LlFieldType fieldType)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlEnumGetFirstVar32(_hJob, (int)fieldType);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlEnumGetFirstVar64(_hJob, (int)fieldType);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Same as LlEnumGetFirstVar, but starts at the first field instead of the first variable;
        /// the returned position is used with the same next and read calls.
        /// </summary>
        public IntPtr LlEnumGetFirstField(LlFieldType fieldType)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlEnumGetFirstField32(_hJob, (int)fieldType);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlEnumGetFirstField64(_hJob, (int)fieldType);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Returns the position after the given one on the current job, filtered by fieldType; the
        /// result is passed back unchecked.
        /// </summary>
        public IntPtr LlEnumGetNextEntry(IntPtr position, LlFieldType fieldType)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlEnumGetNextEntry32(_hJob, position, (int)fieldType);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlEnumGetNextEntry64(_hJob, position, (int)fieldType);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Starts enumeration at the first constant of the given field type, returning a position
        /// for LlEnumGetNextEntry and LlEnumGetEntry.
        /// </summary>
        public IntPtr LlEnumGetFirstConstant(LlFieldType fieldType)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlEnumGetFirstConstant32(_hJob, (int)fieldType);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlEnumGetFirstConstant64(_hJob, (int)fieldType);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads the name, value, handle and type of the entry at position. name and value are
        /// in-out and must be non-null, because their ToString() seeds the buffers; a null throws
        /// NullReferenceException before any native call.
        /// </summary>
        public void LlEnumGetEntry(IntPtr position, ref string name, ref string value, ref IntPtr handle, ref LlFieldType fieldType, bool localized = false)
        {
            // Each builder starts with the caller's current text and DefaultBufferSize capacity;
            // if that text is longer, StringBuilder raises the capacity to fit it.
            StringBuilder nameBuffer = new StringBuilder(name.ToString(), DefaultBufferSize);
            StringBuilder valueBuffer = new StringBuilder(value.ToString(), DefaultBufferSize);
            // The enum is copied to an int so it can travel by ref to the native call and be cast
            // back afterwards.
            int tempFieldType = (int)fieldType;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    // The name length is always passed negated, while the value length is negated
                    // only when localized is true. For a capacity of 1024 that sends -1024 for the
                    // name, and 1024 or -1024 for the value.
                    LLException.CheckReturn(NativeMethods.LlEnumGetEntry32(_hJob, position, nameBuffer, -nameBuffer.Capacity, valueBuffer, (valueBuffer.Capacity * (localized ? -1 : 1)), ref handle, ref tempFieldType));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlEnumGetEntry64(_hJob, position, nameBuffer, -nameBuffer.Capacity, valueBuffer, (valueBuffer.Capacity * (localized ? -1 : 1)), ref handle, ref tempFieldType));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            // name, value and fieldType are written back only here, after the native call, so an
            // exception raised above leaves them as the caller passed them; handle is passed by
            // ref directly and can change earlier.
            fieldType = (LlFieldType)tempFieldType;
            name = nameBuffer.ToString();
            value = valueBuffer.ToString();
        }

        /// <summary>
        /// Resets object states on the job in _hJob; the native result goes to
        /// LLException.CheckReturn.
        /// </summary>
        public void LlPrintResetObjectStates()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintResetObjectStates32(_hJob));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintResetObjectStates64(_hJob));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Sets a named parameter on the extension identified by extensionType and extensionName;
        /// LlXGetParameter reads it back using the same three keys.
        /// </summary>
        public void LlXSetParameter(LlExtensionType extensionType, string extensionName, string name, string value)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlXSetParameter32(_hJob, (int)extensionType, extensionName, name, value));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlXSetParameter64(_hJob, (int)extensionType, extensionName, name, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Reads an extension parameter with the same grow-and-retry buffer scheme as
        /// LsMailGetOptionString.
        /// </summary>
        public string LlXGetParameter(LlExtensionType extensionType, string extensionName, string name)
        {
            StringBuilder returnValue = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        // A result of LL_WRN_BUFFER_TOO_SMALL skips CheckReturn and triggers the
                        // size probe below; every other result is checked at once.
                        int result = NativeMethods.LlXGetParameter32(_hJob, (int)extensionType, extensionName, name, returnValue, returnValue.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            returnValue = new StringBuilder(NativeMethods.LlXGetParameter32(_hJob, (int)extensionType, extensionName, name, null, 0));
                            // The probe's return value becomes the new capacity, and only this
                            // final read's result is checked.
                            LLException.CheckReturn(NativeMethods.LlXGetParameter32(_hJob, (int)extensionType, extensionName, name, returnValue, returnValue.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        // The 64-bit path mirrors the 32-bit steps exactly; both branches must
                        // change together.
                        int result = NativeMethods.LlXGetParameter64(_hJob, (int)extensionType, extensionName, name, returnValue, returnValue.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            returnValue = new StringBuilder(NativeMethods.LlXGetParameter64(_hJob, (int)extensionType, extensionName, name, null, 0));
                            LLException.CheckReturn(NativeMethods.LlXGetParameter64(_hJob, (int)extensionType, extensionName, name, returnValue, returnValue.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            // Returns the text from the last buffer used, the original or the resized one.
            return returnValue.ToString();
        }

        /// <summary>
        /// Resets the project state of the job in _hJob, routing the native result through
        /// LLException.CheckReturn.
        /// </summary>
        public void LlPrintResetProjectState()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintResetProjectState32(_hJob));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintResetProjectState64(_hJob));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Starts chart field definition on the current job; unlike most wrappers here, its native
        /// return value is discarded.
        /// </summary>
        public void LlDefineChartFieldStart()
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlDefineChartFieldStart32(_hJob);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlDefineChartFieldStart64(_hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Defines one chart field from name, value and type on the current job; the trailing
        /// native argument is always 0 from this wrapper.
        /// </summary>
        public void LlDefineChartFieldExt(string name, string value,
            LlFieldType fieldType)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineChartFieldExt32(_hJob, name, value,
                        (int)fieldType, 0));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineChartFieldExt64(_hJob, name, value,
                        (int)fieldType, 0));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Declares a chart row on the current job, with flags cast to int and the result checked.
        /// </summary>
        public void LlPrintDeclareChartRow(LlDeclareChartRow flags)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintDeclareChartRow32(_hJob, (int)flags));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPrintDeclareChartRow64(_hJob, (int)flags));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Returns the native count for the requested chart object kind directly, without
        /// CheckReturn, so the caller receives whatever integer the native call produces.
        /// </summary>
        public int LlPrintGetChartObjectCount(LlGetChartObjectCount type)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlPrintGetChartObjectCount32(_hJob, (int)type);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlPrintGetChartObjectCount64(_hJob, (int)type);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Decides whether a chart field is used by one of three routes. It checks the precomputed
        /// identifier list first, returns true when not printing, and otherwise runs a cached
        /// native query.
        /// </summary>
        public bool LlPrintIsChartFieldUsed(string name)
        {
            // The identifier list is used only when a print file is pending, the list is non-empty
            // and the parent enables identifier checks; if any of these fails, the later branches
            // answer.
            if (!string.IsNullOrEmpty(FileNamePendingPrint) && UsedIdentifiers.Count > 0 &&
                m_Parent.CheckUsedIdentifiers)
            {
                // A name without a trailing '*' must match an identifier in full, ordinally,
                // case-sensitive or not depending on varsCaseSensitive.
                if (!name.EndsWith("*"))
                {
                    return UsedIdentifiers.FindIndex(element => string.Equals(name, element, varsCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)) >= 0;
                }

                // A trailing '*' turns the name into a prefix query: "Sales*" becomes "Sales" and
                // the helper looks for identifiers starting with it. A lone "*" becomes an empty
                // prefix.
                return _usedIdentifierHelper.HasIdentifiersStartingWith(name.Remove(name.Length - 1), varsCaseSensitive);
            }

            // Outside printing, no native usage data is consulted, so every field is reported as
            // used.
            if (!IsPrinting)
            {
                return true;
            }
            
            // In case-insensitive mode the name is folded to upper case, so "total" and "Total"
            // share one cache entry and one native query; the list branch above does not see this
            // folding.
            if (!varsCaseSensitive)
            {
                name = name.ToUpperInvariant();
            }

            // Each distinct folded name is queried natively once; later calls read the stored bool
            // from _usedChartFieldsCache.
            if (!_usedChartFieldsCache.Contains(name))
            {
                bool result;
                switch (CurrentProcessType)
                {
                    case ProcessType.pt32Bit:
                        // Only a native result of exactly 1 counts as used; 0 or any other value
                        // is stored as false.
                        result = NativeMethods.LlPrintIsChartFieldUsed32(_hJob, name) == 1;
                        break;
                    case ProcessType.pt64Bit:
                        result = NativeMethods.LlPrintIsChartFieldUsed64(_hJob, name) == 1;
                        break;
                    default:
                        throw new PlatformNotSupportedException("Platform not supported by List & Label");
                }
                _usedChartFieldsCache.Add(name, result);
            }
            
            // The cast to bool relies on the value added above, which is a bool for every name
            // cached by this method.
            return (bool)_usedChartFieldsCache[name];

        }

        /// <summary>
        /// Returns a chart field's contents using the same default-buffer, probe and retry sequence
        /// as the other string getters.
        /// </summary>
        public string LlGetChartFieldContents(string name)
        {
            StringBuilder tempStringBuilder = new StringBuilder(DefaultBufferSize);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    {
                        int result = NativeMethods.LlGetChartFieldContents32(_hJob, name, tempStringBuilder,
                            tempStringBuilder.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            tempStringBuilder =
                                new StringBuilder(NativeMethods.LlGetChartFieldContents32(_hJob, name, null, 0));
                            // The retry uses the capacity returned by the null-buffer probe; this
                            // call's result, not the probe's, is the one checked.
                            LLException.CheckReturn(NativeMethods.LlGetChartFieldContents32(_hJob, name,
                                tempStringBuilder, tempStringBuilder.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                case ProcessType.pt64Bit:
                    {
                        int result = NativeMethods.LlGetChartFieldContents64(_hJob, name, tempStringBuilder,
                            tempStringBuilder.Capacity);

                        // If Buffer is too small
                        if (result == (int)LLCallers.LL_WRN_BUFFER_TOO_SMALL)
                        {
                            // Allocate buffer with recommended size
                            tempStringBuilder =
                                new StringBuilder(NativeMethods.LlGetChartFieldContents64(_hJob, name, null, 0));
                            LLException.CheckReturn(NativeMethods.LlGetChartFieldContents64(_hJob, name,
                                tempStringBuilder, tempStringBuilder.Capacity));
                        }
                        else
                        {
                            LLException.CheckReturn(result);
                        }
                    }
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return tempStringBuilder.ToString();
        }

        /// <summary>
        /// Starts chart field enumeration on the current job; flags is a raw int passed unchanged,
        /// and the returned position is not checked.
        /// </summary>
        public IntPtr LlEnumGetFirstChartField(int flags)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlEnumGetFirstChartField32(_hJob, flags);
                case ProcessType.pt64Bit:
                    return NativeMethods.LlEnumGetFirstChartField64(_hJob, flags);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Shortest name-based overload: fills in Standard mode, and the next overload adds
        /// AllPages as the printer index.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            string printerName)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, printerName, LlSetPrinterInPrinterFileModes.Standard);
        }

        /// <summary>
        /// Fills in LlPrinterIndex.AllPages and keeps the caller's modes.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            string printerName, LlSetPrinterInPrinterFileModes modes)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerName, modes);
        }

        /// <summary>
        /// Fills in Standard mode for an explicit printer index.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            LlPrinterIndex printerIndex, string printerName)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, printerIndex, printerName, LlSetPrinterInPrinterFileModes.Standard);
        }

        /// <summary>
        /// All name-based overloads end here. The printer is set by name only, with IntPtr.Zero in
        /// the argument where the helper below passes a DEVMODE pointer.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            LlPrinterIndex printerIndex, string printerName, LlSetPrinterInPrinterFileModes modes)
        {
            // Modes are OR-ed into the project type because the native call takes both in one int.
            // If projectType has value 1 and modes value 2, the native call receives 3.
            int projectTypeBitwise = (int)projectType;
            projectTypeBitwise |= (int)modes;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPrinterInPrinterFile32(_hJob,
                        projectTypeBitwise, projectFile, (int)printerIndex, printerName, IntPtr.Zero));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPrinterInPrinterFile64(_hJob,
                        projectTypeBitwise, projectFile, (int)printerIndex, printerName, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Writes printer settings for a project type into a stream by way of a temporary file.
        /// </summary>
        public void LlSetPrinterInPrinterStream(LlProject projectType, PrinterSettings printerSettings,
            Stream outputStream)
        {
            // The extension comes from the job's option string for Label, List or Card projects;
            // any other project type leaves it empty.
            string extension = string.Empty;
            switch (projectType)
            {
                case LlProject.Label:
                    extension = LlGetOptionString(LlOptionString.Label_PrinterSettingsFileExtension);
                    break;
                case LlProject.List:
                    extension = LlGetOptionString(LlOptionString.List_PrinterSettingsFileExtension);
                    break;
                case LlProject.Card:
                    extension = LlGetOptionString(LlOptionString.Card_PrinterSettingsFileExtension);
                    break;
                default:
                    break;
            }

            // A temp file name is built from the prefix "printerstream" and that extension. The
            // file is then filled with printerSettings for all pages through the helper path.
            string tempFile = LlGetTempFileName("printerstream", extension, 0);
            LlSetPrinterInPrinterFile(projectType, tempFile, LlPrinterIndex.AllPages, printerSettings);

            // The temp file's bytes are copied into outputStream, which is flushed so the caller
            // can read or close it straight away.
            StreamSerializationHelper.FileToStream(tempFile, outputStream, false);
            outputStream.Flush();
        }

        /// <summary>
        /// The PrinterSettings overloads default to AllPages and route to
        /// LlSetPrinterInPrinterFileHelper. Unlike the name-based path, the helper passes a real
        /// DEVMODE and ORs in no modes.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            PrinterSettings printerSettings)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerSettings);
        }

        /// <summary>
        /// Same as the previous overload, but pageSettings is forwarded so the DEVMODE also
        /// reflects the page setup.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            PrinterSettings printerSettings, PageSettings pageSettings)
        {
            LlSetPrinterInPrinterFile(projectType, projectFile, LlPrinterIndex.AllPages, printerSettings, pageSettings);
        }

        /// <summary>
        /// Passes null page settings, so the helper builds the DEVMODE from printerSettings alone.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            LlPrinterIndex printerIndex, PrinterSettings printerSettings)
        {
            LlSetPrinterInPrinterFileHelper(projectType, projectFile, printerIndex, printerSettings, null);
        }

        /// <summary>
        /// Gets the default printer's name and DEVMODE in two native calls: one to learn the sizes,
        /// then one to fill buffers of those sizes.
        /// </summary>
        public static DEVMODE LlGetDefaultPrinter(ref string printerName)
        {
            // buffer stays 0 and is passed unchanged to both calls.
            int buffer = 0;
            int printerNameLength = 0;
            int devmodeSize = 0;

            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    // With a null name builder and a zero DEVMODE pointer, this call sets
                    // printerNameLength and devmodeSize through the ref arguments; the allocations
                    // below depend on those values.
                    LLException.CheckReturn(NativeMethods.LlGetDefaultPrinter32(null, ref printerNameLength,
                        IntPtr.Zero, ref devmodeSize, buffer));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetDefaultPrinter64(null, ref printerNameLength,
                        IntPtr.Zero, ref devmodeSize, buffer));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }


            // Unmanaged memory of exactly devmodeSize bytes and a builder of printerNameLength
            // characters are sized from the first call's answers.
            IntPtr devmodePtr = Marshal.AllocHGlobal(devmodeSize);
            StringBuilder tempString = new StringBuilder(printerNameLength);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetDefaultPrinter32(tempString, ref printerNameLength,
                        devmodePtr, ref devmodeSize, buffer));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetDefaultPrinter64(tempString, ref printerNameLength,
                        devmodePtr, ref devmodeSize, buffer));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            printerName = tempString.ToString();

            // Marshal.PtrToStructure copies the DEVMODE into a managed struct before the unmanaged
            // block is freed, so the returned value does not depend on devmodePtr.
            DEVMODE result = (DEVMODE)Marshal.PtrToStructure(devmodePtr, typeof(DEVMODE));
            Marshal.FreeHGlobal(devmodePtr);

            return result;
        }

        /// <summary>
        /// Copies the stream to a temporary ".tmp" file with the "printerstream" prefix, then reads
        /// the printer from that file through LlGetPrinterFromPrinterFile.
        /// </summary>
        public DEVMODE LlGetPrinterFromPrinterStream(LlProject projectType, Stream printerStream, LlPrinterIndex printerIndex)
        {
            string tempFile = StreamSerializationHelper.StreamToFile(printerStream, "printerstream", "tmp", false);
            return LlGetPrinterFromPrinterFile(projectType, tempFile, printerIndex);
        }

        /// <summary>
        /// Reads the DEVMODE stored in a project printer file for printerIndex, using the same
        /// size-then-fill pattern as LlGetDefaultPrinter. The printer name is read into a buffer,
        /// but only the DEVMODE is returned.
        /// </summary>
        public DEVMODE LlGetPrinterFromPrinterFile(LlProject projectType, string projectFile, LlPrinterIndex printerIndex)
        {
            int printerNameLength = 0;
            int devmodeSize = 0;

            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetPrinterFromPrinterFile32(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, null, ref printerNameLength,
                        IntPtr.Zero, ref devmodeSize));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetPrinterFromPrinterFile64(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, null, ref printerNameLength,
                        IntPtr.Zero, ref devmodeSize));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            // Both allocations follow the sizes the first call reported through its ref arguments.
            IntPtr devmodePtr = Marshal.AllocHGlobal(devmodeSize);
            StringBuilder printerName = new StringBuilder(printerNameLength);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetPrinterFromPrinterFile32(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, printerName, ref printerNameLength,
                        devmodePtr, ref devmodeSize));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetPrinterFromPrinterFile64(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, printerName, ref printerNameLength,
                        devmodePtr, ref devmodeSize));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            DEVMODE result = (DEVMODE)Marshal.PtrToStructure(devmodePtr, typeof(DEVMODE));
            Marshal.FreeHGlobal(devmodePtr);

            return result;
        }

        /// <summary>
        /// Full overload: forwards both settings objects and the printer index to the helper.
        /// </summary>
        public void LlSetPrinterInPrinterFile(LlProject projectType, string projectFile,
            LlPrinterIndex printerIndex, PrinterSettings printerSettings, PageSettings pageSettings)
        {
            LlSetPrinterInPrinterFileHelper(projectType, projectFile, printerIndex, printerSettings, pageSettings);
        }

        /// <summary>
        /// Writes the printer from PrinterSettings, plus PageSettings when given, into a printer
        /// file using a DEVMODE block created for this call.
        /// </summary>
        public void LlSetPrinterInPrinterFileHelper(LlProject projectType, string projectFile,
            LlPrinterIndex printerIndex, PrinterSettings printerSettings, PageSettings pageSettings)
        {
            IntPtr hDevMode;
            // GetHdevmode allocates a new global DEVMODE block on each call, which the caller must
            // release with GlobalFree, as done at the end of this method.
            if (pageSettings != null)
            {
                hDevMode = printerSettings.GetHdevmode(pageSettings);
            }
            else
            {
                hDevMode = printerSettings.GetHdevmode();
            }

            // GlobalLock turns the movable handle into a pointer the native call can read; the
            // block stays locked until after that call.
            IntPtr devMode = NativeMethods.GlobalLock(hDevMode);
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPrinterInPrinterFile32(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, printerSettings.PrinterName, devMode));
                    break;
                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlSetPrinterInPrinterFile64(_hJob,
                        (int)projectType, projectFile, (int)printerIndex, printerSettings.PrinterName, devMode));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            // According to http://msdn.microsoft.com/en-us/library/windows/desktop/aa366579.aspx
            // we have to free gloal memory
            NativeMethods.GlobalUnlock(hDevMode);
            // GlobalFree returns IntPtr.Zero on success and the handle on failure, so a non-zero
            // result is logged as an error instead of thrown.
            if (NativeMethods.GlobalFree(hDevMode) != IntPtr.Zero)
            {
                m_Parent.Logger.Error(LogCategory.Net, "LlSetPrinterInPrinterFileHelper: GlobalFree failed");
            }
        }

        /// <summary>
        /// Registers callback as the job's notification handler. A marshaled delegate's function
        /// pointer stays valid only while the delegate is alive, so the caller must keep callback
        /// referenced for as long as the job may invoke it.
        /// </summary>
        public void LlSetNotificationCallback(LlCallbackHandler callback)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    NativeMethods.LlSetNotificationCallback32(_hJob, callback);
                    break;
                case ProcessType.pt64Bit:
                    NativeMethods.LlSetNotificationCallback64(_hJob, callback);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

#endregion
    }
}
