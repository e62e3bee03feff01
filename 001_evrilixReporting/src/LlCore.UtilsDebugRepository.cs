/*
 * Wraps native engine entry points for project type lookup, internal function lists and details,
 * per-thread debug sinks, expression and ID conversion, repository items, and text/variant
 * conversion. Every wrapper picks the 32-bit or 64-bit native import from CurrentProcessType and
 * throws PlatformNotSupportedException for any other value. Most pass the native return code
 * through LLException.CheckReturn. Instance methods pass this job's handle _hJob, while static
 * ones pass 0 or no job at all. Results come back through ref or out object parameters and are
 * cast or converted to strings before returning.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

using System.ComponentModel;
using System.Linq;
using evrilix.Reporting.Repository;
using LlParameter = evrilix.Reporting.Services.LlParameter;


namespace evrilix.Reporting
{
    public sealed partial class LlCore : IDisposable
	{
		#region LlUtils...

		/// <summary>
		/// Gets the project type from the project file.
		/// </summary>
		public LlProject LlUtilsGetProjectType(string projectFileOrID)
		{
			// Each wrapper below follows this pattern; here the value returned by CheckReturn is
			// cast to LlProject, so the native result itself becomes the project type.
			switch (CurrentProcessType)
			{
				case ProcessType.pt32Bit:
					return (LlProject)LLException.CheckReturn(NativeMethods.LlUtilsGetProjectType32(_hJob, projectFileOrID));

				case ProcessType.pt64Bit:
					return (LlProject)LLException.CheckReturn(NativeMethods.LlUtilsGetProjectType64(_hJob, projectFileOrID));

				default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		#endregion
		#region LlGetAvailableInternalFunctions
		/// <summary>
		/// Returns a list of all available "Internal Functions" in the used List &amp; Label license
		/// </summary>
		internal List<string> LlGetAvailableInternalFunctions()
		{
			// Seeded with a non-null object because it is passed by ref; the native call replaces
			// it with the function list.
			object result = new object();
			switch (CurrentProcessType)
			{
				case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetAvailableInternalFunctions32(_hJob, ref result));
					break;

				case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetAvailableInternalFunctions64(_hJob, ref result));
					break;

				default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
			// Only an object[] is accepted, and each element becomes its ToString text, so an
			// empty array yields an empty list; any other result type throws ListLabelException.
			if (result is object[])
				return (from object i in result as object[] select i.ToString()).ToList();
			throw new ListLabelException("Unexpected return type from LlGetAvailableInternalFunctions");
		}
        #endregion
        #region LlGetInternalFunctionInfo

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)] // specialized on internal qqq and sUml classes
        internal IInternalFunctionInfo LlGetInternalFunctionInfo(string functionName)
        {
            // The native call writes a raw IUnknown pointer into this variable.
            IntPtr resultPtr = IntPtr.Zero;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetInternalFunctionInfo32(_hJob, functionName, ref resultPtr));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetInternalFunctionInfo64(_hJob, functionName, ref resultPtr));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            // Interop doesn't handle fetching COM callable Interface objects from IUnknown so we'll do that part manually
            var resultObject = System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(resultPtr);
            // The as cast yields null when the returned COM object does not implement
            // IInternalFunctionInfo.
            return (resultObject as IInternalFunctionInfo);
        }
        #endregion

        #region Debug & Preview Utils
        /// <summary>
        /// The native return value is handed back unchanged, without CheckReturn;
        /// SetDebugSinkForCurrentThreadFromLogger passes it on the same way.
        /// </summary>
        public static IntPtr LlAddDebugSinkForCurrentThread(IntPtr debugSink)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    return NativeMethods.LlAddDebugSinkForThread32(debugSink);

                case ProcessType.pt64Bit:
                    return NativeMethods.LlAddDebugSinkForThread64(debugSink);

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Unlike adding, removal checks the native return code and throws on failure.
        /// </summary>
        public static void LlRemoveDebugSinkForCurrentThread(IntPtr pDebugSink)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRemoveDebugSinkFromThread32(pDebugSink));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRemoveDebugSinkFromThread64(pDebugSink));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }


        /// <summary>
        /// The category selects the proxy, and the second argument is always IntPtr.Zero here; the
        /// as cast returns null if the result is not an ILlDebugSink.
        /// </summary>
        internal static ILlDebugSink LlGetDebugSinkProxy(LogCategory category)
        {
            object result;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlGetDebugSinkProxyCategory32(category, IntPtr.Zero, out result));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlGetDebugSinkProxyCategory64(category, IntPtr.Zero, out result));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return result as ILlDebugSink;
        }

        internal static IntPtr SetDebugSinkForCurrentThreadFromLogger(ILlLogger logger)
        {
            // The adapter lets an ILlLogger receive the engine's debug-sink calls;
            // GetIUnknownForObject returns a pointer carrying a reference owned by this method.
            IntPtr sinkPtr = Marshal.GetIUnknownForObject(new LoggingHelper.Logger2DebugSinkAdapter(logger));
            var cs = LlAddDebugSinkForCurrentThread(sinkPtr);
            Marshal.Release(sinkPtr); // Adding it increased the ref count, so we can decrease it here... The adding method seems to increment it.
            return cs;
        }
        #endregion

        /// <summary>
        /// Expression conversion
        /// </summary>
        internal string LlExprConvertGlobalToLocal(object expression)
        {
            // The expression travels by ref: the native call replaces it with the converted
            // expression, and that result's ToString is returned.
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlExprConvertGlobalToLocal32(_hJob, ref expression));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlExprConvertGlobalToLocal64(_hJob, ref expression));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return expression.ToString();
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)] // specialized on sUml classes
        public string LlUtilsIDFromOrgID(string rawName)
        {
            // Same conversion as the static variant, but bound to this instance's job handle.
            return LlUtilsIDFromOrgIDStatic(rawName, _hJob);
        }


        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)] // specialized on sUml classes
        public static string LlUtilsIDFromOrgIDStatic(string rawName, int hJob = 0)
        {
            // Clone places the text in an object-typed variable for the by-ref native call. The
            // native result replaces only that variable, and its ToString is returned, so rawName
            // is left as it was. A null rawName throws at Clone, and hJob is 0 when the caller
            // gives none.
            var clone = rawName.Clone();
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsIDFromOrgID32(hJob, ref clone));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsIDFromOrgID64(hJob, ref clone));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return clone.ToString();
        }

        /// <summary>
        /// Create a new item from a project file or printer settings file
        /// </summary>
        /// <param name="pFileRepository">The handle to an open file repository</param>
        /// <param name="type">The type of the entry (project file or printer settings file)</param>
        /// <param name="itemId">The ID for the entry</param>
        /// <param name="parentItemId">The ID of the parent entry</param>
        /// <param name="filePath">Path to the physical file</param>
        /// <param name="importUserData">Additional data for import/restore</param>
        public void LlRepositoryCreateItemFromFile(IntPtr pFileRepository, string type, string itemId,
                                                    string parentItemId, string filePath,
                                                    string importUserData)
        {
            // The argument order differs: the native import takes itemId and parentItemId before
            // type, whereas this method's signature lists type first.
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFile32(_hJob, pFileRepository,
                                                                                          itemId, parentItemId, type,
                                                                                          filePath, importUserData));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFile64(_hJob, pFileRepository,
                                                                                          itemId, parentItemId, type,
                                                                                          filePath, importUserData));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Same as LlRepositoryCreateItemFromFile, with folderId passed ahead of itemId so the item
        /// is placed in a folder hierarchy.
        /// </summary>
        public void LlRepositoryCreateItemFromFileWithHierarchy(IntPtr pFileRepository, string type,
                                                                string folderId,
                                                                string itemId, string parentItemId, string filePath,
                                                                string importUserData)
        {
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFileWithHierarchy32(_hJob, pFileRepository,
                                                                                                        folderId,
                                                                                                        itemId, parentItemId,
                                                                                                        type, filePath,
                                                                                                        importUserData));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFileWithHierarchy64(_hJob, pFileRepository,
                                                                                                        folderId,
                                                                                                        itemId, parentItemId,
                                                                                                        type, filePath,
                                                                                                        importUserData));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Creates a new repository item of the given type without a physical file.
        /// </summary>
        public static void LlRepositoryCreateItemForType(IntPtr pFileRepository, string type, string folderId,
                                                         string itemId, string parentItemId)
        {
            // Static: it reuses the hierarchy import with job handle 0 and null filePath and
            // importUserData, so no physical file is involved.
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFileWithHierarchy32(0, pFileRepository,
                                                                                                        folderId,
                                                                                                        itemId, parentItemId,
                                                                                                        type, null, null));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromFileWithHierarchy64(0, pFileRepository,
                                                                                                        folderId,
                                                                                                        itemId, parentItemId,
                                                                                                        type, null, null));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Gets a new ID for a repository entry.
        /// </summary>
        /// <returns>Newly created ID</returns>
        public static string LlRepositoryGetNewId()
        {
            // The out argument overwrites the initial empty string; the as cast yields null if the
            // native result is not a string.
            object result = string.Empty;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryGetNewId32(out result));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryGetNewId64(out result));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return (result as string);
        }


        /// <summary>
        /// Creates a new repository item funciton object from a supplied descriptor file.
        /// </summary>
        internal static ILlRepositoryItemDescriptor LlRepositoryCreateItemFromBLOB(string descriptor)
        {
            // The direct cast throws InvalidCastException when the native object does not
            // implement ILlRepositoryItemDescriptor; a null result passes through as null.
            object itemDescriptor = null;
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromBLOB32(descriptor, out itemDescriptor));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlRepositoryCreateItemFromBLOB64(descriptor, out itemDescriptor));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            return (ILlRepositoryItemDescriptor)itemDescriptor;
        }
        #region -- UTILS for used by qqCore / ListLabelItemWrapper



        /// <summary>
        /// Turns stored text into a variant object; result is replaced by ref and returned without
        /// further conversion.
        /// </summary>
        public static object GetVariantFromProfContents(string text)
        {
            var result = new object();
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsGetVariantFromProfContentsInternal32(text, ref result));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsGetVariantFromProfContentsInternal64(text, ref result));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return result;
        }

        /// <summary>
        /// The reverse of GetVariantFromProfContents: input goes in by ref, and the ToString of the
        /// native result is returned.
        /// </summary>
        public static string GetProfContentsFromVariant(object input)
        {
            var result = new object();
            switch (CurrentProcessType)
            {
                case ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsGetProfContentsFromVariantInternal32(ref input, ref result));
                    break;

                case ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlUtilsGetProfContentsFromVariantInternal64(ref input, ref result));
                    break;

                default: throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            return result.ToString();
        }

        /// <summary>
        /// checks a lower bit field of type LlProject to distinguish lists (like NetXL or Spreadsheet) from other document types (like multi dataset list or cross tab)
        /// </summary>
        public static bool IsListProject(LlProject project)
        {
            // Keeps only the lowest four bits of the value (mask 0x0F) and compares them with
            // LlProject.List, so any flags above those four bits are ignored.
            return ((project & (LlProject)0x0F) == LlProject.List );
        }

        #endregion

		#region Job Option accessors

		[Description("Gets the internal Job-Handle used by the component. Important: Property changes if Language property is changed."), Browsable(false)]
		public int Handle { get { return _hJob; } }

		/// <summary>
		/// Returns if the component is currently printing.
		/// </summary>
		[Description("Returns if the component is currently printing."), Browsable(false)]
		public bool IsPrinting { get; private set; }

		/// <summary>
		/// Returns if the component is currently preprocessing.
		/// </summary>
		[Description("Returns if the component is currently preprocessing."), Browsable(false)]
		public bool IsPreprocessing
		{
			get
			{
				// The && short-circuits, so when not printing no native option query is made.
				return IsPrinting && LlPrintGetOption((LlPrintOption)27) == 1; // OPTION_IS_PREPROCESS
            }
		}

        internal bool IsPrintingEx { get; private set; }
        internal bool IsDrilldownDenied { get; private set; }
        /// <summary>
        /// DesignerControl.Dispose sets this to false after it has copied the design back and
        /// removed the temporary files.
        /// </summary>
        internal bool IsDesigningFromStream { get; set; }
        internal ILlDebugSink DebugSink { get { return _coreDebugSink; } }
        internal bool OwnsJob
        {
            // A plain accessor for _ownsJob; setting it triggers nothing else.
            get { return _ownsJob; }
            set { _ownsJob = value; }
        }
        #endregion

#region Current Process Type
        /// <summary>
        /// 16 * 1024 = 16384.
        /// </summary>
        private static int _bufferSize = 16 * 1024;
        private static object _preloadLock = new object();

        /// <summary>
        /// Each member is a distinct power of two, so they can be combined: NoCopyFieldlist |
        /// NoCopyDictionaries gives 0x0005.
        /// </summary>
        [Flags]
        private enum LlJobOpenCopyFlags {
            NoCopyFieldlist = 0x0001,
            NoCopyDatabaseStructure = 0x0002,
            NoCopyDictionaries = 0x0004,
            NoCopyLlXParameters = 0x0008,
        };

        internal delegate object NativeAggregateFunctionExecutor();

        /// <summary>
        /// Starts as unknown; every switch above throws PlatformNotSupportedException whenever
        /// CurrentProcessType yields that value.
        /// </summary>
        private static ProcessType currentProcessType = ProcessType.unknown;
        /// <summary>
        /// Checks if List &amp; Label is 32-bit or 64-bit.
        /// </summary>
        public enum ProcessType { unknown, pt32Bit, pt64Bit }
#endregion
    }
}
