/*
 * Forwards report-engine calls to native entry points, picking the 32-bit or 64-bit function from
 * CurrentProcessType and throwing PlatformNotSupportedException for any other process type.
 * Instance methods act on the job handle _hJob. The static LlStgsys methods act on a storage
 * handle that LlStgsysStorageOpen or LlStgsysStorageCreate returns; the caller passes it back into
 * each call and finally hands it to LlStgsysStorageClose. Several string getters start with a
 * DefaultBufferSize buffer and retry with a larger one when the first call returns -44. The
 * used-variable and used-field checks answer either from the UsedIdentifiers list or from native
 * queries that are cached per name.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace evrilix.Reporting;

public sealed partial class LlCore : IDisposable
{
	/// <summary>
	/// The identifier string goes to the native call unchanged. The returned code is passed through
	/// LLException.CheckReturn, as in most wrappers below.
	/// </summary>
	internal void LlDesignerProhibitFunction(string functionID)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlDesignerProhibitFunction32(_hJob, functionID));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlDesignerProhibitFunction64(_hJob, functionID));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}
		
	/// <summary>
	/// Passes an empty object name through unchanged to the two-argument overload.
	/// </summary>
	public void LlPrintEnableObject(bool enable)
	{
		LlPrintEnableObject(string.Empty, enable);
	}

	public void LlPrintEnableObject(string objectName, bool enable)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlPrintEnableObject32(_hJob, objectName, enable));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlPrintEnableObject64(_hJob, objectName, enable));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The project type enum is passed as its int value, and the three extension strings are passed
	/// as given.
	/// </summary>
	public void LlSetFileExtensions(LlProject projectType, string projectFileExtension, string printerFileExtension,
		string sketchFileExtension)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlSetFileExtensions32(_hJob, (int) projectType,
					projectFileExtension, printerFileExtension, sketchFileExtension));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlSetFileExtensions64(_hJob, (int) projectType,
					projectFileExtension, printerFileExtension, sketchFileExtension));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Answers from the UsedIdentifiers list when a pending print file is set, the list is
	/// non-empty and the parent has checking on. Otherwise it answers from a per-name cache filled
	/// by native queries.
	/// </summary>
	public bool LlPrintIsVariableUsed(string name)
	{
		// All three conditions must hold. An empty UsedIdentifiers list falls through to the
		// native query path even when a pending file name is set.
		if (!String.IsNullOrEmpty(FileNamePendingPrint) && UsedIdentifiers.Count > 0 && m_Parent.CheckUsedIdentifiers)
		{
			return CheckIfIdentifierIsUsed(name);
		}
		else { 
			// Outside a print run, or with checking switched off, every name reports as used. A
			// caller that filters on this result therefore drops nothing.
			if (!IsPrinting || !m_Parent.CheckUsedIdentifiers)
				return true;

			// Upper-casing before the lookup lets "Customer.Name" and "CUSTOMER.NAME" share one
			// cache entry and one native query when names are not case-sensitive.
			if (!varsCaseSensitive)
				name = name.ToUpperInvariant();
			// Each name is queried natively at most once while it stays in the cache. The stored
			// value is boxed, so the read below casts it back to bool.
			if (!_usedVariablesCache.Contains(name))
			{
				var used = false;
				switch (CurrentProcessType)
				{
					case ProcessType.pt32Bit:
						// Only a native result of exactly 1 counts as used. Any other value,
						// including a negative code, is cached as false and never reaches
						// CheckReturn.
						used = NativeMethods.LlPrintIsVariableUsed32(_hJob, name) == 1;
						break;
					case ProcessType.pt64Bit:
						used = NativeMethods.LlPrintIsVariableUsed64(_hJob, name) == 1;
						break;
					default:
						throw new PlatformNotSupportedException("Platform not supported by List & Label");
				}
					
				_usedVariablesCache.Add(name, used);
			}
			return (bool)_usedVariablesCache[name];
		}
	}

	/// <summary>
	/// Same flow as LlPrintIsVariableUsed, but it uses the field query and the separate
	/// _usedFieldsCache. Case folding still follows varsCaseSensitive. A name already cached as a
	/// variable is queried again as a field.
	/// </summary>
	public bool LlPrintIsFieldUsed(string name)
	{
		if (!String.IsNullOrEmpty(FileNamePendingPrint) && UsedIdentifiers.Count > 0 && m_Parent.CheckUsedIdentifiers)
		{
			return CheckIfIdentifierIsUsed(name);
		}
		else { 
			if (!IsPrinting || !m_Parent.CheckUsedIdentifiers)
				return true;

			if (!varsCaseSensitive)
				name = name.ToUpperInvariant();
			if (!_usedFieldsCache.Contains(name))
			{
				var used = false;
				switch (CurrentProcessType)
				{
					case ProcessType.pt32Bit:
						used = NativeMethods.LlPrintIsFieldUsed32(_hJob, name) == 1;
						break;
					case ProcessType.pt64Bit:
						used = NativeMethods.LlPrintIsFieldUsed64(_hJob, name) == 1;
						break;
					default:
						throw new PlatformNotSupportedException("Platform not supported by List & Label");
				}
					
				_usedFieldsCache.Add(name, used);
			}
			return (bool)_usedFieldsCache[name];
		}
	}

	/// <summary>
	/// When the UsedIdentifiers list applies, one lookup answers for both kinds. Otherwise the
	/// field check runs first. The || short-circuits, so a name that is a used field never triggers
	/// a variable query.
	/// </summary>
	internal bool LlPrintIsVariableOrFieldUsed(string name)
	{
		if (!String.IsNullOrEmpty(FileNamePendingPrint) && UsedIdentifiers.Count > 0 && m_Parent.CheckUsedIdentifiers)
		{
			return CheckIfIdentifierIsUsed(name);
		}
		else
		{
			return LlPrintIsFieldUsed(name) || LlPrintIsVariableUsed(name);
		}
	}

	/// <summary>
	/// A trailing asterisk turns the name into a prefix: "Order.*" is trimmed to "Order." and
	/// passed to _usedIdentifierHelper. Any other name must equal a list entry, compared ordinally
	/// and ignoring case unless varsCaseSensitive is set. A null name throws at EndsWith.
	/// </summary>
	private bool CheckIfIdentifierIsUsed(string name)
	{
		if (!name.EndsWith("*"))
		{
			return UsedIdentifiers
				.FindIndex(element => string.Equals(name, element, varsCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)) >= 0;
		}
		else
		{
			return _usedIdentifierHelper.HasIdentifiersStartingWith(name.Remove(name.Length - 1), varsCaseSensitive);
		}
	}

	/// <summary>
	/// The return code is stored rather than checked at once. This lets a running print job be
	/// ended for the -99 code before CheckReturn sees that code.
	/// </summary>
	public void LlPrintOptionsDialogTitle(nint windowHandle, string title, string text)
	{
		int ret;
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				ret = NativeMethods.LlPrintOptionsDialogTitle32(_hJob, windowHandle, title, text);
				break;
			case ProcessType.pt64Bit:
				ret = NativeMethods.LlPrintOptionsDialogTitle64(_hJob, windowHandle, title, text);
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		//User cancelled
		if (ret == -99 && IsPrinting)
			LlPrintEnd(0);
 
		// This runs on every path, including after LlPrintEnd(0), so the -99 code still reaches
		// CheckReturn once the job has been closed.
		LLException.CheckReturn(ret);
	}

	/// <summary>
	/// The project type enum is passed as its int value, and the project file name is passed
	/// unchanged.
	/// </summary>
	public void LlSetPrinterToDefault(LlProject projectType, string projectFile)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlSetPrinterToDefault32(_hJob, (int) projectType, projectFile));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlSetPrinterToDefault64(_hJob, (int) projectType, projectFile));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Static because it needs no job handle, only a window handle, the flags (passed as their int
	/// value) and the ini file name.
	/// </summary>
	public static void LlAddCtlSupport(nint windowHandle, LlCtlOption flags, string iniFile)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlAddCtlSupport32(windowHandle, (int) flags, iniFile));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlAddCtlSupport64(windowHandle, (int) flags, iniFile));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Reads the filter expression text. A buffer too small for the result is detected by the -44
	/// code and replaced by one sized from a second query.
	/// </summary>
	public string LlPrintGetFilterExpression()
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				var callStatus =  NativeMethods.LlPrintGetFilterExpression32(_hJob, sb, sb.Capacity);
				// On -44 the code calls again with a null buffer and zero capacity and uses that
				// call's return value as the new capacity. For example, a return of 600 gives a
				// 600-character builder that the third call fills. Only the third call's status is
				// checked.
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlPrintGetFilterExpression32(_hJob, null, 0));
					callStatus = NativeMethods.LlPrintGetFilterExpression32(_hJob, sb, sb.Capacity);
					LLException.CheckReturn(callStatus);
				}
				else
				{
					// Any other status is checked as-is. On success the text is already in the
					// original DefaultBufferSize builder.
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			case ProcessType.pt64Bit:
			{
				var callStatus =  NativeMethods.LlPrintGetFilterExpression64(_hJob, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlPrintGetFilterExpression64(_hJob, null, 0));
					callStatus = NativeMethods.LlPrintGetFilterExpression64(_hJob, sb, sb.Capacity);
					LLException.CheckReturn(callStatus);
				}
				else
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// The checked return code is compared with 1, so any other value that CheckReturn lets through
	/// yields false.
	/// </summary>
	public bool LlPrintWillMatchFilter()
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return LLException.CheckReturn(NativeMethods.LlPrintWillMatchFilter32(_hJob)) == 1;
			case ProcessType.pt64Bit:
				return LLException.CheckReturn(NativeMethods.LlPrintWillMatchFilter64(_hJob)) == 1;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Same pattern as LlPrintWillMatchFilter: only a checked result of 1 gives true.
	/// </summary>
	public bool LlPrintDidMatchFilter()
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return LLException.CheckReturn(NativeMethods.LlPrintDidMatchFilter32(_hJob)) == 1;
			case ProcessType.pt64Bit:
				return LLException.CheckReturn(NativeMethods.LlPrintDidMatchFilter64(_hJob)) == 1;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Uses the same -44 retry as the other getters. With raiseException false, no status is
	/// checked at all, so a failed lookup returns whatever text the builder holds instead of
	/// throwing.
	/// </summary>
	internal string LlGetFieldContents(string name, bool raiseException)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				var callStatus = NativeMethods.LlGetFieldContents32(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetFieldContents32(_hJob, name, null, 0));
					// The retry call runs in both branches so the larger buffer is filled. Its
					// status is only checked when raiseException is set.
					if (raiseException)
						LLException.CheckReturn(NativeMethods.LlGetFieldContents32(_hJob, name, sb, sb.Capacity));
					else
						NativeMethods.LlGetFieldContents32(_hJob, name, sb, sb.Capacity);
				}
				else if (raiseException)
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			case ProcessType.pt64Bit:
			{
				var callStatus = NativeMethods.LlGetFieldContents64(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetFieldContents64(_hJob, name, null, 0));
					if (raiseException)
						LLException.CheckReturn(NativeMethods.LlGetFieldContents64(_hJob, name, sb, sb.Capacity));
					else
						NativeMethods.LlGetFieldContents64(_hJob, name, sb, sb.Capacity);
				}
				else if (raiseException)
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// The public overload always checks status codes, so failures surface as exceptions.
	/// </summary>
	public string LlGetFieldContents(string name)
	{
		return LlGetFieldContents(name, true);
	}

	/// <summary>
	/// Variable counterpart of LlGetFieldContents. It uses the same -44 size query and retry and
	/// always checks the final status.
	/// </summary>
	public string LlGetVariableContents(string name)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				var callStatus = NativeMethods.LlGetVariableContents32(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetVariableContents32(_hJob, name, null, 0));
					LLException.CheckReturn(NativeMethods.LlGetVariableContents32(_hJob, name, sb, sb.Capacity));
				}
				else
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			case ProcessType.pt64Bit:
			{
				var callStatus = NativeMethods.LlGetVariableContents64(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetVariableContents64(_hJob, name, null, 0));
					LLException.CheckReturn(NativeMethods.LlGetVariableContents64(_hJob, name, sb, sb.Capacity));
				}
				else
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// Makes no size retry, so the sum text must fit in DefaultBufferSize.
	/// </summary>
	public decimal LlGetSumVariableContents(string name)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				LLException.CheckReturn(NativeMethods.LlGetSumVariableContents32(_hJob, name, sb, sb.Capacity));
				break;
			}
			case ProcessType.pt64Bit:
			{
				LLException.CheckReturn(NativeMethods.LlGetSumVariableContents64(_hJob, name, sb, sb.Capacity));
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		// decimal.Parse uses the current culture, so the engine's text must match the thread's
		// number format. For example, "1234.5" parses to 1234.5 only under a culture whose decimal
		// separator is a dot. Empty text throws FormatException.
		return decimal.Parse(sb.ToString());
	}

	/// <summary>
	/// Uses the same two-step read as LlGetVariableContents, with the native user-variable
	/// functions.
	/// </summary>
	public string LlGetUserVariableContents(string name)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				var callStatus = NativeMethods.LlGetUserVariableContents32(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetUserVariableContents32(_hJob, name, null, 0));
					LLException.CheckReturn(NativeMethods.LlGetUserVariableContents32(_hJob, name, sb, sb.Capacity));
				}
				else
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			case ProcessType.pt64Bit:
			{
				var callStatus = NativeMethods.LlGetUserVariableContents64(_hJob, name, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlGetUserVariableContents64(_hJob, name, null, 0));
					LLException.CheckReturn(NativeMethods.LlGetUserVariableContents64(_hJob, name, sb, sb.Capacity));
				}
				else
				{
					LLException.CheckReturn(callStatus);
				}
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// The native result is both a status and the type. It goes through CheckReturn and is then
	/// cast directly to LlFieldType, so the enum values must mirror the native type codes.
	/// </summary>
	public LlFieldType LlGetVariableType(string name)
	{
		int type;
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				type = (NativeMethods.LlGetVariableType32(_hJob, name));
				break;
			case ProcessType.pt64Bit:
				type = (NativeMethods.LlGetVariableType64(_hJob, name));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		LLException.CheckReturn(type);
		return (LlFieldType) type;
	}

	/// <summary>
	/// Field counterpart of LlGetVariableType, with the same check-then-cast of the native code.
	/// </summary>
	public LlFieldType LlGetFieldType(string name)
	{
		int type;
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				type = (NativeMethods.LlGetFieldType32(_hJob, name));
				break;
			case ProcessType.pt64Bit:
				type = (NativeMethods.LlGetFieldType64(_hJob, name));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		LLException.CheckReturn(type);
		return (LlFieldType) type;
	}

	/// <summary>
	/// pCol is passed by ref so the native call fills the caller's LlColumn in place. The checked
	/// return code is handed back unchanged.
	/// </summary>
	public int LlPrintGetColumnInfo(string objectName, int nCol, ref LlColumn pCol)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return LLException.CheckReturn(
					NativeMethods.LlPrintGetColumnInfo32(_hJob, objectName, nCol, ref pCol));
			case ProcessType.pt64Bit:
				return LLException.CheckReturn(
					NativeMethods.LlPrintGetColumnInfo64(_hJob, objectName, nCol, ref pCol));
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Passes the directory string unchanged and checks the return code.
	/// </summary>
	public void LlSetPrinterDefaultsDir(string directory)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlSetPrinterDefaultsDir32(_hJob, directory));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlSetPrinterDefaultsDir64(_hJob, directory));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	public void LlCreateSketch(LlProject projectType, string projectFile)
	{
		LlCreateSketch(projectType, projectFile, true);
	}

	/// <summary>
	/// Raises IsPrinting and IsPrintingEx for the length of the native call. During that time
	/// LlPrintIsVariableUsed and LlPrintIsFieldUsed query the engine instead of returning true. The
	/// finally block lowers both flags even when the call throws.
	/// </summary>
	public void LlCreateSketch(LlProject projectType, string projectFile, bool fetchDataStructure)
	{
		try
		{
			IsPrinting = true;
			IsPrintingEx = true;

			// The data structure is set up before the native call. The matching RemoveLLXBase in
			// finally runs only when this step ran.
			if (fetchDataStructure)
				InitDataSourceEtc();

			switch (CurrentProcessType)
			{
				case ProcessType.pt32Bit:
					LLException.CheckReturn(NativeMethods.LlCreateSketch32(_hJob, (int) projectType, projectFile));
					break;
				case ProcessType.pt64Bit:
					LLException.CheckReturn(NativeMethods.LlCreateSketch64(_hJob, (int) projectType, projectFile));
					break;
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}
		finally
		{
			// The null-conditional skips the cleanup when m_Parent is null. The false argument is
			// passed unchanged.
			if (fetchDataStructure)
				m_Parent?.RemoveLLXBase(false);

			IsPrinting = false;
			IsPrintingEx = false;
		}
	}

	/// <summary>
	/// Raw-ID overload: the menu ID is sent as given. The enum overload below sends the enum's int
	/// value to the same native function.
	/// </summary>
	public void LlViewerProhibitAction(int menuID)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlViewerProhibitAction32(_hJob, menuID));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlViewerProhibitAction64(_hJob, menuID));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	public void LlViewerProhibitAction(LlViewerAction action)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlViewerProhibitAction32(_hJob, (int) action));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlViewerProhibitAction64(_hJob, (int) action));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The configuration function enum is passed as its int value, together with the file name.
	/// </summary>
	public void LlPrintCopyPrinterConfiguration(string filename, LlPrinterConfiguration function)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlPrintCopyPrinterConfiguration32(_hJob, filename,
					(int) function));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlPrintCopyPrinterConfiguration64(_hJob, filename,
					(int) function));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The returned storage handle is not checked here. It is the hStg that every other LlStgsys
	/// method takes, and it is finally passed to LlStgsysStorageClose.
	/// </summary>
	public static nint LlStgsysStorageOpen(string filename, string tempPath, bool readOnly, bool oneJobTranslation)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysStorageOpen32(filename, tempPath, readOnly, oneJobTranslation);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysStorageOpen64(filename, tempPath, readOnly, oneJobTranslation);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The native return value is discarded, so closing never raises an exception from this
	/// wrapper.
	/// </summary>
	public static void LlStgsysStorageClose(nint hStg)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				NativeMethods.LlStgsysStorageClose32(hStg);
				break;
			case ProcessType.pt64Bit:
				NativeMethods.LlStgsysStorageClose64(hStg);
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Passes two zero pointers and true for the remaining native parameters, so callers cannot set
	/// those through this wrapper. The returned handle is not checked.
	/// </summary>
	public static nint LlStgsysStorageCreate(string filename, string tempPath)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysStorageCreate32(filename, tempPath, IntPtr.Zero, IntPtr.Zero, true);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysStorageCreate64(filename, tempPath, IntPtr.Zero, IntPtr.Zero, true);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Returns the raw native value without CheckReturn, as LlStgsysGetFileVersion below also does.
	/// </summary>
	public static int LlStgsysGetAPIVersion(nint hStg)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetAPIVersion32(hStg);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetAPIVersion64(hStg);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	public static int LlStgsysGetFileVersion(nint hStg)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetFileVersion32(hStg);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetFileVersion64(hStg);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Unlike the getters with a -44 retry, this makes a single call with a DefaultBufferSize
	/// buffer and checks its status.
	/// </summary>
	public static string LlStgsysGetFilename(nint hStg, int job, int file)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysGetFilename32(hStg, job, file, sb, sb.Capacity));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysGetFilename64(hStg, job, file, sb, sb.Capacity));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// The count comes back raw, with no CheckReturn.
	/// </summary>
	public static int LlStgsysGetJobCount(nint hStg)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetJobCount32(hStg);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetJobCount64(hStg);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Selects a job on the storage handle, and the status is checked.
	/// </summary>
	public static void LlStgsysSetJob(nint hStg, int job)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetJob32(hStg, job));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetJob64(hStg, job));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	public static int LlStgsysGetPageCount(nint hStg)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetPageCount32(hStg);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetPageCount64(hStg);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The option enum is sent as its int value, and the raw result is returned unchecked.
	/// </summary>
	public static int LlStgsysGetJobOptionValue(nint hStg, LlStgsysOption option)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetJobOptionValue32(hStg, (int) option);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetJobOptionValue64(hStg, (int) option);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Same as LlStgsysGetJobOptionValue, but for one page index; the result is also unchecked.
	/// </summary>
	public static int LlStgsysGetPageOptionValue(nint hStg, int pageIndex, LlStgsysOption option)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetPageOptionValue32(hStg, pageIndex, (int) option);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetPageOptionValue64(hStg, pageIndex, (int) option);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Uses the -44 size query and retry. Only the retry's status is checked.
	/// </summary>
	public static string LlStgsysGetPageOptionString(nint hStg, int pageIndex, LlStgsysOption option)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
			{
				var callStatus = NativeMethods.LlStgsysGetPageOptionString32(hStg, pageIndex, (int)option, sb, sb.Capacity);
				// Any first-call status other than -44, error or not, is ignored. The builder's
				// current text is then returned.
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlStgsysGetPageOptionString32(hStg, pageIndex, (int) option, null, 0));
					LLException.CheckReturn(NativeMethods.LlStgsysGetPageOptionString32(hStg, pageIndex, (int) option,
						sb, sb.Capacity));
				}
				break;
			}
			case ProcessType.pt64Bit:
			{
				var callStatus = NativeMethods.LlStgsysGetPageOptionString64(hStg, pageIndex, (int) option, sb, sb.Capacity);
				if (callStatus == -44)
				{
					sb = new StringBuilder(NativeMethods.LlStgsysGetPageOptionString64(hStg, pageIndex, (int) option, null, 0));
					LLException.CheckReturn(NativeMethods.LlStgsysGetPageOptionString64(hStg, pageIndex, (int) option,
						sb, sb.Capacity));
				}
				break;
			}
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// Makes a single call with a DefaultBufferSize buffer and no size retry. The key string is
	/// passed as given.
	/// </summary>
	public static string LlStgsysGetJobOptionStringEx(nint hStg, string pszKey)
	{
		var sb = new StringBuilder(DefaultBufferSize);
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysGetJobOptionStringEx32(hStg, pszKey, sb, sb.Capacity));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysGetJobOptionStringEx64(hStg, pszKey, sb, sb.Capacity));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		return sb.ToString();
	}

	/// <summary>
	/// Key and value strings go to the native call unchanged, and the status is checked.
	/// </summary>
	public static void LlStgsysSetJobOptionStringEx(nint hStg, string pszKey, string pszValue)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetJobOptionStringEx32(hStg, pszKey, pszValue));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetJobOptionStringEx64(hStg, pszKey, pszValue));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The page index and option int select the target, and the string value is passed as given.
	/// </summary>
	public static void LlStgsysSetPageOptionString(nint hStg, int pageIndex, LlStgsysOption option, string value)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetPageOptionString32(hStg, pageIndex, (int) option,
					value));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysSetPageOptionString64(hStg, pageIndex, (int) option,
					value));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Both handles go to the native call as given, and the status is checked.
	/// </summary>
	public static void LlStgsysAppend(nint hStg, nint hStgToAppend)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysAppend32(hStg, hStgToAppend));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysAppend64(hStg, hStgToAppend));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Removes the job at jobIndex from the storage handle and checks the status.
	/// </summary>
	public static void LlStgsysDeleteJob(nint hStg, int jobIndex)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDeleteJob32(hStg, jobIndex));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDeleteJob64(hStg, jobIndex));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Removes the page at pageIndex and checks the status.
	/// </summary>
	public static void LlStgsysDeletePage(nint hStg, int pageIndex)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDeletePage32(hStg, pageIndex));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDeletePage64(hStg, pageIndex));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// The native int result is returned unchecked. LlStgsysDestroyMetafile below takes an nint
	/// handle.
	/// </summary>
	public static int LlStgsysGetPageMetafile(nint hStg, int pageIndex)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				return NativeMethods.LlStgsysGetPageMetafile32(hStg, pageIndex);
			case ProcessType.pt64Bit:
				return NativeMethods.LlStgsysGetPageMetafile64(hStg, pageIndex);
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// Passes the handle to the native call and checks the returned status.
	/// </summary>
	public static void LlStgsysDestroyMetafile(nint handle)
	{
		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDestroyMetafile32(handle));
				break;
			case ProcessType.pt64Bit:
				LLException.CheckReturn(NativeMethods.LlStgsysDestroyMetafile64(handle));
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
	}

	/// <summary>
	/// A rect with zero width or zero height is sent as a null pointer. For example, {left 0, top
	/// 0, right 0, bottom 100} passes IntPtr.Zero. Any other rect is copied into unmanaged memory
	/// for the call.
	/// </summary>
	public static void LlStgsysDrawPage(nint hStg, nint hDC, nint hPrnDC, bool askPrinter, RECT rect, int pageIndex,
		bool fit)
	{
		int ret;
		nint intPtr;
		if (rect.left != rect.right && rect.top != rect.bottom)
		{
			// The block is sized by Marshal.SizeOf for RECT and released by FreeHGlobal after the
			// call.
			intPtr = Marshal.AllocHGlobal(Marshal.SizeOf(typeof (RECT)));
			// fDeleteOld is false because the block was just allocated and holds no earlier
			// structure to release.
			Marshal.StructureToPtr(
				rect,
				intPtr, false);
		}
		else
		{
			// FreeHGlobal with IntPtr.Zero does nothing, so the shared release after the call
			// needs no special case for this path.
			intPtr = IntPtr.Zero;
		}

		switch (CurrentProcessType)
		{
			case ProcessType.pt32Bit:
				ret = NativeMethods.LlStgsysDrawPage32(hStg, hDC, hPrnDC, askPrinter, intPtr, pageIndex, fit,
					IntPtr.Zero);
				break;
			case ProcessType.pt64Bit:
				ret = NativeMethods.LlStgsysDrawPage64(hStg, hDC, hPrnDC, askPrinter, intPtr, pageIndex, fit,
					IntPtr.Zero);
				break;
			default:
				throw new PlatformNotSupportedException("Platform not supported by List & Label");
		}
		// The release comes before CheckReturn, so a failing status cannot skip it.
		Marshal.FreeHGlobal(intPtr);
		LLException.CheckReturn(ret);
	}
}
