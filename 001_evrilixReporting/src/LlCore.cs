namespace evrilix.Reporting
{
    using evrilix.Reporting.DataProviders;
    using evrilix.Reporting.Dom;
    using evrilix.Reporting.Repository;
    using Microsoft.Win32;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Xml.Serialization;

    /// <summary> This class is the main interface to the List &amp; Label COM control. </summary>
    /// <threadsafety static="true" instance="true" />
    /// <remarks>
    /// If an error occurs, then a ListLabelException will be thrown.
    /// </remarks>
    /// <seealso cref="ListLabel" />
    public sealed partial class LlCore : IDisposable
    {
        /// <summary>
        /// This constant helps to define the major version of List &amp; Label.
        /// </summary>
        public const int m_nMajorVersion = 28;

        /// <summary>
        /// The parent ListLabel instance.
        /// </summary>
        public ListLabel m_Parent;

        private int _hJob = -1;
        private bool _disposed;
        private ILlDebugSink _coreDebugSink;
        private bool _isWebDesignerHost;
        private bool _bitmapCaching;
        private List<string> _usedTables;
        private bool _ownsJob = true;
        private bool varsCaseSensitive = true;
        private HashSet<string> _passedTables = new HashSet<string>();
        private HashSet<string> _suppressedTables = new HashSet<string>();
        private HashSet<string> _passedRelations = new HashSet<string>();

        internal string TempPath = Path.GetTempPath();
        private HashSet<string> _visitedRelations = new HashSet<string>();

        /// <summary>Gets or sets the default buffer size.</summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static int DefaultBufferSize
        {
            get
            {
                return _bufferSize;
            }

            set
            {
                _bufferSize = value;
            }
        }

        #region CachedOccurrences

        private Hashtable _usedFieldsCache = new Hashtable();
        private Hashtable _usedChartFieldsCache = new Hashtable();
        private Hashtable _usedVariablesCache = new Hashtable();
        private string _fileNamePendingPrint = string.Empty;
        private Dictionary<int, object> _nativeAggregateResultCache = new Dictionary<int, object>(0);
        private Dictionary<string, NativeExpressionParseResult> _parsedAggregateExpressionsCache = new Dictionary<string, NativeExpressionParseResult>(0);
        private HashSet<string> _rootTables = new HashSet<string>();
        private List<ITableRelation> _delayedRelations = new List<ITableRelation>();
        private readonly Dictionary<IntPtr, string> _internalIdCache = new Dictionary<IntPtr, string>();

        internal Dictionary<IntPtr, string> InternalIdCache
        {
            get
            {
                return _internalIdCache;
            }
        }

        internal List<ITableRelation> DelayedRelations
        {
            get
            {
                return _delayedRelations;
            }
        }

        internal HashSet<string> RootTables
        {
            get
            {
                return _rootTables;
            }
        }
        #endregion

        /// <summary>Gets or sets a value that when set to true indicates that this instance is used within the evrilix Report Designer</summary>
        /// <remarks>
        /// <para>Modifying this property can be usefull in two different scenarios:</para>
        /// <para>- For a web based report designer application this property must be set to true, otherwise all output will be created by the native library.</para>
        /// <para>- When changing the default font used for text documents this property must be set to true as well to enable clipping of text lines.</para>
        /// </remarks>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsWebReportDesignerHost
        {
            get
            {
                return _isWebDesignerHost;
            }

            set
            {
                _isWebDesignerHost = value;
                if (_isWebDesignerHost)
                {
                    this.LlSetOption(LlOption.TextClipping, LlTextClipping.CellBoundery);
                }
            }
        }

        /// <summary>
        /// Fires if a drilldown action should be executed.
        /// </summary>
        public event DrilldownJobHandler DrilldownJob;

        internal void OnDrilldownJob(ListLabel instance, DrilldownJobEventArgs e)
        {
            if (this.DrilldownJob != null)
            {
                this.DrilldownJob(instance, e);
            }
        }

        private IntPtr _libraryHandle = IntPtr.Zero;

        #region ValidationStuff

        private List<string> _usedIdentifiers;

        private List<string> UsedIdentifiers
        {
            get { return _usedIdentifiers; }
            set { _usedIdentifiers = value; _usedIdentifierHelper = new UsedIdentifierHelper(value.AsReadOnly()); }
        }

        internal HashSet<string> VisitedRelations
        {
            get
            {
                return this._visitedRelations;
            }
        }

        internal bool UsedIdentifiersContainTable(string tableName)
        {
            if (!this.varsCaseSensitive)
            {
                // for ExcelParserStore (field names are case insensitive)
                tableName = tableName.ToUpperInvariant();
            }

            if (this.UsedIdentifiers == null || this.UsedIdentifiers.Count == 0)
            {
                return true;
            }

            if (string.IsNullOrEmpty(this.FileNamePendingPrint))
            {
                return true;
            }

            var tableNamePrefix = tableName + ".";

            foreach (string identifier in this.UsedIdentifiers)
            {
                if (identifier.StartsWith(tableNamePrefix))
                {
                    return true;
                }
            }

            return false;
        }
        #endregion

        internal PrintJobOptions Options
        {
            get;
            set;
        }

        /// <summary>Gets or sets the parent window handle.</summary>
        public IntPtr ParentHandle
        {
            get;
            set;
        }

        internal string FileNamePendingPrint
        {
            get
            {
                return _fileNamePendingPrint;
            }

            set
            {
                _fileNamePendingPrint = value;
                if (String.IsNullOrEmpty(value))
                {
                    if (UsedIdentifiers != null)
                    {
                        this.UsedIdentifiers.Clear();
                    }
                    return;
                }

                try
                {
                    if (m_Parent.CheckUsedIdentifiers)
                    {
                        IDataProvider provider = m_Parent.GetDataProvider();
                        if (provider != null)
                        {
                            ISupportsParameters pp = provider as ISupportsParameters;
                            if (pp != null)
                            {
                                foreach (string table in m_Parent.Core.LlGetUsedIdentifiers(value, LlIdentifierType.Tables, true))
                                {
                                    pp.RefreshParametersForTable(table);
                                }
                            }
                        }

                        this.UsedIdentifiers = this.LlGetUsedIdentifiers(value);
                        var canHandleUsedIdentifiers = provider as ICanHandleUsedIdentifiers;
                        if (canHandleUsedIdentifiers != null)
                        {
                            canHandleUsedIdentifiers.SetUsedIdentifiers(this.LlGetUsedIdentifiers(value,
                                                                    LlIdentifierType.Variables
                                                                    | LlIdentifierType.Fields
                                                                    | LlIdentifierType.ChartFields,
                                                                    true
                                ).AsReadOnly());
                        }
                    }
                    else if (this.UsedIdentifiers != null)
                    {
                        this.UsedIdentifiers.Clear();
                    }
                    else
                    {
                        this.UsedIdentifiers = new List<string>();
                    }

                    if (m_Parent.GetDataProvider() as ICanHandleUsedRelations != null)
                    {
                        List<string> usedRelations = this.LlGetUsedIdentifiers(value, LlIdentifierType.Relations, true);
                        DrilldownPrintJobOptions drillOptions = this.Options as DrilldownPrintJobOptions;
                        if (drillOptions != null && !usedRelations.Contains(drillOptions.RelationName))
                        {
                            usedRelations.Add(((DrilldownPrintJobOptions)this.Options).RelationName);
                        }

                        ((ICanHandleUsedRelations)m_Parent.GetDataProvider()).SetUsedRelations(usedRelations.AsReadOnly());
                    }
                }
                catch (ListLabelException)
                {
                    if (this.UsedIdentifiers != null)
                    {
                        this.UsedIdentifiers.Clear();
                    }
                    else
                    {
                        this.UsedIdentifiers = new List<string>();
                    }
                }

            }
        }

        private readonly Dictionary<string, ReadOnlyCollection<string>> _usedIdentifiersCache =
            new Dictionary<string, ReadOnlyCollection<string>>();

        /// <summary>
        /// Gets the window handle of the active report designer window.
        /// </summary>
        /// <returns>
        /// Handle to active designer window or IntPtr.Zero, if no such window is currently open.
        /// </returns>
        internal IntPtr GetActiveWindow()
        {
            if (this.ParentHandle != IntPtr.Zero)
            {
                return this.ParentHandle;
            }

            return NativeMethods.GetActiveWindow();
        }

        #region ConstructorAndInitialization

        /// <summary>
        /// Returns the name portion of an dll/lib name.
        /// 
        /// If CurrentProcessType is 32-Bit, this method returns i.e cmll28, if dll is 64-Bit
        /// it will return i.e. cxll28.
        /// </summary>
        /// <param name="sModule"></param>
        /// <returns></returns>
        private string GetDllPrefix(string sModule)
        {
            if (CurrentProcessType == ProcessType.pt32Bit)
            {
                return string.Format("cm{0}{1:##}", sModule, m_nMajorVersion);
            }

            return string.Format("cx{0}{1:##}", sModule, m_nMajorVersion);
        }

        private void PreloadLibraries()
        {
            lock (_preloadLock)
            {
                if (_llDLLHandle != IntPtr.Zero)
                {
                    return; // we have seen all files already
                }

                int controlWord = NativeMethods.controlfp(0, 0);

                ErrorModes errorMode = NativeMethods.SetErrorMode(ErrorModes.SEM_NOOPENFILEERRORBOX);
                uint threadLocale = NativeMethods.GetThreadLocale();
                var strModulePrefix = this.GetDllPrefix("ll");
                var strModuleMxPrefix = this.GetDllPrefix("mx");

                _llDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + ".dll");
                _xlDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + "xl.dll");
                _ocDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + "oc.llx");
                _pwDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + "pw.llx");
                _bcDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + "bc.llx");
                _htDLLHandle = NativeMethods.LoadLibrary(strModulePrefix + "ht.llx");
                _mxDLLHandle = NativeMethods.LoadLibrary(strModuleMxPrefix + ".dll");

                NativeMethods.SetThreadLocale(threadLocale);
                NativeMethods.SetErrorMode(errorMode);
                NativeMethods.controlfp(controlWord, -1);
            }
        }

        private static IntPtr _llDLLHandle;
        private static IntPtr _xlDLLHandle;
        private static IntPtr _ocDLLHandle;
        private static IntPtr _pwDLLHandle;
        private static IntPtr _bcDLLHandle;
        private static IntPtr _htDLLHandle;
        private static IntPtr _mxDLLHandle;

        private UsedIdentifierHelper _usedIdentifierHelper;

        /// <summary>Gets the lister host process type according to the active platform type.</summary>
        /// <returns>
        /// ProcessType.pt32bit for 32-bit/WOW64 processes and ProcessType.pt64-bit for native 64-bit
        /// processes.
        /// </returns>
        /// <exception cref="T:System.PlatformNotSupportedException">
        /// If the pointer size is neither 32 nor 64 bit.
        /// </exception>
        public static LlCore.ProcessType CurrentProcessType
        {
            get
            {
                if (currentProcessType == LlCore.ProcessType.pt32Bit
                    || currentProcessType == LlCore.ProcessType.pt64Bit)
                {
                    return currentProcessType;
                }

                switch (IntPtr.Size)
                {
                    case 4:
                        currentProcessType = LlCore.ProcessType.pt32Bit;
                        break;
                    case 8:
                        currentProcessType = LlCore.ProcessType.pt64Bit;
                        break;
                    default:
                        throw new PlatformNotSupportedException("This platform is not supported by List & Label.");
                }
                return currentProcessType;
            }
        }

        /// <summary>
        /// This constructor preloads all necassary library files.
        /// </summary>
        public LlCore()
        {
            PreloadLibraries();
        }

        /// <summary>
        /// This constructor preloads necassary library files and
        /// initializes the library with the given parent object.
        /// </summary>
        /// <param name="parent"></param>
        public LlCore(ListLabel parent)
        {
            this.Init(parent);
        }

        /// <summary>
        /// Do all the required initialization.
        /// </summary>
        /// <param name="parent"></param>
        private void Init(ListLabel parent)
        {
            m_Parent = parent;
            PreloadLibraries();

            m_Parent.SetCoreForThreadId(Thread.CurrentThread.ManagedThreadId, this);

            this.Fields = new FieldCollection(parent);
            this.Variables = new VariableCollection(parent);
            this.ChartFields = new ChartFieldCollection(parent);
            this._coreDebugSink = LlGetDebugSinkProxy(LogCategory.Net);
        }

        internal LlCore(LlCore coreToClone)
        {
            this.m_Parent = coreToClone.m_Parent;

            this.LlJobOpenCopyEx(coreToClone._hJob, LlCore.LlJobOpenCopyFlags.NoCopyFieldlist | LlCore.LlJobOpenCopyFlags.NoCopyDatabaseStructure | LlCore.LlJobOpenCopyFlags.NoCopyDictionaries);
            this.LlDbAddTable(null);
            this.LlDefineFieldStart();
            this.Fields = new FieldCollection(this.m_Parent);
            this.Variables = new VariableCollection(this.m_Parent);
            this.ChartFields = new ChartFieldCollection(this.m_Parent);
            this.varsCaseSensitive = coreToClone.varsCaseSensitive;
            this._coreDebugSink = LlGetDebugSinkProxy(LogCategory.Net);
        }

        internal LlCore(ListLabel parent, int jobHandle)
        {
            this._hJob = jobHandle;
            OwnsJob = false;
            this.Init(parent);
        }

        internal void SetFileRepository(IRepository repository)
        {
            var llRepository = new LlCoreRepository(repository);
            if (llRepository != null)
            {
                ((ISupportsLogger)llRepository).SetLogger(this.m_Parent.Logger, false);
            }

            IntPtr callback = Marshal.GetIUnknownForObject(llRepository);
            this.LlSetOption(LlOption.RequestRepository, callback);
            Marshal.Release(callback);
        }

        /// <summary>Releases unmanaged resources before garbage collection.</summary>
        ~LlCore()
        {
            this.Dispose(false);
        }

        internal void Dispose(bool disposing)
        {
            if (this._disposed)
            {
                return;
            }

            if (disposing)
            {
                this.ClearAggregateExpressionsCache();

                if (this.Fields != null)
                {
                    ((IDisposable)this.Fields).Dispose();
                }

                if (this.Variables != null)
                {
                    ((IDisposable)this.Variables).Dispose();
                }

                if (this.ChartFields != null)
                {
                    ((IDisposable)this.ChartFields).Dispose();
                }
            }

            if (this._coreDebugSink != null)
            {
                Marshal.ReleaseComObject(this._coreDebugSink);
                this._coreDebugSink = null;
            }

            if (this._hJob != -1 && OwnsJob)
            {
                if (m_Parent.EnableCallbacks)
                {
                    this.LlSetNotificationCallback(null);
                }

                this.LlJobClose();
            }
            this._disposed = true;
        }

        /// <summary>
        /// Dispose parsed aggregate expressions
        /// </summary>
        internal void ClearAggregateExpressionsCache()
        {
            foreach (var parsedExpression in this._parsedAggregateExpressionsCache)
            {
                parsedExpression.Value.Dispose();
            }
            this._parsedAggregateExpressionsCache.Clear();
        }


        /// <summary>
        /// Releases all managed and unmanaged resources used by this instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);

            // This object will be cleaned up by the Dispose method. Therefore, you should call
            // GC.SupressFinalize to take this object off the finalization queue
            // and prevent finalization code for this object from executing a second time.
            GC.SuppressFinalize(this);
        }
        #endregion

        #region PublicMethods

        /// <summary>
        /// Returns the collection of fields along fields list of the core object.
        /// </summary>
        public FieldCollection Fields { get; private set; }
        /// <summary>
        /// Returns the collection of variables along variable list of the engine.
        /// </summary>
        public VariableCollection Variables { get; private set; }
        /// <summary>
        /// Returns the collection of chart fields. Chart fields are used only in
        /// LlDataProviderAppDomain because for a normal variable or fieldname it is checked
        /// if this variable or fieldname was set by Define... In LlDataProviderAppDomain we have
        /// no Define... only a callback. Therefor LlDataProviderAppDomain must be able to
        /// determine if the asked thing is a field or a variable.
        /// </summary>
        public ChartFieldCollection ChartFields { get; private set; }

        internal ProjectBase CurrentlySearchedDomProject { get; private set; }
        #endregion

        #region LibraryCalls

        private int _language = -1;

        internal int Language
        {
            get
            {
                return _language;
            }
        }

        /// <summary>
        /// Opens generating print job session and sets the language for output
        /// </summary>
        /// <param name="language"></param>
        internal void LlJobOpen(int language)
        {
            this._libraryHandle = IntPtr.Zero;
            LlCore.ProcessType processType = LlCore.CurrentProcessType;
            switch (processType)
            {
                case LlCore.ProcessType.pt32Bit:

                    this._hJob = NativeMethods.LlJobOpen32(language);
                    if (this._hJob == -101)
                    {
                        // ResultLoadStringNotImplemented
                        foreach (var lang in Enum.GetNames(typeof(LlLanguage)))
                        {
                            language = (int)Enum.Parse(typeof(LlLanguage), lang);
                            this._hJob = NativeMethods.LlJobOpen32(language);
                            if (this._hJob != -101)
                            {
                                break;
                            }
                        }
                    }

                    this._language = language;
                    LLException.CheckReturn(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:

                    this._hJob = NativeMethods.LlJobOpen64(language);
                    if (this._hJob == -101)
                    {
                        // ResultLoadStringNotImplemented
                        foreach (var lang in Enum.GetNames(typeof(LlLanguage)))
                        {
                            language = (int)Enum.Parse(typeof(LlLanguage), lang);
                            this._hJob = NativeMethods.LlJobOpen64(language);
                            if (this._hJob != -101)
                            {
                                break;
                            }
                        }
                    }

                    this._language = language;
                    LLException.CheckReturn(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        private void LlJobOpenCopyEx(int language, LlJobOpenCopyFlags flags)
        {
            this._libraryHandle = IntPtr.Zero;
            LlCore.ProcessType type = LlCore.CurrentProcessType;
            switch (type)
            {
                case LlCore.ProcessType.pt32Bit:
                    this._hJob = NativeMethods.LlJobOpenCopyEx32(language, (int)flags);
                    if (this._hJob == -101)
                    {
                        // ResultLoadStringNotImplemented
                        foreach (var lang in Enum.GetNames(typeof(LlLanguage)))
                        {
                            language = (int)Enum.Parse(typeof(LlLanguage), lang);
                            this._hJob = NativeMethods.LlJobOpenCopyEx32(language, (int)flags);
                            if (this._hJob != -101)
                            {
                                break;
                            }
                        }
                    }

                    this._language = language;
                    LLException.CheckReturn(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:

                    this._hJob = NativeMethods.LlJobOpenCopyEx64(language, (int)flags);
                    if (this._hJob == -101)
                    {
                        // ResultLoadStringNotImplemented
                        foreach (var lang in Enum.GetNames(typeof(LlLanguage)))
                        {
                            language = (int)Enum.Parse(typeof(LlLanguage), lang);
                            this._hJob = NativeMethods.LlJobOpenCopyEx64(language, (int)flags);
                            if (this._hJob != -101)
                            {
                                break;
                            }
                        }
                    }

                    this._language = language;
                    LLException.CheckReturn(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        internal void LlJobOpenLCID(int LCID)
        {
            this._libraryHandle = IntPtr.Zero;
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    this._hJob = NativeMethods.LlJobOpenLCID32(LCID);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    this._hJob = NativeMethods.LlJobOpenLCID64(LCID);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }

            if (this._hJob == -101) // ResultLoadStringNotImplemented
            {
                // Fallback to system language
                this.LlJobOpen(-1);
                this._language = -1;
            }
        }

        internal void LlJobClose()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    NativeMethods.LlJobClose32(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    NativeMethods.LlJobClose64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            this._hJob = -1;
            this._libraryHandle = IntPtr.Zero;
        }

        /// <summary>Sets the debug mode of List &amp; Label.</summary>
        /// <param name="onOff">The desired debug level (see evrilix.Reporting.LlDebug).</param>
        /// <exception cref="T:System.PlatformNotSupportedException"></exception>
        public static void LlSetDebug(LlDebug onOff)
        {
            switch (CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    NativeMethods.LlSetDebug32((int)onOff);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    NativeMethods.LlSetDebug64((int)onOff);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        internal static int LlGetDebug()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlGetDebug32();
                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlGetDebug64();
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Retrieves version information of the List &amp; Label control library.
        /// </summary>
        /// <param name="cmd">Version command: determines the type of information retrieved.</param>
        /// <returns>
        /// Version number: depending on the command, this can be a number indicating the major
        /// version, minor version, build number or revision of the product.
        /// </returns>
        /// <exception cref="T:System.PlatformNotSupportedException"></exception>
        public static int LlGetVersion(LlVersion cmd)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlGetVersion32((int)cmd);
                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlGetVersion64((int)cmd);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Defines a simple string field. Use method LL_DefineVariable... to define a string
        /// variable
        /// </summary>
        /// <param name="name">Name of the field</param>
        /// <param name="value">Content of the field</param>
        /// <remarks>
        /// Fields and variables allow the definition of layouts which don't reference their sources
        /// directly. Variables can be defined anywhere in your application, and can be referenced in
        /// a List &amp; Label document at any time, as long as you know their names.
        /// </remarks>
        /// <exception cref="T:System.PlatformNotSupportedException"></exception>
        public void LlDefineField(string name, string value)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineField32(this._hJob, name, value));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineField64(this._hJob, name, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Defines a simple field of type string, multimedia string or a photo field. Use method
        /// LL_DefineVariable... to define a variable of this type
        /// </summary>
        /// <param name="name">Name of the field</param>
        /// <param name="value">Content of the field</param>
        /// <param name="lPara">The field type.</param>
        /// <remarks>
        /// Fields and variables allow the definition of layouts which don't reference their sources
        /// directly. Variables can be defined anywhere in your application, and can be referenced in
        /// a List &amp; Label document at any time, as long as you know their names.
        /// </remarks>
        public void LlDefineFieldExt(string name, string value, LlFieldType lPara)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineFieldExt32(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineFieldExt64(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Defines a field whose content is given as a handle. Use method
        /// LL_DefineVariableExtHandle to define a variable of this type.
        /// </summary>
        /// <param name="name">Name of the field</param>
        /// <param name="value">Content of the field</param>
        /// <param name="lPara">The field type.</param>
        public void LlDefineFieldExtHandle(string name, IntPtr value, LlFieldType lPara)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineFieldExtHandle32(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineFieldExtHandle64(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Must be called before any repetitive LL_DefineField(Ext) calls.
        /// </summary>
        /// <remarks>
        /// Fields and variables allow the definition of layouts which don't reference their sources
        /// directly. Variables can be defined anywhere in your application, and can be referenced in
        /// a List &amp; Label document at any time, as long as you know their names.
        /// </remarks>
        public void LlDefineFieldStart()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    NativeMethods.LlDefineFieldStart32(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    NativeMethods.LlDefineFieldStart64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>Defines a simple string variable.</summary>
        /// <param name="name">Name of the variable</param>
        /// <param name="value">Content of the variable</param>
        public void LlDefineVariable(string name, string value)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariable32(this._hJob, name, value));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariable64(this._hJob, name, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>Defines a simple variable of type string, multimedia string or a photo field.</summary>
        /// <param name="name">Name of the variable</param>
        /// <param name="value">Content of the variable</param>
        /// <param name="lPara">The variable type.</param>
        public void LlDefineVariableExt(string name, string value, LlFieldType lPara)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariableExt32(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariableExt64(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Like LL_DefineFieldExtHandle, but defines a variable whose content is given as a handle.
        /// </summary>
        /// <param name="name">Name of the variable</param>
        /// <param name="value">Content of the variable</param>
        /// <param name="lPara">The variable type.</param>
        public void LlDefineVariableExtHandle(string name, IntPtr value, LlFieldType lPara)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariableExtHandle32(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineVariableExtHandle64(this._hJob, name, value, (int)lPara, IntPtr.Zero));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Must be called before any repetitive LL_DefineVariable(...) calls.
        /// </summary>
        public void LlDefineVariableStart()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    NativeMethods.LlDefineVariableStart32(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    NativeMethods.LlDefineVariableStart64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Defines a variable that contains a aggregate expression for global evaluation
        /// </summary>
        /// <param name="name">Name of the variable</param>
        /// <param name="value">
        /// Aggregate expression, like in Data | Table | Group footer: Sum(Invoiceitems.Amount,Customerid)
        /// </param>
        public void LlDefineSumVariable(string name, string value)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineSumVariable32(this._hJob, name, value));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlDefineSumVariable64(this._hJob, name, value));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Starts the designer for the given project file.
        /// </summary>
        /// <param name="windowHandle">
        /// Specifies the parent of the designer window. In Inplace mode the InplaceDesignerHandle
        /// of the parent is used instead.
        /// </param>
        /// <param name="title">
        /// Optional parameter, which accepts a window title string for the designer instance.
        /// </param>
        /// <param name="projectType">Defines some more optional project settings.</param>
        /// <param name="projectFile">
        /// Optional parameter which defines a List &amp; Label project file to be loaded.
        /// </param>
        /// <remarks>
        /// <para>This method will not return until the Designer has been closed by the user.</para>
        /// </remarks>
        /// <exception cref="ListLabelException">
        /// When the native designer call returns an error.
        /// </exception>
        /// <exception cref="T:System.PlatformNotSupportedException"></exception>
        public void LlDefineLayout(IntPtr windowHandle, string title, LlProject projectType, string projectFile)
        {
            try
            {
                int paraTypeDefLayout = (int)projectType;

                if (this.m_Parent != null)
                {
                    if (this.m_Parent.InplaceDesignerHandle != IntPtr.Zero)
                    {
                        windowHandle = this.m_Parent.InplaceDesignerHandle;
                        paraTypeDefLayout |= Convert.ToInt32(LlProject.Inplace, CultureInfo.InvariantCulture);
                    }

                    if (!this.m_Parent.IsRunningInWebApp()) // Avoid exceptions in WebApps
                    {
                        AddDesignerActions();
                    }

                    this.m_Parent.UpdateLLXBase(true);
                    this.m_Parent.DesignerWorkspace.PassProhibitions();
                    if (this.IsDesigningFromStream)
                    {
                        paraTypeDefLayout |= Convert.ToInt32(LlProject.DisableProject, CultureInfo.InvariantCulture);
                        this.LlDesignerProhibitFunction("ProjectPath$");
                        this.LlDesignerProhibitAction(LlDesignerAction.FileSaveAs);
                        this.LlDesignerProhibitAction(LlDesignerAction.FileNew);
                        this.LlDesignerProhibitAction(LlDesignerAction.FileLRUlist);
                        this.LlDesignerProhibitAction(LlDesignerAction.FileOpen);
                        this.LlDesignerProhibitAction(LlDesignerAction.ProjectInclude);
                        this.LlDesignerProhibitAction(LlDesignerAction.ProjectTableOfContentsAndIndex);
                        this.LlSetOption(LlOption.DrillDownParameter, 0);
                    }
                }

                IsDeveloperMachine();

                this.m_Parent.OpenDesigners++;
                switch (LlCore.CurrentProcessType)
                {
                    case LlCore.ProcessType.pt32Bit:
                        LLException.CheckReturn(NativeMethods.LlDefineLayout32(this._hJob, windowHandle, title, paraTypeDefLayout, projectFile));
                        break;
                    case LlCore.ProcessType.pt64Bit:
                        LLException.CheckReturn(NativeMethods.LlDefineLayout64(this._hJob, windowHandle, title, paraTypeDefLayout, projectFile));
                        break;
                    default:
                        throw new PlatformNotSupportedException("Platform not supported by List & Label");
                }

                this.m_Parent.OpenDesigners--;
            }
            finally
            {
                if (this.m_Parent != null)
                {
                    string regPath = string.Format("Software\\evrilix\\SOLLAREX\\{0}", Process.GetCurrentProcess().ProcessName);
                    RegistryKey key = Registry.CurrentUser.OpenSubKey(regPath);
                    if (key != null && key.GetValue("LastFile") != null)
                    {
                        this.m_Parent.LastProjectFile = key.GetValue("LastFile").ToString();
                    }
                }
                if (this.m_Parent != null && this.m_Parent.InplaceDesignerHandle == IntPtr.Zero)
                {
                    this.m_Parent.Core.LlDesignerAddAction(0, 0, "", "", "", 0, IntPtr.Zero);
                    this.m_Parent.RemoveLLXBase(true);
                }
            }
        }

        private void AddDesignerActions()
        {
            int menuId = 10100;
            foreach (var action in this.m_Parent.DesignerActions)
            {
                action.MenuId = menuId;
                action.AddAction(this.m_Parent);
                menuId++;
            }
        }

        /// <summary>
        /// Sets the path to the temporary files of List &amp; Label and should be called before each
        /// preview oder print call.
        /// </summary>
        /// <param name="path"></param>
        public void LlPreviewSetTempPath(string path)
        {
            TempPath = path;
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewSetTempPath32(this._hJob, path));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewSetTempPath64(this._hJob, path));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// This function deletes all temporary files from a previewer session (e.g. after closing
        /// the preview).
        /// </summary>
        /// <param name="projectFile">
        /// Specifies the List &amp; Label project file name, with which the previously generated
        /// temporary files are to be deleted. You must give the same project file as used in the
        /// previous preview call.
        /// </param>
        /// <param name="path">
        /// Specifies the path where the temporary files are located. The path must be the same as the
        /// one specified with the LlPreviewSetTempPath... calls.
        /// </param>
        public void LlPreviewDeleteFiles(string projectFile, string path)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDeleteFiles32(this._hJob, projectFile, path));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDeleteFiles64(this._hJob, projectFile, path));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// Run the previewer application
        /// </summary>
        /// <param name="projectFile">
        /// Specifies the List &amp; Label project file name, which must be passed to every preview
        /// method.
        /// </param>
        /// <param name="path">
        /// Specifies the directory of the preview files. Must be
        /// equal to the LlSetPreviewTempPath... settings.
        /// </param>
        /// <param name="windowHandle">
        /// Specifies the parent window handle of the previewer window.
        /// </param>
        public void LlPreviewDisplay(string projectFile, string path, IntPtr windowHandle)
        {
            var bkDrillownDenied = this.IsDrilldownDenied;
            try
            {
                this.IsDrilldownDenied = true;
                this.LlPreviewDisplayInternal(projectFile, path, windowHandle);
            }
            finally
            {
                this.IsDrilldownDenied = bkDrillownDenied;
            }
        }

        /// <summary>
        /// Run the previewer application with options
        /// </summary>
        /// <param name="projectFile">
        /// Specifies the List &amp; Label project file name, which must be passed to every preview
        /// method.
        /// </param>
        /// <param name="path">
        /// Specifies the directory of the preview files. Must be
        /// equal to the LlSetPreviewTempPath... settings.
        /// </param>
        /// <param name="windowHandle">
        /// Specifies the parent window handle of the previewer window.
        /// </param>
        /// <param name="nOptions">Preview options.</param>
        /// <param name="pOptions">Pointer to additional preview options.</param>
        public void LlPreviewDisplayEx(string projectFile, string path, IntPtr windowHandle, int nOptions, IntPtr pOptions)
        {
            bool bkDrillownDenied = this.IsDrilldownDenied;
            try
            {
                this.IsDrilldownDenied = true;
                this.LlPreviewDisplayExInternal(projectFile, path, windowHandle, nOptions, pOptions);
            }
            finally
            {
                this.IsDrilldownDenied = bkDrillownDenied;
            }
        }

        internal void LlPreviewDisplayInternal(string projectFile, string path, IntPtr windowHandle)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDisplay32(this._hJob, projectFile, path, windowHandle));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDisplay64(this._hJob, projectFile, path, windowHandle));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        internal void LlPreviewDisplayExInternal(string projectFile, string path, IntPtr windowHandle, int nOptions, IntPtr pOptions)
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDisplayEx32(this._hJob, projectFile, path, windowHandle, nOptions, pOptions));
                    break;
                case LlCore.ProcessType.pt64Bit:
                    LLException.CheckReturn(NativeMethods.LlPreviewDisplayEx64(this._hJob, projectFile, path, windowHandle, nOptions, pOptions));
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        public bool LlPrint()
        {
            int returnValue = 0;
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    returnValue = NativeMethods.LlPrint32(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    returnValue = NativeMethods.LlPrint64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
            if (returnValue != 0 && returnValue != -998 && returnValue != -996)
            {
                // The job needs to be closed in case of this special errors
                if (this.IsPrinting)
                {
                    this.LlPrintEnd(0);
                }
            }

            return LLException.CheckReturn(returnValue) != -998;
        }

        /// <summary>
        /// Perform a List &amp; Label LlPrintAbort() call. Aborts a preview or print session started with LlPrint().
        /// </summary>
        public void LlPrintAbort()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    NativeMethods.LlPrintAbort32(this._hJob);
                    break;
                case LlCore.ProcessType.pt64Bit:
                    NativeMethods.LlPrintAbort64(this._hJob);
                    break;
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        /// <summary>
        /// This function checks whether the next line fits on the current page.
        /// </summary>
        /// <returns>
        /// true when the next line fits, otherwise false
        /// </returns>
        public bool LlPrintCheckLineFit()
        {
            switch (LlCore.CurrentProcessType)
            {
                case LlCore.ProcessType.pt32Bit:
                    return NativeMethods.LlPrintCheckLineFit32(this._hJob);
                case LlCore.ProcessType.pt64Bit:
                    return NativeMethods.LlPrintCheckLineFit64(this._hJob);
                default:
                    throw new PlatformNotSupportedException("Platform not supported by List & Label");
            }
        }

        internal string FixedPrinterName
        {
            get;
            set;
        }

        /// <summary>
        /// Ends a Preview or Print() job which is already running, and passes report information
        /// like the filename to the output routing eventhandlers
        /// </summary>
        public void LlPrintEnd()
        {
            if (this.IsPrinting)
            {
                this.LlPrintEnd(0);
            }

            this._fileNamePendingPrint = string.Empty;
            this.FixedPrinterName = string.Empty;
        }

        /// <summary>
        /// Ends a Preview or Print() job which is already running, and passes report information
        /// like the filename to the output routing eventhandlers
        /// </summary>
        /// <param name="pages">
        /// In preview This parameter must be specified as 0. When used with a print job it can be
        /// given as the number of pages that should be sent to the printer.
        /// </param>
        public void LlPrintEnd(int pages)
        {
            this._fileNamePendingPrint = string.Empty;
            this.FixedPrinterName = string.Empty;
            int returnValue = 0;
            this.IsDrilldownDenied = false;

            if (this.IsPrinting)
            {
                switch (LlCore.CurrentProcessType)
                {
                    case LlCore.ProcessType.pt32Bit:
                        returnValue = NativeMethods.LlPrintEnd32(this._hJob, pages);
                        break;
                    case LlCore.ProcessType.pt64Bit:
                        returnValue = NativeMethods.LlPrintEnd64(this._hJob, pages);
                        break;
                    default:
                        throw new PlatformNotSupportedException("Platform not supported by List & Label");
                }
            }

            this.IsPrinting = false;
            this.IsPrintingEx = false;

            if (this.m_Parent != null)
            {
                this.m_Parent.RemoveLLXBase(true);
                this.m_Parent.CleanUpAfterPrint();
                this.m_Parent.OnPrintJobFinished(new EventArgs());
            }
            LLException.CheckReturn(returnValue);
        }
        #endregion
    }
}
