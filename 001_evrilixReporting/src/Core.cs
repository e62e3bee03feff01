/*
 * Wraps a native reporting engine behind a component: ListLabel opens one LlCore job in its
 * constructor, registers a callback through which the engine asks the host about drilldown jobs
 * and file-name replacements, and forwards Fields and Variables to that core. Print and Export
 * share the instance state: Export writes the export parameters and then calls Print, which hands
 * the data source's tables, relations, designer objects and a data-provider proxy to the core
 * before starting the engine. Print overrides AutoMasterMode and AutoProjectType for the duration
 * of the run and restores them afterwards. Engine return codes become typed exceptions through
 * LLException.CheckReturn. Small helpers move streams to and from temporary files, age out
 * buffered items, detect picture formats and expose a .NET stream as a COM IStream.
 */
namespace evrilix.Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Runtime.Serialization;
    using System.Threading;
    using evrilix.Reporting.DataProviders;
    using evrilix.Reporting.Repository;

    /// <summary>
    /// The component's façade: owns one engine job (Core) with its fields and variables, the data source and the events.
    /// </summary>
    public class ListLabel : Component
    {
        /// <summary>
        /// One core per managed thread id. SetCoreForThreadId locks this dictionary and replaces
        /// any core already stored for the same id.
        /// </summary>
        private readonly Dictionary<int, LlCore> _coresByThread = new Dictionary<int, LlCore>();
        internal readonly Hashtable _userObjects = new Hashtable();
        private readonly List<object> _childList = new List<object>();

        /// <summary>
        /// The order of steps matters. Core is created before the job is opened and before the
        /// callback is set, and Fields and Variables only forward to Core, so neither is usable
        /// until this constructor has run.
        /// </summary>
        public ListLabel()
        {
            Logger = LoggingHelper.NullLogger;
            FileExtensions = new FileExtensions();
            Dictionary = new ListLabelDictionary();
            DesignerWorkspace = new ListLabelDesignerWorkspace(this);
            Core = new LlCore(this);
            Core.LlJobOpen(-1);
            // The delegate is kept in a readonly field and not passed as a method group. This
            // keeps it reachable for as long as this instance lives, so it stays valid while the
            // engine can still call it.
            _callback = OnEngineCallback;
            Core.LlSetNotificationCallback(_callback);
        }

        private readonly LlCallbackHandler _callback;

        /// <summary>Callback type of the engine's drilldown job (a preview asks the host to start or finalize one; LlDrilldownJobInfo).</summary>
        internal const int DrilldownCallbackType = 0x1F1;

        /// <summary>Questions of the engine while it works (raised as this instance's events).</summary>
        private int OnEngineCallback(int callbackType, IntPtr parameter, IntPtr userParameter)
        {
            // Drilldown requests are handled only when the engine passes a structure. In that case
            // the handler returns 1 if it raised the drilldown event, or 0 if the core denies
            // drilldown, without raising anything.
            if (callbackType == DrilldownCallbackType && parameter != IntPtr.Zero)
            {
                if (Core.IsDrilldownDenied) return 0;
                Core.OnDrilldownJob(this, new DrilldownJobEventArgs((LlDrilldownJobInfo)System.Runtime.InteropServices.Marshal.PtrToStructure(parameter, typeof(LlDrilldownJobInfo))));
                return 1;
            }
            // Every other callback type, and a file-name replacement without a structure, is
            // answered with 0, meaning nothing was changed.
            if (callbackType != LlFileNameReplacement.CallbackType || parameter == IntPtr.Zero) return 0;
            var data = (LlFileNameReplacement)System.Runtime.InteropServices.Marshal.PtrToStructure(parameter, typeof(LlFileNameReplacement));
            var e = new QueryFileNameReplacementEventArgs(data.Path, (LlItemPathReplaceFileType)data.ItemType, (LlProjectLoadType)data.LoadType);
            OnQueryFileNameReplacement(e);
            // When the handlers leave the path untouched, the engine's structure is not written
            // back and 0 tells the engine to keep its own path. Only a changed path is copied back
            // into the engine's memory, with 1 as the answer.
            if (e.FilepathOrRepositoryId == data.Path) return 0;
            data.Path = e.FilepathOrRepositoryId;
            System.Runtime.InteropServices.Marshal.StructureToPtr(data, parameter, false);
            return 1;
        }

        /// <summary>The engine job of this instance.</summary>
        public LlCore Core { get; private set; }
        public FieldCollection Fields { get { return Core.Fields; } }
        public VariableCollection Variables { get { return Core.Variables; } }
        public ListLabelDictionary Dictionary { get; private set; }
        public ListLabelDesignerWorkspace DesignerWorkspace { get; private set; }
        public List<DesignerAction> DesignerActions { get; } = new List<DesignerAction>();
        /// <summary>Objects of the host that the designer and the print offer beside the built-in ones.</summary>
        public DesignerObjectCollection DesignerObjects { get; } = new DesignerObjectCollection();
        public FileExtensions FileExtensions { get; private set; }
        public IRepository FileRepository { get; set; }
        public string LicensingInfo { get; set; }
        public ILlLogger Logger { get; set; }

        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public LlAutoMasterMode AutoMasterMode { get; set; }
        public DataBindingMode DataBindingMode { get; set; }
        public LlProject AutoProjectType { get; set; } = LlProject.List;
        public string AutoProjectFile { get; set; }
        public Stream AutoProjectStream { get; set; }
        public Stream AutoPrinterSettingsStream { get; set; }
        public LlPrintMode AutoDestination { get; set; }
        public bool AutoShowSelectFile { get; set; } = true;
        public bool AutoShowPrintOptions { get; set; } = true;
        public bool AutoDesignerPreview { get; set; } = true;
        public bool CheckUsedIdentifiers { get; set; } = true;
        public bool EnableCallbacks { get; set; } = true;
        public int GenericMaximumRecordCount { get; set; }
        public int MaximumDataDefinitionRecursionDepth { get; set; } = 10;
        public bool UseTableSchemaForDesignMode { get; set; }
        public bool IsDesigning { get; internal set; }
        public string LastProjectFile { get; set; }
        internal string LastInplaceDesignerProjectFile { get; set; }
        internal string LastInplaceDesignerPrinterSettingsFile { get; set; }
        internal IntPtr InplaceDesignerHandle { get; set; }
        internal int OpenDesigners { get; set; }
        internal bool NeedsDataStructureUpdate { get; set; }

        public event EventHandler<QueryFileNameReplacementEventArgs> QueryFileNameReplacement;
        public event EventHandler<QueryObjectLoadAllowedEventArgs> QueryObjectLoadAllowed;
        public event EventHandler<EventArgs> InplaceDesignerClosed;
        public event EventHandler PrintJobFinished;
        public event EventHandler<AutoDefineNewLineEventArgs> AutoDefineNewLine;
        public event EventHandler<AutoDefineNewPageEventArgs> AutoDefineNewPage;

        internal void SetCoreForThreadId(int threadId, LlCore core) { lock (_coresByThread) _coresByThread[threadId] = core; }
        internal void AddToChildList(object child) { _childList.Add(child); }
        internal IDataProvider GetDataProvider() { return DataSource as IDataProvider; }
        internal LlTableOptions GetOptionsForTable(ITable table) { return LlTableOptions.None; }
        internal bool IsRunningInWebApp() { return System.Web.HttpContext.Current != null; }
        internal void UpdateLLXBase(bool force) { }
        internal void RemoveLLXBase(bool force) { }
        internal void CheckForChangedDatasourceParameters() { }
        internal void CleanUpAfterPrint() { }
        internal void OnPrintJobFinished(EventArgs e) { PrintJobFinished?.Invoke(this, e); }
        internal void OnAutoDefineNewLine(AutoDefineNewLineEventArgs e) { AutoDefineNewLine?.Invoke(this, e); }
        internal void OnAutoDefineNewPage(AutoDefineNewPageEventArgs e) { AutoDefineNewPage?.Invoke(this, e); }
        internal void OnInplaceDesignerClosed() { InplaceDesignerClosed?.Invoke(this, EventArgs.Empty); }
        internal void OnQueryFileNameReplacement(QueryFileNameReplacementEventArgs e) { QueryFileNameReplacement?.Invoke(this, e); }
        internal void OnQueryObjectLoadAllowed(QueryObjectLoadAllowedEventArgs e) { QueryObjectLoadAllowed?.Invoke(this, e); }

        /// <summary>Raised for each field that is defined automatically from the data source.</summary>
        public event AutoDefineElementHandler AutoDefineField;

        /// <summary>Raised for each variable that is defined automatically from the data source.</summary>
        public event AutoDefineElementHandler AutoDefineVariable;

        /// <summary>Defines the columns of a row as fields (variables for AutoMasterMode.AsVariables) named Table.Column (prefix.Column for a prefix);
        /// for ParentIdentifiers also the columns of the parent rows through the relations of parentPath, under the parent table's name,
        /// depth levels up (a negative depth: up to MaximumDataDefinitionRecursionDepth).</summary>
        internal void DefineData(IDataProvider provider, ITableRow row, int depth, string prefix = "", int level = 0,
            DataDefinitionModes mode = default(DataDefinitionModes), string[] parentPath = null, System.Collections.ObjectModel.ReadOnlyCollection<string> usedIdentifiers = null)
        {
            // A null row also ends the parent recursion below, because GetParentRow may yield no
            // parent row.
            if (row == null) return;
            // Example: for a row of table "Orders", an empty prefix gives fields named from
            // "Orders", while a recursive call with prefix "Customers" names the parent's columns
            // from "Customers".
            string tableName = string.IsNullOrEmpty(prefix) ? row.TableName : prefix;
            if (AutoMasterMode == LlAutoMasterMode.AsVariables) Core.Variables.AddFromInterface(row, tableName, AutoDefineVariable);
            else Core.Fields.AddFromInterface(row, tableName, AutoDefineField);
            // Recursion stops on any of these conditions. Depth counts down and stops at 0, so a
            // negative depth never reaches 0 and only the level limit applies. With the default
            // limit of 10, rows are defined at levels 0 to 10, and the row at level 10 defines its
            // columns and then returns. Example with depth 2: the row is defined, then its parent
            // at depth 1, then the grandparent at depth 0, which stops.
            if ((mode & DataDefinitionModes.ParentIdentifiers) == 0 || parentPath == null || depth == 0 || level >= MaximumDataDefinitionRecursionDepth || !row.SupportsGetParentRow) return;
            foreach (string relationName in parentPath)
            {
                ITableRelation relation = provider.GetRelation(relationName);
                // The relation is matched against the row's own table name, not the prefix. Only
                // relations in parentPath whose child table is this row's table lead to a parent.
                if (relation != null && relation.ChildTableName == row.TableName)
                    DefineData(provider, row.GetParentRow(relation), depth - 1, relation.ParentTableName, level + 1, mode, parentPath, usedIdentifiers);
            }
        }

        /// <summary>The table of DataMember (or the first table) of the data source.</summary>
        private ITable GetDataMemberTable(IDataProvider provider)
        {
            // With no DataMember, the first table of the provider is used. If that table is
            // missing, or the named table is missing, the method throws, quoting an empty name
            // when DataMember is null.
            ITable table = string.IsNullOrEmpty(DataMember) ? (provider.Tables.Count > 0 ? provider.Tables[0] : null) : provider.GetTable(DataMember);
            if (table == null) throw new LL_InvalidDataMemberException(DataMember ?? "");
            return table;
        }

        /// <summary>Prints a project: the engine reads the rows through the data source's ILlDataProvider (the DataMember table first
        /// unless the project names its tables; fields for lists, variables for labels and cards).</summary>
        public void Print(LlProject projectType, string projectFile, LlPrintMode printMode = LlPrintMode.Normal)
        {
            IDataProvider provider = GetDataProvider();
            // Both checks run before the try block, so a missing provider or table throws without
            // touching AutoMasterMode or AutoProjectType.
            if (provider == null) throw new LL_NoData_Exception("DataSource ist kein IDataProvider.");
            ITable table = GetDataMemberTable(provider);
            // Only the low four bits of the project type select the kind, so flags in higher bits
            // do not stop a list from being recognised.
            bool list = (projectType & (LlProject)0xF) == LlProject.List;
            var mode = AutoMasterMode;
            var autoProjectType = AutoProjectType;
            // Labels and cards take their data as variables, so the mode is forced to AsVariables
            // here. The finally block puts back the caller's mode and project type even when the
            // engine throws.
            if (!list) AutoMasterMode = LlAutoMasterMode.AsVariables;
            AutoProjectType = projectType;
            try
            {
                RegisterDesignerObjects();
                Core.LlDbAddTable(string.Empty);   // this print's tables: the DataMember table first (the engine's default table), the others and the relations
                Core.LlDbAddTable(table.TableName);
                PassDataStructureFromRelationalDataSource(provider, true);
                // The data-provider option has to be set before LlPrintStart, because the engine
                // reads the rows through it during the print.
                SetObjectOption(LlOption.DataProvider, new DataProviderInterfaceProxyRoot(this));
                Core.LlPrintStart(projectType, projectFile, printMode);
                Core.LlPrintEnd(0);
            }
            finally
            {
                AutoMasterMode = mode;
                AutoProjectType = autoProjectType;
            }
        }

        /// <summary>Exports a project to a file of the export configuration (target, path, options).</summary>
        public void Export(ExportConfiguration configuration)
        {
            string format = ExportEnumHelper.GetString(configuration.ExportTarget);
            // The path is split into a file name and an absolute directory. A relative path is
            // resolved against the process's current directory. Example: "out\\r.pdf" becomes the
            // file "r.pdf" in the full path of "out".
            Core.LlXSetParameter(LlExtensionType.Export, format, "Export.File", Path.GetFileName(configuration.Path));
            Core.LlXSetParameter(LlExtensionType.Export, format, "Export.Path", Path.GetDirectoryName(Path.GetFullPath(configuration.Path)));
            Core.LlXSetParameter(LlExtensionType.Export, format, "Export.Quiet", "1");
            Core.LlXSetParameter(LlExtensionType.Export, format, "Export.ShowResult", configuration.ShowResult ? "1" : "0");
            // Caller options are written after the four fixed parameters, in the dictionary's key
            // order, under the same export format.
            foreach (string option in configuration.ExportOptions.Keys)
            {
                Core.LlXSetParameter(LlExtensionType.Export, format, option, configuration.ExportOptions[option]);
            }
            // LlProject.Unknown means "use AutoProjectType". Print then sets AutoProjectType to
            // this value for the run and restores it afterwards.
            LlProject projectType = configuration.ProjectType == LlProject.Unknown ? AutoProjectType : configuration.ProjectType;
            Print(projectType, configuration.ProjectFile, LlPrintMode.Export | configuration.AdditionalPrintModeFlags);
        }

        internal void DefineSortOrders(ITable table) { }

        internal void PassDataStructureFromRelationalDataSource(IDataProvider provider, bool defineFields)
        {
            // Every table of the provider is added first, and only then every relation, so each
            // relation names tables the core already knows.
            foreach (ITable table in provider.Tables) Core.LlDbAddTable(table.TableName);
            foreach (ITableRelation relation in provider.Relations) Core.LlDbAddTableRelation(relation.ChildTableName, relation.ParentTableName, relation.RelationName);
        }

        /// <summary>Hands the designer objects to the engine (as COM objects), which draws them where a project holds them.</summary>
        private void RegisterDesignerObjects()
        {
            foreach (DesignerObject designerObject in DesignerObjects) SetObjectOption(LlOption.DesignerObject, designerObject);
        }

        /// <summary>Hands an object to the engine as a COM object (an engine option).</summary>
        private void SetObjectOption(LlOption option, object value)
        {
            // GetIUnknownForObject adds a COM reference. The finally block releases it again, even
            // if LlSetOption throws, so this method leaves the reference count as it found it.
            IntPtr unknown = System.Runtime.InteropServices.Marshal.GetIUnknownForObject(value);
            try { Core.LlSetOption((int)option, unknown); }
            finally { System.Runtime.InteropServices.Marshal.Release(unknown); }
        }

        /// <summary>Opens the designer with AutoProjectFile (the engine's designer window).</summary>
        public void Design()
        {
            RegisterDesignerObjects();
            // IsDesigning is true only while LlDefineLayout runs. The finally block resets it and
            // raises InplaceDesignerClosed even when the designer call throws.
            IsDesigning = true;
            try { Core.LlDefineLayout(InplaceDesignerHandle, "Designer", AutoProjectType, AutoProjectFile); }
            finally { IsDesigning = false; OnInplaceDesignerClosed(); }
        }

        protected override void Dispose(bool disposing)
        {
            // Core is set to null after disposal, so Fields, Variables and every method that uses
            // Core fail with a NullReferenceException afterwards.
            if (disposing && Core != null) { Core.Dispose(); Core = null; }
            base.Dispose(disposing);
        }
    }

    /// <summary>File extensions of the project kinds.</summary>
    public sealed class FileExtensions
    {
        public string GetFileExtension(LlProject projectType, LlFileType fileType)
        {
            // Example: Label gives "lbl", Card gives "crd", and every other kind gives "lst"; only
            // the low four bits of the project type are compared.
            string ext = (projectType & (LlProject)0xF) == LlProject.Label ? "lbl" : (projectType & (LlProject)0xF) == LlProject.Card ? "crd" : "lst";
            // Any file type other than Project keeps the first two letters and appends "p", so
            // "lst" becomes "lsp", "lbl" becomes "lbp" and "crd" becomes "crp".
            return fileType == LlFileType.Project ? ext : ext.Substring(0, 2) + "p";
        }
    }

    /// <summary>Dictionary of identifiers (aliases) of the job.</summary>
    public sealed class ListLabelDictionary
    {
        public IdentifierDictionary Identifiers { get; } = new IdentifierDictionary();
    }

    public sealed class IdentifierDictionary : Dictionary<string, string>
    {
        /// <summary>Registers the parts of a dotted identifier ("Table.Field") so they can be translated.</summary>
        public void SetupComplexIdentifier(string name)
        {
            // A null name is treated as empty, and empty parts, as in "a..b", are skipped.
            // Example: "Customer.Name" adds "Customer" and "Name", each mapped to itself. Keys
            // that already exist are left unchanged, so existing translations are not overwritten.
            foreach (var part in (name ?? "").Split('.'))
            {
                if (part.Length > 0 && !ContainsKey(part)) this[part] = part;
            }
        }
    }

    /// <summary>An action that the designer offers as a menu entry.</summary>
    public class DesignerAction
    {
        public int MenuId { get; set; }
        public string MenuText { get; set; }
        /// <summary>
        /// A null MenuText is passed to the engine as an empty string.
        /// </summary>
        internal void AddAction(ListLabel ll) { ll.Core.LlDesignerAddAction(MenuId, 0, MenuText ?? "", "", "", 0, IntPtr.Zero); }
    }

    /// <summary>The job's variables, beside FieldCollection.</summary>
    public class VariableCollection : ElementBaseCollection
    {
        public VariableCollection(ListLabel ll) : base(ll) { }

        public override ElementBaseEnumerator GetEnumerator() { return new FieldEnumerator(m_LL, m_Values); }

        /// <summary>
        /// LlDefineVariableStart is called on the engine before the managed values are cleared.
        /// </summary>
        public override void Clear()
        {
            m_LL.Core.LlDefineVariableStart();
            base.Clear();
        }

        protected override void DefineElement(string name, string value) { DefineElement(name, value, LlFieldType.Text); }

        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            // A variable the engine reports as unused is dropped without error, and its identifier
            // parts are not registered either. The text overload above always defines values as
            // LlFieldType.Text.
            if (m_LL.Core.LlPrintIsVariableUsed(name))
            {
                m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);
                m_LL.Core.LlDefineVariableExt(name, value, fieldType);
            }
        }

        protected override void DefineElement(string name, nint value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsVariableUsed(name))
            {
                m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);
                m_LL.Core.LlDefineVariableExtHandle(name, value, fieldType);
            }
        }
    }

    /// <summary>Turns the engine's return codes into exceptions.</summary>
    public static class LLException
    {
        public static int CheckReturn(int code)
        {
            // Non-negative codes and the repeat-data warning are returned unchanged. Every other
            // negative code throws.
            if (code >= 0 || code == (int)LlError.LL_WRN_REPEAT_DATA) return code;
            // The message is the enum member name. For a code that has no member, ToString yields
            // the number as text, which then reaches the default case.
            string text = ((LlError)code).ToString();
            switch ((LlError)code)
            {
                case LlError.LL_ERR_EXPRESSION:
                case LlError.LL_ERR_BAD_EXPRESSION: throw new LL_Expression_Exception(text);
                case LlError.LL_ERR_PARAMETER: throw new LL_Parameter_Exception(text);
                case LlError.LL_ERR_UNKNOWN: throw new Dom.LL_Unknown_Exception(text);
                case LlError.LL_ERR_BAD_OBJECTTYPE: throw new Dom.LL_Bad_Objecttype_Exception(text);
                case LlError.LL_ERR_SAVEPRINTERCFG: throw new LL_SaveCfg_Exception(text);
                case LlError.LL_ERR_STG_NOSTORAGE: throw new LLSTG_NoStorage_Exception(text);
                case LlError.LL_ERR_STG_READ: throw new LLSTG_Read_Exception(text);
                case LlError.LL_ERR_STG_WRITE: throw new LLSTG_Write_Exception(text);
                case LlError.LL_ERR_STG_BADHANDLE: throw new LLSTG_BadHandle_Exception(text);
                // Codes without a dedicated exception type keep the raw engine code in HResult
                // through the internal constructor.
                default: throw new ListLabelException(code, text);
            }
        }
    }

    [Serializable]
    public class ListLabelException : Exception
    {
        public ListLabelException() { }
        public ListLabelException(string message) : base(message) { }
        public ListLabelException(string message, Exception innerException) : base(message, innerException) { }
        /// <summary>
        /// Setting HResult lets a caller recover the engine's numeric error code from the general
        /// exception.
        /// </summary>
        internal ListLabelException(int errorCode, string message) : base(message) { HResult = errorCode; }
        protected ListLabelException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>
    /// These derive from ListLabelException, so catching that type also catches them.
    /// </summary>
    [Serializable] public class LL_Expression_Exception : ListLabelException { public LL_Expression_Exception(string message) : base(message) { } }
    [Serializable] public class LL_Parameter_Exception : ListLabelException { public LL_Parameter_Exception(string message) : base(message) { } }
    [Serializable] public class LL_NoData_Exception : ListLabelException { public LL_NoData_Exception(string message) : base(message) { } }
    [Serializable] public class NoParentComponentException : ListLabelException { public NoParentComponentException(string message) : base(message) { } }

    /// <summary>Options of a print job.</summary>
    public class PrintJobOptions { }

    /// <summary>Options of a drilldown print job.</summary>
    public class DrilldownPrintJobOptions : PrintJobOptions { public string RelationName { get; set; } }

    /// <summary>Files and streams of a project opened from a stream.</summary>
    internal sealed class StreamPropertyCache
    {
        public string ProjectFile { get; set; }
        public Stream ProjectStream { get; set; }
        public string PrinterSettingsFile { get; set; }
        public Stream PrinterSettingsStream { get; set; }
    }

    internal static class StreamSerializationHelper
    {
        /// <summary>Writes a stream into a temporary file (or beside baseFile) with the extension; returns its path.</summary>
        public static string StreamToFile(Stream stream, string baseFile, string extension, bool newName)
        {
            // A new name is used when newName is set or baseFile is empty. Example: baseFile
            // "C:\\r\\a.lst" with extension "lsp" and newName gives "<temp>\\a.lst_<32 hex
            // digits>.lsp". Without newName it gives "C:\\r\\a.lsp" beside the base file. An empty
            // baseFile gives "_<32 hex digits>.lsp" in the temp folder.
            string file = newName || string.IsNullOrEmpty(baseFile)
                ? Path.Combine(Path.GetTempPath(), Path.GetFileName(baseFile) + "_" + Guid.NewGuid().ToString("N") + "." + extension)
                : Path.ChangeExtension(baseFile, extension);
            // File.Create overwrites an existing file of that name.
            using (var f = File.Create(file))
            {
                // A seekable stream is copied from its start. A non-seekable one is copied from
                // its current position.
                if (stream.CanSeek) stream.Position = 0;
                stream.CopyTo(f);
            }
            return file;
        }

        /// <summary>Copies a file into a stream; deletes the file unless keepFile.</summary>
        public static void FileToStream(string file, Stream stream, bool keepFile)
        {
            // A seekable target is truncated first, so the file replaces its content. A
            // non-seekable target receives the bytes at its current position.
            if (stream.CanSeek) { stream.Position = 0; stream.SetLength(0); }
            using (var f = File.OpenRead(file)) f.CopyTo(stream);
            // The file is deleted only after a complete copy. If reading or writing throws, the
            // file stays on disk.
            if (!keepFile) File.Delete(file);
        }
    }

    /// <summary>Keeps items for a number of generations and raises ItemRemoving when they fall out.</summary>
    internal sealed class GenerationBufferedItemStore<T> : IDisposable
    {
        private readonly Queue<T> _items = new Queue<T>();
        private readonly int _generations;

        public GenerationBufferedItemStore(int generations) { _generations = generations; }

        public event EventHandler<ItemRemovingEventArgs<T>> ItemRemoving;

        /// <summary>
        /// Example with 2 generations: after A, B and C are added, A is dequeued and reported
        /// through ItemRemoving. With 0 generations, each item is reported as soon as it is added.
        /// </summary>
        public void Add(string name, T item)
        {
            _items.Enqueue(item);
            while (_items.Count > _generations) Remove(_items.Dequeue());
        }

        private void Remove(T item) { ItemRemoving?.Invoke(this, new ItemRemovingEventArgs<T>(item)); }

        /// <summary>
        /// Raises ItemRemoving for every remaining item, oldest first, and leaves the queue empty.
        /// </summary>
        public void Dispose() { while (_items.Count > 0) Remove(_items.Dequeue()); }
    }

    public class ItemRemovingEventArgs<T> : EventArgs
    {
        public ItemRemovingEventArgs(T item) { Item = item; }
        public T Item { get; private set; }
    }

    /// <summary>A barcode value for a field or variable.</summary>
    public class LlBarcode
    {
        public LlBarcode(string content, Dom.LlBarcodeType barcodeType) { Content = content; BarcodeType = barcodeType; }
        public string Content { get; set; }
        public Dom.LlBarcodeType BarcodeType { get; set; }
        public int Textmode { get; set; }
    }

    internal static class JulianDate
    {
        /// <summary>Days since noon 1 Jan 4713 BC, as the engine stores dates.</summary>
        public static double ConvertToJulianDate(DateTime value) { return value.ToOADate() + 2415018.5; }
    }

    internal static class PictureHelper
    {
        public static string TryGetExtension(byte[] data)
        {
            // Inputs shorter than four bytes are rejected even though only the first two bytes are
            // compared. An unrecognised start also yields null.
            if (data == null || data.Length < 4) return null;
            if (data[0] == 0x89 && data[1] == 0x50) return "png";
            if (data[0] == 0xFF && data[1] == 0xD8) return "jpg";
            if (data[0] == 0x47 && data[1] == 0x49) return "gif";
            if (data[0] == 0x42 && data[1] == 0x4D) return "bmp";
            return null;
        }
    }

    internal static class UtilHelper
    {
        /// <summary>Deletes a temporary file that is no longer needed.</summary>
        public static void UtilTempFileMgrAdd(string file)
        {
            // Only an IOException is swallowed. Other exceptions from File.Delete, such as missing
            // access rights, reach the caller.
            try { if (File.Exists(file)) File.Delete(file); } catch (IOException) { }
        }
    }

    internal static class GDIPlusHelper
    {
        public static Graphics GetGraphicsFromhDC(IntPtr hDC, IntPtr refhDC, Rectangle clip, bool scale)
        {
            // The caller owns the returned Graphics and must dispose it. Its clip is set to the
            // given rectangle.
            Graphics g = Graphics.FromHdc(hDC);
            g.SetClip(clip);
            return g;
        }
    }

    public interface IInternalFunctionInfo { }

    public delegate int LlCallbackHandler(int callbackType, IntPtr parameter, IntPtr userParameter);

    public class AutoDefineElementEventArgs : EventArgs
    {
        public AutoDefineElementEventArgs(bool isDesignMode, string name, object value, int associatedTableRow, LlFieldType fieldType)
        {
            IsDesignMode = isDesignMode; Name = name; Value = value; FieldType = fieldType;
        }
        public bool IsDesignMode { get; private set; }
        public string Name { get; set; }
        public object Value { get; set; }
        public LlFieldType FieldType { get; set; }
        public object AssociatedTableRow { get; set; }
        public bool Suppress { get; set; }
    }

    public delegate void AutoDefineElementHandler(object sender, AutoDefineElementEventArgs e);

    public class AutoDefineNewLineEventArgs : EventArgs
    {
        public AutoDefineNewLineEventArgs(bool isDesignMode) { IsDesignMode = isDesignMode; }
        public bool IsDesignMode { get; private set; }
    }

    public class AutoDefineNewPageEventArgs : EventArgs
    {
        public AutoDefineNewPageEventArgs(bool isDesignMode, bool isPreprocessing) { IsDesignMode = isDesignMode; IsPreprocessing = isPreprocessing; }
        public bool IsDesignMode { get; private set; }
        public bool IsPreprocessing { get; private set; }
    }

    public class DrilldownJobEventArgs : EventArgs
    {
        public DrilldownJobEventArgs(LlDrilldownJobInfo jobInfo) { JobInfo = jobInfo; }
        /// <summary>The drilldown job the engine asks for (Function: LlDrilldownJob).</summary>
        public LlDrilldownJobInfo JobInfo { get; private set; }
    }
    public delegate void DrilldownJobHandler(object sender, DrilldownJobEventArgs e);

    public class SaveFilenameEventArgs : EventArgs { public string FileName { get; set; } }
    public class SelectMenuEventArgs : EventArgs { public int MenuId { get; set; } }
    public class ShowHelpEventArgs : EventArgs { }
    public class VariableHelpTextEventArgs : EventArgs { public string Name { get; set; } public string HelpText { get; set; } }
    public class ViewerButtonClickedEventArgs : EventArgs { public LlViewerAction Button { get; set; } }
    public class ViewerButtonStateEventArgs : EventArgs { public LlViewerAction Button { get; set; } public int State { get; set; } }

    /// <summary>LlAutoMasterMode under the name LlCore.RtfTablesProject.cs uses.</summary>
    public static class AutoMasterMode { public const LlAutoMasterMode NoAutoMasterMode = LlAutoMasterMode.None; }
}

namespace evrilix.Reporting.Preview
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>Hands a .NET stream to the engine as a COM IStream.</summary>
    internal sealed class StreamWrapper : IStream
    {
        private readonly Stream _stream;
        public StreamWrapper(Stream stream) { _stream = stream; }
        /// <summary>
        /// pcbRead receives the number of bytes actually read, which can be less than cb at the end
        /// of the stream.
        /// </summary>
        public void Read(byte[] pv, int cb, IntPtr pcbRead) { int n = _stream.Read(pv, 0, cb); if (pcbRead != IntPtr.Zero) System.Runtime.InteropServices.Marshal.WriteInt32(pcbRead, n); }
        /// <summary>
        /// Stream.Write either writes all cb bytes or throws, so cb is reported as the count
        /// written.
        /// </summary>
        public void Write(byte[] pv, int cb, IntPtr pcbWritten) { _stream.Write(pv, 0, cb); if (pcbWritten != IntPtr.Zero) System.Runtime.InteropServices.Marshal.WriteInt32(pcbWritten, cb); }
        /// <summary>
        /// The COM seek origins 0, 1 and 2 line up with SeekOrigin Begin, Current and End, so a
        /// direct cast is enough.
        /// </summary>
        public void Seek(long dlibMove, int dwOrigin, IntPtr plibNewPosition) { long p = _stream.Seek(dlibMove, (SeekOrigin)dwOrigin); if (plibNewPosition != IntPtr.Zero) System.Runtime.InteropServices.Marshal.WriteInt64(plibNewPosition, p); }
        public void SetSize(long libNewSize) { _stream.SetLength(libNewSize); }
        public void CopyTo(IStream pstm, long cb, IntPtr pcbRead, IntPtr pcbWritten) { throw new NotSupportedException(); }
        public void Commit(int grfCommitFlags) { _stream.Flush(); }
        public void Revert() { throw new NotSupportedException(); }
        public void LockRegion(long libOffset, long cb, int dwLockType) { throw new NotSupportedException(); }
        public void UnlockRegion(long libOffset, long cb, int dwLockType) { throw new NotSupportedException(); }
        /// <summary>
        /// Only the size and the storage type are filled in, with type 2 marking a stream. The name
        /// and the timestamps stay at their defaults.
        /// </summary>
        public void Stat(out System.Runtime.InteropServices.ComTypes.STATSTG pstatstg, int grfStatFlag) { pstatstg = new System.Runtime.InteropServices.ComTypes.STATSTG { cbSize = _stream.Length, type = 2 }; }
        /// <summary>
        /// The clone wraps the same Stream object, so both wrappers share one position.
        /// </summary>
        public void Clone(out IStream ppstm) { ppstm = new StreamWrapper(_stream); }
    }
}

namespace evrilix.Reporting.Services
{
    /// <summary>Information about a designer function of the engine.</summary>
    public class FunctionInfo
    {
        /// <summary>
        /// The wrapped engine information is kept internal; callers outside the assembly see only
        /// this wrapper.
        /// </summary>
        internal FunctionInfo(IInternalFunctionInfo info) { Info = info; }
        internal IInternalFunctionInfo Info { get; private set; }
    }

    /// <summary>A parameter of a designer function.</summary>
    public class LlParameter
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }
}
