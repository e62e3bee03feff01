/*
 * Declares the COM interfaces, native-layout structs and small helper types through which the
 * engine and managed designer objects exchange calls and data. The interfaces are IUnknown-based
 * with int-returning methods, and the structs use sequential layout so their fields lie in native
 * memory order. DesignerProperty and DesignerPropertyCollection hold named string values tied to
 * their owning DesignerObject. DesignerWindow wraps a native window handle so it can serve as a
 * dialog owner.
 */
namespace evrilix.Reporting
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>COM interface of a designer extension object, as DesignerObject implements it.</summary>
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbaf1a1-3f05-4c2a-9f43-0b9d1c2b7a01")]
    public interface IDesignerObject
    {
        /// <summary>
        /// In an IUnknown-based interface, the declaration order is the vtable order. Reordering,
        /// inserting or removing members shifts every later slot away from what the native caller
        /// expects.
        /// </summary>
        int SetLLJob(int hLLJob, int pLLBase);
        int GetName(out string pbsName);
        int GetDescr(out string pbsDescr);
        int GetIcon(out IntPtr phIcon);
        int IsProjectSupported(int nProjType, out bool pbSupported);
        int SetOption(int nOption, int nValue);
        int GetOption(int nOption, out IntPtr pnValue);
        int SetOptionString(string sOption, string sText);
        int GetOptionString(string sOption, out string psText);
        int SetParameters(object pUnk);
        int GetParameters(object pUnk);
        /// <summary>
        /// The new object comes back as a plain IUnknown pointer.
        /// </summary>
        int Clone([MarshalAs(UnmanagedType.IUnknown)] out object ppNewObj);
        int FirstCreation(IntPtr hWndParent);
        int GetMinDimensionsSCM(bool bForNew, ref int ptMinSize);
        int Show(IntPtr hDC, ref RECT prcPaint, IntPtr hExportProfJob, IntPtr hExportProfList, int nExportVerbosity, int nDestination, bool bSelected);
        int GetTrueRect(ref RECT prc);
        int GetErrorcode();
        int AllowPageBreak();
        int ResetPrintState();
        int ForceResetPrintState();
        int PrintWaiting();
        int PrintUnfinished();
        int PrintFinished();
        int PrintPastFinished();
        int SetNtfySink(object pNtfySink);
        int Edit(IntPtr hWnd, PointInt ptMouse);
        int ClearEditPartInfo();
        int CanEditPart(PointInt ptMouse, IntPtr phMenu);
        int EditPart(IntPtr hWnd, PointInt ptMouse, int nMenuID);
        int CancelEditPart();
        int OnDragDrop(IntPtr pDataObj, int grfKeyState, PointInt p, IntPtr pdwEffect, bool bQuery);
        int IsSetFontSupported(out bool pbSupported);
        int SetFont(IntPtr pLF, int nSize, IntPtr rgbColor);
        int OnObject(IntPtr hDC, PointInt ptMouse);
        int InObject(IntPtr hDC, PointInt ptMouse);
        int CalcDistanceToFrame(IntPtr hDC, PointInt ptMouse, ref int pnDistance);
        int OnMouseMove(IntPtr hDC, PointInt ptMouse, ref IntPtr phCrs);
        int OnMouseLButton(IntPtr hDC, PointInt ptMouse, IntPtr hWnd);
        int OnDeclareChartRow(string sActiveTable);
        int CanCreateObjectFromType(int nLLType, string sVarName, [MarshalAs(UnmanagedType.LPStruct)] ref RECT prcCreate);
        int GetVarSizeInfo(IntPtr hDC, IntPtr prcSpaceAvailable, ref int pnMinHeight, ref int pnIdealHeight);
    }

    /// <summary>COM enumeration of the designer object's properties.</summary>
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbaf1a1-3f05-4c2a-9f43-0b9d1c2b7a02")]
    public interface IPropertyEnumeration
    {
        int Next(int size, out object property, out int count);
        int Reset();
    }

    /// <summary>
    /// The Guid fixes the interface ID that COM queries for, so it must stay equal to the ID the
    /// native side uses.
    /// </summary>
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbaf1a1-3f05-4c2a-9f43-0b9d1c2b7a03")]
    public interface IDesignerObjectNotifySink { int UpdateView(int flags, bool immediate); }

    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbaf1a1-3f05-4c2a-9f43-0b9d1c2b7a04")]
    public interface IDesignerObjectNotifySink2 { int ResetIdleIterationCounter(); }

    /// <summary>The engine's stream of a designer object's parameters.</summary>
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3cbaf1a1-3f05-4c2a-9f43-0b9d1c2b7a05")]
    public interface ILlStream
    {
        int Read(IntPtr buffer, int count, out int read);
        int Write(IntPtr buffer, int count, out int written);
        int Seek(long offset, int origin, out long position);
    }

    /// <summary>A property of a designer object.</summary>
    [Serializable]
    public class DesignerProperty
    {
        public string Name { get; set; }
        public string Value { get; set; }
        /// <summary>
        /// NonSerialized keeps serialization from pulling in the owning designer object. A
        /// deserialized property has a null Parent until it is added to a collection again.
        /// </summary>
        [NonSerialized] private DesignerObject _parent;
        public DesignerObject Parent { get { return _parent; } set { _parent = value; } }
        /// <summary>
        /// MemberwiseClone is shallow: the copy shares the Name and Value strings and still points
        /// to the same Parent.
        /// </summary>
        public DesignerProperty Clone() { return (DesignerProperty)MemberwiseClone(); }
    }

    /// <summary>The properties of a designer object.</summary>
    public class DesignerPropertyCollection : IEnumerable<DesignerProperty>
    {
        private readonly List<DesignerProperty> _items = new List<DesignerProperty>();
        private readonly DesignerObject _owner;
        public DesignerPropertyCollection(DesignerObject owner) { _owner = owner; }
        /// <summary>
        /// Add sets Parent to this collection's owner, replacing any earlier parent. Nothing
        /// prevents the same property from being added twice.
        /// </summary>
        public void Add(DesignerProperty property) { property.Parent = _owner; _items.Add(property); }
        public int Count { get { return _items.Count; } }
        public IEnumerator<DesignerProperty> GetEnumerator() { return _items.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>The designer's window as an owner for dialogs.</summary>
    internal sealed class DesignerWindow : IWin32Window, IDisposable
    {
        public DesignerWindow(IntPtr handle) { Handle = handle; }
        public IntPtr Handle { get; private set; }
        /// <summary>
        /// Dispose only clears the stored handle to IntPtr.Zero; the native window itself is left
        /// as it is.
        /// </summary>
        public void Dispose() { Handle = IntPtr.Zero; }
    }

    public delegate void CreateDesignerObjectHandler(object sender, CreateDesignerObjectEventArgs e);
    public delegate void EditDesignerObjectHandler(object sender, EditDesignerObjectEventArgs e);
    public delegate void DrawDesignerObjectHandler(object sender, DrawDesignerObjectEventArgs e);
    public delegate void PostCloneDesignerObjectHandler(object sender, PostCloneDesignerObjectEventArgs e);
    public delegate void PrintStartDesignerObjectHandler(object sender, EventArgs e);
    public delegate void GetFieldHeightInformationHandler(object sender, GetFieldHeightInformationEventArgs e);
    public delegate void DrawUserObjectHandler(object sender, DrawDesignerObjectEventArgs e);

    /// <summary>Anchor type of the component's embedded resources (toolbox bitmap).</summary>
    internal sealed class resfinder { }

    /// <summary>A point as the engine passes it (two ints).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct PointInt { public int x; public int y; }

    /// <summary>Win32 RECT.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct RECT
    {
        /// <summary>
        /// Field order left, top, right, bottom matches the Win32 RECT, where right and bottom lie
        /// just outside the area.
        /// </summary>
        public int left, top, right, bottom;
        /// <summary>
        /// Rectangle.Right and Bottom are Left+Width and Top+Height, so Rectangle(10, 20, 30, 40)
        /// becomes left 10, top 20, right 40, bottom 60.
        /// </summary>
        public RECT(System.Drawing.Rectangle r) { left = r.Left; top = r.Top; right = r.Right; bottom = r.Bottom; }
        /// <summary>
        /// FromLTRB turns those edges back into width 30 and height 40, so a round trip keeps the
        /// rectangle.
        /// </summary>
        public static implicit operator System.Drawing.Rectangle(RECT r) { return System.Drawing.Rectangle.FromLTRB(r.left, r.top, r.right, r.bottom); }
        public static implicit operator RECT(System.Drawing.Rectangle r) { return new RECT(r); }
        public static bool operator ==(RECT a, RECT b) { return a.left == b.left && a.top == b.top && a.right == b.right && a.bottom == b.bottom; }
        public static bool operator !=(RECT a, RECT b) { return !(a == b); }
        /// <summary>
        /// Equals holds only for a boxed RECT with all four fields equal.
        /// </summary>
        public override bool Equals(object obj) { return obj is RECT && this == (RECT)obj; }
        /// <summary>
        /// Shifts bind tighter than ^, so the hash is left ^ (top&lt;&lt;8) ^ (right&lt;&lt;16) ^
        /// (bottom&lt;&lt;24). Equal rectangles always hash equally.
        /// </summary>
        public override int GetHashCode() { return left ^ top << 8 ^ right << 16 ^ bottom << 24; }
    }

    /// <summary>Win32 DEVMODE (printer settings), the part the component reads.</summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct DEVMODE
    {
        /// <summary>
        /// With CharSet.Unicode, this is an inline buffer of 32 UTF-16 characters (64 bytes), not a
        /// pointer.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)] public string dmDeviceName;
        public short dmSpecVersion, dmDriverVersion, dmSize, dmDriverExtra;
        public int dmFields;
        /// <summary>
        /// These fields are the printer branch of DEVMODE's union, kept in native order.
        /// </summary>
        public short dmOrientation, dmPaperSize, dmPaperLength, dmPaperWidth, dmScale, dmCopies, dmDefaultSource, dmPrintQuality;
        public short dmColor, dmDuplex, dmYResolution, dmTTOption, dmCollate;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)] public string dmFormName;
    }

    /// <summary>Callback data of the engine's question whether a file reference of a project shall be replaced while it loads.</summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    internal struct LlFileNameReplacement
    {
        /// <summary>Callback type of this question (first argument of LlCallbackHandler).</summary>
        internal const int CallbackType = 0x1F0;
        public int ItemType;
        public int LoadType;
        /// <summary>
        /// An inline buffer of 1024 UTF-16 characters, so the whole struct can be read straight
        /// from the engine's memory.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 1024)] public string Path;
    }

    /// <summary>Column info of a table (LlPrintGetColumnInfo).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct LlColumn { public int nSize; public int nType; public int nWidth; public int nLeft; }
}
