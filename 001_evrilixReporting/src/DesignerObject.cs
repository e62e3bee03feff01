/*
 * Adapts a .NET component to the IDesignerObject and IPropertyEnumeration interfaces called by the
 * List & Label designer. Each call becomes a property read, a cached value or a .NET event, so a
 * plug-in works through events such as DrawDesignerObject, GetFieldHeightInformation and
 * EditDesignerObject. UnitSystem and the height query read options through the job handle given to
 * SetLLJob, and UpdateView and Edit use the sink given to SetNtfySink, so those two calls must
 * come first. Object properties travel as a BinaryFormatter-serialized hashtable through host
 * streams in SetParameters and GetParameters. Print progress lives in the private PrintFinished
 * flag, and clones are tracked per managed thread so DisposeAllClonesForCurrentThread can release
 * them.
 */
namespace evrilix.Reporting
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Drawing.Design;
    using System.Collections.Generic;
    using System.Runtime.Serialization.Formatters.Binary;
    using System.Reflection;
    using System.Threading;
    using evrilix.Reporting.DesignerExtensions;

    /// <summary>
    /// Implement <see cref="evrilix.Reporting.DesignerExtensions.IDesignerObject"/> Interface for distributed plug-ins
    /// </summary>
    [ComVisible(true)]
    [DefaultProperty("ObjectName")]
    [DefaultEvent("DrawDesignerObject")]
    [ToolboxItem(false)]
    [ToolboxBitmap(typeof(resfinder), "evrilix.Reporting.ListLabel.bmp")]
    [DesignTimeVisible(true)]
    [DebuggerDisplay("Custom List & Label Object ( {ObjectName} )")]
    public partial class DesignerObject : System.ComponentModel.Component, IDesignerObject, IPropertyEnumeration
    {
        #region Fields

        /// <summary>
        /// HRESULT returned for a refused clone, a refused creation and unknown string options; the
        /// unchecked cast keeps the high bit as a negative int.
        /// </summary>
        private const int E_FAIL = unchecked((int)0x80004005);

        /// <summary>
        /// Reference device context received through the PrinterDC option and passed to every
        /// DrawDesignerObjectEventArgs alongside the drawing DC.
        /// </summary>
        private IntPtr _refhDC;
        /// <summary>
        /// Notification sink from SetNtfySink; UpdateView calls it without a null check, so redraw
        /// requests need SetNtfySink to have run first.
        /// </summary>
        private IDesignerObjectNotifySink _ntfySink;
        /// <summary>
        /// Same sink object seen through the second interface; only ResetIdleIterationCounter uses
        /// it, and that method tolerates null.
        /// </summary>
        private IDesignerObjectNotifySink2 _ntfySink2;
        private DesignerPropertyCollection _designerProperties;
        private bool disposed;

        /// <summary>
        /// Height cache for GetVarSizeInfo: while true, the two last heights are returned for a
        /// space rectangle equal to _rectKnown. Show clears it after every draw.
        /// </summary>
        private bool _varSizeKnown;
        private RECT _rectKnown;
        private int _lastMinHeight;
        private int _lastIdealHeight;

        /// <summary>
        /// Enumerator kept between IPropertyEnumeration.Next calls; null means the next call starts
        /// a fresh pass over DesignerProperties.
        /// </summary>
        private IEnumerator<DesignerProperty> _designerPropertyEnumerator;
        private string _objectName = string.Empty;
        private string _description = string.Empty;
        /// <summary>
        /// Property bag persisted with the project; SetParameters replaces it with the deserialized
        /// table and Clone gives each copy its own Hashtable.
        /// </summary>
        internal System.Collections.IDictionary _objectProperties = new System.Collections.Hashtable();

        #endregion

        #region Constructor

        /// <summary>
        /// .ctor
        /// </summary>
        public DesignerObject()
            : base()
        {
            // Set default font to "Microsoft Sans Serif", 12pt
            this.Font = new Font(FontFamily.GenericSansSerif, 12, GraphicsUnit.Point);
            // Set default value to false
            this.AllowPageBreak = false;
            // Hide this object if page can not display anymore
            PrintFinished = false;
            // Can we display a content dialog?
            this.SupportsContentDialog = true;
            // Define an collection for all designer properties
            this.DesignerProperties = new DesignerPropertyCollection(this);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the JobHandle of this object
        /// List & Label object references to this job handle if you call the methods in LlCore.
        /// </summary>
        protected int JobHandle { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this object does not want to have a content dialog.
        /// </summary>
        public bool SupportsContentDialog { get; set; }

        #endregion

        #region IDisposable Member

        /// <summary>
        /// Dispose all resources
        /// </summary>
        /// <param name="disposing">Set to <c>false</c> to release unmanaged resources only.</param>
        protected override void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls harmless; the resource branch runs only for
            // disposing true, not from the finalizer path.
            if (!disposed)
            {
                if (disposing)
                {
                    // in case of derived DLL: release also it's unmanaged resources
                    if (this.Font != null)
                    {
                        // Each resource is nulled after disposal, so later reads see null instead
                        // of a disposed object. Clone gives copies their own images and font, so
                        // disposing one object leaves the others usable.
                        this.Font.Dispose();
                        this.Font = null;
                    }
                    if (this.Icon != null)
                    {
                        this.Icon.Dispose();
                        this.Icon = null;
                    }
                    if (this.SmallRibbonImage != null)
                    {
                        this.SmallRibbonImage.Dispose();
                        this.SmallRibbonImage = null;
                    }
                    if (this.LargeRibbonImage != null)
                    {
                        this.LargeRibbonImage.Dispose();
                        this.LargeRibbonImage = null;
                    }
                }

                // release unmanaged resources here..
                base.Dispose(disposing);
                disposed = true;
            }
        }

        #endregion

        #region Unit System Option

        /// <summary>
        /// Gets the Unit System of the list project.
        /// </summary>
        [Browsable(false)]
        public LlUnits UnitSystem
        {
            get
            {
                // Reads job option 4 through the handle stored by SetLLJob and casts the integer
                // to LlUnits; before SetLLJob, JobHandle is 0.
                return (LlUnits)(int)LlCore.LlGetOption(this.JobHandle, 4);
            }
        }

        #endregion

        #region IDesignerObject Member

        int IDesignerObject.SetLLJob(int hLLJob, int pLLBase)
        {
            // Only the job handle is kept and pLLBase is ignored; UnitSystem and GetVarSizeInfo
            // pass this handle to LlGetOption.
            JobHandle = hLLJob;

            return 0;
        }

        int IDesignerObject.GetName(out string pbsName)
        {
            // A null or empty name is reported by throwing ListLabelException rather than by
            // returning an HRESULT; GetDescr treats Description the same way.
            if (string.IsNullOrEmpty(this.ObjectName))
            {
                throw new ListLabelException("ObjectName property can't be null nor empty");
            }

            pbsName = this.ObjectName;
            return 0;
        }

        int IDesignerObject.GetDescr(out string pbsDescr)
        {
            if (string.IsNullOrEmpty(this.Description))
            {
                throw new ListLabelException("Description property can't be null nor empty");
            }
            pbsDescr = this.Description;
            return 0;
        }

        /// <summary>
        /// Method is called, if the host application needs an icon for this object
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        protected virtual void OnGetIcon()
        {
        }

        int IDesignerObject.GetIcon(out IntPtr phIcon)
        {
            // The hook runs before the null check so a derived class can assign Icon on demand;
            // the returned handle belongs to Icon, which Dispose releases.
            OnGetIcon();

            if (this.Icon == null)
            {
                throw new ListLabelException("Icon property can't be null");
            }
            phIcon = this.Icon.Handle;

            return 0;
        }

        int IDesignerObject.IsProjectSupported(int nProjType, out bool pbSupported)
        {
            pbSupported = true;

            // We support all project types
            return 0;
        }

        int IDesignerObject.SetOption(int nOption, int nValue)
        {
            // Option codes not listed below are accepted and ignored; every path returns 0.
            switch((LlxObjectOptions)nOption)
            {
                case LlxObjectOptions.PrinterDC:
                    // The 32-bit value is widened into a handle and later handed to
                    // DrawDesignerObjectEventArgs as refhDC in Show.
                    _refhDC = new IntPtr(nValue);
                    break;
                case LlxObjectOptions.Placement:
                    // Only the exact value 1 counts as true, so 2 or -1 gives false;
                    // PageIsOutOfPrintingRange follows the same rule.
                    this.IsInTableCell = nValue == 1;
                    break;
                case LlxObjectOptions.PageIsOutOfPrintingRange:
                    this.PageIsOutOfPrintingRange = nValue == 1;
                    break;
                // Value 100 has no named member in LlxObjectOptions; receiving it raises
                // InitializationFinished.
                case (LlxObjectOptions)100:
                    this.OnInitializationFinished();
                    break;
                default:
                    break;
            }
            return 0;
        }

        int IDesignerObject.GetOption(int nOption, out IntPtr pnValue)
        {
            // Unknown options answer 0 through the default branch, and every branch returns 0 as
            // the result code.
            switch (nOption)
            {
                default:
                    pnValue = IntPtr.Zero;
                    break;
                case 4: //LLX_OPTION_ENGLISH_ONLY
                case 5: //LLX_OPTION_CARET_SUPPORT
                case 26: //LLX_OPTION_MULTITHREAD
                    pnValue = new IntPtr(1);
                    break;
                case 18:
                    // Option 18 reports 1 when AllowPageBreak is true, whereas
                    // IDesignerObject.AllowPageBreak answers the same flag with 0.
                    if (AllowPageBreak)
                    {
                        pnValue = new IntPtr(1);
                    }
                    else
                    {
                        pnValue = IntPtr.Zero;
                    }
                    break;
                case 14: //LLX_OPTION_PRINTJOB
                    pnValue = new IntPtr(1);
                    break;
                case 25: //LLX_OPTION_PROJECT_ONLY
                    pnValue = IntPtr.Zero;
                    break;
                case 28:
                    // Inverted mapping: 0 while SupportsContentDialog is true, 1 when it is false.
                    pnValue = SupportsContentDialog ? IntPtr.Zero : new IntPtr(1);
                    break;
                case 35: //LLX_OPTION_AUTOLLOPEN_PMIN
                    pnValue = new IntPtr(10000);    // native Definiton *MUST* be > 9999
                    break;
                case 38: // LLX_OPTION_RIBBON_BITMAP
                    // Each call builds a new GDI bitmap handle from a copy of the image; without
                    // an image the answer is zero.
                    pnValue = SmallRibbonImage != null ? new Bitmap(SmallRibbonImage).GetHbitmap() : IntPtr.Zero;
                    break;
                case 39: // LLX_OPTION_RIBBON_LREFBITMAP
                    pnValue = LargeRibbonImage != null ? new Bitmap(LargeRibbonImage).GetHbitmap() : IntPtr.Zero;
                    break;
                case 19: //LLX_OPTION_IMETARGET_SUPPORT
                    pnValue = new IntPtr(1);
                    break;
            }

            return 0;
        }

        /// <summary>
        /// Last value received for the ExportFormat string option; null until one arrives.
        /// </summary>
        public string ExportFormat { get; private set; }

        public bool PageIsOutOfPrintingRange { get; private set; }

        protected bool ResetIdleIterationCounter()
        {
            // Defaults to true when no second sink is set; otherwise true only if the sink returns
            // 0, so a return of 1 gives false.
            bool ret = true;

            if (_ntfySink2 != null)
            {
                ret = _ntfySink2.ResetIdleIterationCounter() != 0 ? false : true;

            }
            return ret;
        }

        /// <summary>
        /// Occurs when List &amp; Label sends a string option.
        /// Evrilix.Reporting.LLx.ObjectOptions gets parsed in SetOptionStringEventArgs.Option
        /// and evrilix.Reporting.LLx.Placement values in SetOptionStringEventArgs.Value
        /// </summary>
        [Browsable(false)]
        public event SetOptionStringHandler SetOptionString;

        protected virtual void OnSetOptionString(SetOptionStringEventArgs e)
        {
            if (SetOptionString != null)
            {
                SetOptionString(this, e);
            }
        }

        int IDesignerObject.SetOptionString(string sOption, string sText)
        {
            // Handlers see every string option first, so during the ExportFormat option they still
            // read the previous ExportFormat value.
            this.OnSetOptionString(new SetOptionStringEventArgs(sOption, sText));

            // Process some options here
            if (sOption == "ExportFormat")
            {
                // The format is stored before PrintStartDesignerObject is raised, so that event's
                // handlers can read the new ExportFormat.
                this.ExportFormat = sText;

                this.OnPrintStartDesignerObject(new EventArgs());
            }
            return 0;
        }

        int IDesignerObject.GetOptionString(string sOption, out string psText)
        {
            psText = string.Empty;

            switch (sOption)
            {
                // This option answers 1 with empty text; TooltipDescr answers 0 with
                // TooltipDescription, which stays null until set; any other name gets E_FAIL.
                case "LL.MouseMove.HelpString":
                    return 1;
                case "TooltipDescr":
                    psText = TooltipDescription;
                    return 0;
            }

            return E_FAIL;
        }

        int IDesignerObject.SetParameters(object pUnk)
        {
            // Any failure, whether the cast, a failing Seek HRESULT or a deserialization error, is
            // logged and swallowed and 0 is still returned; _objectProperties is replaced only
            // when deserialization completes.
            try
            {
                ILlStream strm = (ILlStream)pUnk;

                // Reset seek position to 0
                long position;
                // Rewinds to offset 0 from the stream start so reading begins at the first byte
                // whatever the current position.
                int hresult = strm.Seek(0, 0, out position);
                Marshal.ThrowExceptionForHR(hresult);

                using (LlMemoryStream memStrm = new LlMemoryStream(strm))
                {
                    // The resolve handler is attached around deserialization so type lookups can
                    // fall back to loaded assemblies with the same simple name.
                    AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
                    // Load Object properties
                    BinaryFormatter binFormatter = new BinaryFormatter();
                    _objectProperties = (System.Collections.IDictionary)binFormatter.Deserialize(memStrm);
                    // Raised after the table is replaced, so handlers read the loaded values
                    // through ObjectProperties.
                    OnObjectPropertiesLoaded();
                    AppDomain.CurrentDomain.AssemblyResolve -= CurrentDomain_AssemblyResolve;
                }
            }
            catch (Exception exc)
            {
                LoggingHelper.LogExceptionDetails(exc);
            }

            return 0;
        }

        /// <summary>
        /// We use this handler to resolve internal ListLabel assembly version for remote client
        /// even if LL version on the client is different to build version on the server.
        ///
        /// Example:
        ///    Version on the client:      LL25
        ///    Version on the server:      LL26
        ///    Client:                     Is using ListLabel Server for executing Designer Object on the server.
        ///                                ListLabel client want's to return the DesignerProperties with LL25 binary format
        ///    Server:                     return binary output with LL26 format.
        ///                                
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="args">Args</param>
        /// <returns>New version</returns>
        private static System.Reflection.Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly newAssembly = null;
            var searchArgsName = args.Name.Split(',')[0];
            foreach (Assembly loadedDLL in AppDomain.CurrentDomain.GetAssemblies())
            {
                // The first loaded assembly with that simple name is returned; if none matches,
                // null lets the load fail.
                if (searchArgsName == loadedDLL.FullName.Split(',')[0])
                {
                    newAssembly = loadedDLL;
                    break;
                }
            }

            return newAssembly;
        }

        int IDesignerObject.GetParameters(object pUnk)
        {
            // Writes the table at the stream's current position without seeking; exceptions here
            // are not caught and reach the caller.
            using (LlMemoryStream memStrm = new LlMemoryStream((ILlStream)pUnk))
            {
                BinaryFormatter binFormatter = new BinaryFormatter();
                binFormatter.Serialize(memStrm, _objectProperties);
            }

            return 0;
        }

        /// <summary>
        /// Copies made through IDesignerObject.Clone, grouped by the managed thread id that created
        /// them.
        /// </summary>
        private Dictionary<int, List<DesignerObject>> _clones = new Dictionary<int, List<DesignerObject>>();

        internal void DisposeAllClonesForCurrentThread()
        {
            // Only clones made on the calling thread are disposed; lists for other threads stay in
            // place.
            int threadId = Thread.CurrentThread.ManagedThreadId;
            if (!this._clones.ContainsKey(threadId))
            {
                return;
            }

            List<DesignerObject> threadClones = this._clones[threadId];
            // The first entry is removed after each disposal, so the loop ends once the list is
            // empty.
            while (threadClones.Count != 0)
            {
                DesignerObject clone = threadClones[0];
                clone.Dispose();
                threadClones.Remove(clone);
            }
            this._clones.Remove(threadId);
        }

        int IDesignerObject.Clone([MarshalAs(UnmanagedType.IUnknown)] out object ppNewObj)
        {
            // MemberwiseClone is shallow: the sinks, job handle, print state, height cache and
            // event delegates are shared with the original unless replaced below.
            ppNewObj = base.MemberwiseClone();

            // Get new instance of DesignerObject
            DesignerObject innerNewObj = ppNewObj as DesignerObject;
            if (innerNewObj == null)
            {
                return E_FAIL;
            }

            // Clone images
            if (this.Icon != null)
            {
                // Images and the font are copied so that disposing either object does not release
                // resources the other still draws with.
                innerNewObj.Icon = this.Icon.Clone() as Icon;
            }
            if (this.SmallRibbonImage != null)
            {
                innerNewObj.SmallRibbonImage = this.SmallRibbonImage.Clone() as Image;
            }
            if (this.LargeRibbonImage != null)
            {
                innerNewObj.LargeRibbonImage = this.LargeRibbonImage.Clone() as Image;
            }
            if (this.Font != null)
            {
                innerNewObj.Font = this.Font.Clone() as Font;
            }

            // Clone all properties, must be done befor cloning DesignerProperties
            innerNewObj._objectProperties = new System.Collections.Hashtable();
            // Keys and values are copied by reference into a new Hashtable, so adding or removing
            // entries on the copy leaves the original's table unchanged.
            foreach (object key in this.ObjectProperties.Keys)
            {
                innerNewObj.ObjectProperties.Add(key, this.ObjectProperties[key]);
            }

            // Clone DesignerProperty Collection
            innerNewObj.DesignerProperties = new DesignerPropertyCollection(innerNewObj);
            foreach (DesignerProperty property in this.DesignerProperties)
            {
                // Each property copy is given the clone as parent; otherwise it would still point
                // at the original object.
                DesignerProperty newProperty = property.Clone();
                // We must set the right parent!
                newProperty.Parent = innerNewObj;
                innerNewObj.DesignerProperties.Add(newProperty);
            }


            // Raised on the original with the finished copy in the arguments, so handlers can
            // adjust the copy's own state.
            this.OnPostCloneDesignerObject(new PostCloneDesignerObjectEventArgs(innerNewObj));

            // The copy gets its own empty tracking table instead of the dictionary it shared with
            // the original after MemberwiseClone.
            innerNewObj._clones = new Dictionary<int, List<DesignerObject>>();
            int threadId = Thread.CurrentThread.ManagedThreadId;
            // Records the copy under the current thread, creating that thread's list on its first
            // clone.
            if (this._clones.ContainsKey(threadId))
            {
                this._clones[threadId].Add(innerNewObj);
            }
            else
            {
                List<DesignerObject> threadClones = new List<DesignerObject>();
                threadClones.Add(innerNewObj);
                this._clones.Add(threadId, threadClones);
            }


            return 0;
        }

        int IDesignerObject.FirstCreation(IntPtr hWndParent)
        {
            // Created starts as true, so this succeeds unless a handler clears it; disposing the
            // arguments releases any window wrapper they built.
            using (CreateDesignerObjectEventArgs e = new CreateDesignerObjectEventArgs(hWndParent))
            {
                this.OnCreateDesignerObject(e);
                if (!e.Created)
                {
                    return E_FAIL;
                }
            }

            return 0;
        }

        /// <summary>
        /// This and the other E_NOTIMPL members below tell the host the feature is not provided.
        /// </summary>
        int IDesignerObject.GetMinDimensionsSCM(bool bForNew, ref int ptMinSize)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.Show(IntPtr hDC, ref RECT prcPaint, IntPtr hExportProfJob, IntPtr hExportProfList, int nExportVerbosity, int nDestination, bool bSelected)
        {
            // Prevent design stuff from being rendered
            if (this.PrintFinished && nDestination >= 2)
            {
                // Do not display anymore
                // Only for Export Target and for Preview = 1, Print = 0
                prcPaint.bottom = prcPaint.top;
                // Example: nDestination 3 with PrintFinished already true collapses the rectangle
                // to zero height and returns without raising DrawDesignerObject.
                return 0;
            }

            // Destinations 0 and 1 are passed as design mode, and from 2 upward the graphics are
            // scaled.
            using (DrawDesignerObjectEventArgs e = new DrawDesignerObjectEventArgs(hDC, this._refhDC, prcPaint, this.PrintFinished, nDestination < 2, nDestination >= 2))
            {
                this.OnDrawDesignerObject(e);

                // The handler's PrintFinished and possibly changed ClipRectangle are copied back;
                // the rectangle reaches the host through the ref parameter.
                PrintFinished = e.PrintFinished;
                prcPaint = e.ClipRectangle;

            }
            
            // Clears the height cache so the next GetVarSizeInfo raises GetFieldHeightInformation
            // again.
            _varSizeKnown = false;

            return 0;
        }

        int IDesignerObject.GetTrueRect(ref RECT prc)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.GetErrorcode()
        {
            return 0;
        }

        int IDesignerObject.AllowPageBreak()
        {
            // Answers 0 when page breaks are allowed and 1 when they are not.
            return this.AllowPageBreak ? 0 : 1;
        }

        int IDesignerObject.ResetPrintState()
        {
            EventArgs e = new EventArgs();
            // Handlers run first, then the flag is cleared so Show draws the object again;
            // ForceResetPrintState below takes the same steps.
            this.OnResetPrintState(e);

            // Display this Object on next page
            this.PrintFinished = false;

            return 0;
        }

        int IDesignerObject.ForceResetPrintState()
        {
            EventArgs e = new EventArgs();
            this.OnResetPrintState(e);

            // Display this Object on next page
            this.PrintFinished = false;

            return 0;
        }

        int IDesignerObject.PrintWaiting()
        {
            // Returns 1 once PrintFinished is set and 0 before; PrintUnfinished answers the same
            // way.
            return this.PrintFinished ? 1 : 0;
        }

        int IDesignerObject.PrintUnfinished()
        {
            return this.PrintFinished ? 1 : 0;
        }

        int IDesignerObject.PrintFinished()
        {
            // Opposite mapping to the two methods above: 0 once PrintFinished is set, 1 before;
            // PrintPastFinished matches it.
            return this.PrintFinished ? 0 : 1;
        }

        int IDesignerObject.PrintPastFinished()
        {
            return this.PrintFinished ? 0 : 1;
        }

        int IDesignerObject.SetNtfySink(object pNtfySink)
        {
            // Both casts use the same object; a sink lacking the second interface throws
            // InvalidCastException after _ntfySink has already been set.
            this._ntfySink = (IDesignerObjectNotifySink)pNtfySink;
            this._ntfySink2 = (IDesignerObjectNotifySink2)pNtfySink;
            return 0;
        }

        int IDesignerObject.Edit(IntPtr hWnd, PointInt ptMouse)
        {
            using (EditDesignerObjectEventArgs e = new EditDesignerObjectEventArgs(hWnd))
            {
                // The handler's HasChanged picks the update mode and the redraw is requested
                // immediately, which needs a sink from SetNtfySink.
                this.OnEditDesignerObject(e);
                this.UpdateView(e.HasChanged, true);
            }

            return 0;
        }

        int IDesignerObject.ClearEditPartInfo()
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.CanEditPart(PointInt ptMouse, IntPtr phMenu)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.EditPart(IntPtr hWnd, PointInt ptMouse, int nMenuID)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.CancelEditPart()
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.OnDragDrop(IntPtr pDataObj, int grfKeyState, PointInt p, IntPtr pdwEffect, bool bQuery)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.IsSetFontSupported(out bool pbSupported)
        {
            pbSupported = true;
            return 0;
        }

        /// <summary>
        /// Replaces Font with one built from the LOGFONT pointer; nSize and rgbColor are not used.
        /// </summary>
        int IDesignerObject.SetFont(IntPtr pLF, int nSize, IntPtr rgbColor)
        {
            // Create new font from LOGFONT structure
            this.Font = System.Drawing.Font.FromLogFont(pLF);
            return 0;
        }

        int IDesignerObject.OnObject(IntPtr hDC, PointInt ptMouse)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.InObject(IntPtr hDC, PointInt ptMouse)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.CalcDistanceToFrame(IntPtr hDC, PointInt ptMouse, ref int pnDistance)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.OnMouseMove(IntPtr hDC, PointInt ptMouse, ref IntPtr phCrs)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.OnMouseLButton(IntPtr hDC, PointInt ptMouse, IntPtr hWnd)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.OnDeclareChartRow(string sActiveTable)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.CanCreateObjectFromType(int nLLType, string sVarName, [MarshalAs(UnmanagedType.LPStruct)] ref RECT prcCreate)
        {
            return Constants.E_NOTIMPL;
        }

        int IDesignerObject.GetVarSizeInfo(IntPtr hDC, IntPtr prcSpaceAvailable, ref int pnMinHeight, ref int pnIdealHeight)
        {
            // Holds the rectangle read from prcSpaceAvailable so it is marshalled at most once per
            // call.
            RECT? currentRect = null;

            // A cached result stays valid only for a non-null rectangle equal to the cached one; a
            // null pointer or a different rectangle invalidates it.
            if (_varSizeKnown)
            {
                if (prcSpaceAvailable != IntPtr.Zero)
                {
                    currentRect = (RECT)Marshal.PtrToStructure(prcSpaceAvailable, typeof(RECT));
                    if (currentRect != this._rectKnown)
                    {
                        _varSizeKnown = false;
                    }
                }
                else
                {
                    _varSizeKnown = false;
                }
            }

            // Size has not been calculated yet or was reset above
            if (!_varSizeKnown)
            {
                // Without a space rectangle nothing is cached, and heights change only when the
                // caller passes int.MaxValue: minimum 0 once printing finished, 1 otherwise; other
                // incoming values pass back unchanged.
                if (prcSpaceAvailable != IntPtr.Zero)
                {
                    if (currentRect == null)
                    {
                        currentRect = (RECT)Marshal.PtrToStructure(prcSpaceAvailable, typeof(RECT));
                    }

                    // Scaling is requested when job option 16 is at least 2; the caller's heights
                    // go in as starting values and the handler's values come back out.
                    using (GetFieldHeightInformationEventArgs args = new GetFieldHeightInformationEventArgs(hDC, currentRect.Value, pnMinHeight, pnIdealHeight, (int)LlCore.LlGetOption(this.JobHandle, 16) >= 2))
                    {
                        this.OnGetFieldHeightInformation(args);
                        pnMinHeight = args.MinimalHeight;
                        pnIdealHeight = args.IdealHeight;
                        _lastIdealHeight = args.IdealHeight;
                        _lastMinHeight = args.MinimalHeight;
                    }
                    // Example: two calls with the same 0,0,500,800 space raise the event once and
                    // the second returns the stored heights; a 0,0,500,600 space raises it again.
                    _varSizeKnown = true;
                    _rectKnown = currentRect.Value;
                }
                else if (pnMinHeight == int.MaxValue)
                {
                    // No height so far
                    if (PrintFinished)
                    {
                        pnMinHeight = 0;
                    }
                    else
                    {
                        pnMinHeight = 1;
                    }
                }
            }
            else
            {
                // Cache hit: returns the heights stored by the last event without raising it.
                pnMinHeight = _lastMinHeight;
                pnIdealHeight = _lastIdealHeight;
            }

            return 0;
        }
        #endregion

        #region Designer Properties

        /// <summary>
        /// Gets or sets the name of the designer object
        /// </summary>
        [DefaultValue("")]
        [Description("Name of the designer object")]
        [Category("Designer")]
        public string ObjectName
        {
            get
            {
                return _objectName;
            }
            set
            {
                // Any value, including null, is accepted here; GetName rejects null or empty names
                // when the host asks.
                _objectName = value;
            }
        }

        /// <summary>
        /// Gets or sets the description of the designer object
        /// </summary>
        [DefaultValue("")]
        [Description("Description of the designer object")]
        [Category("Designer")]
        public string Description
        {
            get
            {
                return _description;
            }
            set
            {
                _description = value;
            }
        }

        /// <summary>
        /// Print progress: set from DrawDesignerObjectEventArgs after each Show, cleared by both
        /// reset methods, and read by Show, GetVarSizeInfo and the Print* queries.
        /// </summary>
        private bool PrintFinished { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the object allows a page break
        /// </summary>
        [DefaultValue(false)]
        [Category("Designer")]
        public bool AllowPageBreak { get; set; }

        /// <summary>
        /// Gets or sets the icon of the designer object
        /// </summary>
        [DefaultValue(null)]
        [Description("Icon for the designer object (16x16 pixels)")]
        [Category("Designer")]
        public Icon Icon { get; set; }

        /// <summary>
        /// Gets or sets the small ribbon image of the designer object
        /// </summary>
        [DefaultValue(null)]
        [Description("Small ribbon image for the designer object (PNG with alpha, 16x16 pixels)")]
        [Category("Designer")]
        public Image SmallRibbonImage { get; set; }

        /// <summary>
        /// Gets or sets the large ribbon image of the designer object
        /// </summary>
        [DefaultValue(null)]
        [Description("Large ribbon image for the designer object (PNG with alpha, 32x32 pixels)")]
        [Category("Designer")]
        public Image LargeRibbonImage { get; set; }

        /// <summary>
        /// Gets or sets the ribbon tooltip description
        /// </summary>
        [DefaultValue("")]
        [Description("Ribbon tooltip description")]
        [Category("Designer")]
        public string TooltipDescription { get; set; }

        /// <summary>
        /// Gets or sets the font of the designer object
        /// </summary>
        [DefaultValue(null)]
        [Description("Font for the designer object")]
        [Category("Designer")]
        public Font Font { get; set; }

        /// <summary>
        /// Gets the properties which are stored with the project
        /// </summary>
        [Browsable(false)]
        public System.Collections.IDictionary ObjectProperties
        {
            get
            {
                // Returns the live table, not a copy; SetParameters swaps in a new instance, so
                // references taken before a load keep the old table.
                return _objectProperties;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the object is placed in a table cell
        /// </summary>
        [Browsable(false)]
        public bool IsInTableCell { get; private set; }

        #endregion

        #region Events

        [Browsable(false)]
        public event PostCloneDesignerObjectHandler PostCloneDesignerObject;

        protected virtual void OnPostCloneDesignerObject(PostCloneDesignerObjectEventArgs e)
        {
            if (PostCloneDesignerObject != null)
            {
                PostCloneDesignerObject(this, e);
            }
        }

        [Description("Allows to draw your custom designer object")]
        [Browsable(true)]
        public event DrawDesignerObjectHandler DrawDesignerObject;

        protected virtual void OnDrawDesignerObject(DrawDesignerObjectEventArgs e)
        {
            if (DrawDesignerObject != null)
            {
                DrawDesignerObject(this, e);
            }
        }

        [Description("Allows to edit your custom designer object")]
        [Browsable(true)]
        public event EditDesignerObjectHandler EditDesignerObject;

        protected virtual void OnEditDesignerObject(EditDesignerObjectEventArgs e)
        {
            if (EditDesignerObject != null)
            {
                EditDesignerObject(this, e);
            }
        }

        [Description("Occurs if an object is firstly placed on the workspace")]
        [Browsable(true)]
        public event CreateDesignerObjectHandler CreateDesignerObject;

        protected virtual void OnCreateDesignerObject(CreateDesignerObjectEventArgs e)
        {
            if (CreateDesignerObject != null)
            {
                CreateDesignerObject(this, e);
            }
        }

        [Browsable(true)]
        public event ResetPrintStateDesignerObjectHandler ResetPrintState;

        protected virtual void OnResetPrintState(EventArgs e)
        {
            if (ResetPrintState != null)
            {
                ResetPrintState(this, e);
            }
        }

        [Browsable(true)]
        public event GetFieldHeightInformationHandler GetFieldHeightInformation;

        protected virtual void OnGetFieldHeightInformation(GetFieldHeightInformationEventArgs e)
        {
            if (GetFieldHeightInformation != null)
            {
                GetFieldHeightInformation(this, e);
            }
        }

        public event EventHandler<EventArgs> InitializationFinished;

        protected virtual void OnInitializationFinished()
        {
            EventHandler<EventArgs> handler = InitializationFinished;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        [Browsable(false)]
        public event PrintStartDesignerObjectHandler PrintStartDesignerObject;

        protected virtual void OnPrintStartDesignerObject(EventArgs e)
        {
            if (PrintStartDesignerObject != null)
            {
                PrintStartDesignerObject(this, e);
            }
        }

        [Browsable(false)]
        public event EventHandler<EventArgs> ObjectPropertiesLoaded;

        protected virtual void OnObjectPropertiesLoaded()
        {
            if (ObjectPropertiesLoaded != null)
            {
                ObjectPropertiesLoaded(this, new EventArgs());
            }
        }

        #endregion

        #region Update View

        /// <summary>
        /// Requests the designer to redraw the object
        /// </summary>
        public void UpdateView(bool changed)
        {
            // Requests a deferred update.
            UpdateView(changed, false);
        }

        /// <summary>
        /// Requests the designer to redraw the object
        /// </summary>
        public void UpdateView(bool changed, bool immediate)
        {
            // changed maps to 2 and unchanged to 0; a failing HRESULT from the sink is raised as
            // an exception.
            Marshal.ThrowExceptionForHR(_ntfySink.UpdateView(changed ? 2 : 0, immediate));
        }

        #endregion

        #region IPropertyEnumeration Member

        /// <summary>
        /// Gets the collection of all designer properties
        /// </summary>
        public DesignerPropertyCollection DesignerProperties
        {
            get
            {
                return _designerProperties;
            }
            private set
            {
                _designerProperties = value;
            }
        }

        int IPropertyEnumeration.Next(int size, out object property, out int count)
        {
            // Created on the first call after construction or after a completed pass.
            if (_designerPropertyEnumerator == null)
            {
                _designerPropertyEnumerator = this.DesignerProperties.GetEnumerator();
            }

            // One property is returned per call whatever size asks for, with count 1.
            if (_designerPropertyEnumerator.MoveNext())
            {
                property = _designerPropertyEnumerator.Current;
                count = 1;
            }
            else
            {
                // End of the collection: reports null with count 0 and drops the enumerator so the
                // next call starts again from the first property.
                property = null;
                count = 0;
                _designerPropertyEnumerator.Dispose();
                _designerPropertyEnumerator = null;
            }

            return 0;
        }

        int IPropertyEnumeration.Reset()
        {
            // With no pass in progress there is nothing to reset, because the next Next starts
            // from the beginning anyway.
            if (_designerPropertyEnumerator != null)
            {
                _designerPropertyEnumerator.Reset();
            }

            return 0;
        }

        #endregion
    }
}
