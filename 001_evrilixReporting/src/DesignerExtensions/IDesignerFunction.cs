/*
 * COM interface for a function added to the designer. It receives a job handle, and it describes
 * itself through a name, a description, groups, parameter counts and parameter types. It checks
 * the syntax of a call, executes the call, and offers a visibility flag and per-parameter hints.
 * Every member returns an HRESULT.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace evrilix.Reporting.DesignerExtensions
{
    /// <summary>
    /// The GUID and the member order fix the vtable that native callers rely on, so members must
    /// not be reordered or inserted.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("3cbae4e7-8880-11d2-96a3-0060086fefd5")]
    public interface IDesignerFunction
    {
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int SetLLJob(int hLLJob, int pLLBase);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int SetOption(int nOption, int nValue);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetOption(int nOption, out int pnValue);

        /// <summary>
        /// out string parameters marshal as BSTR, so the implementation allocates the text and the
        /// caller frees it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetName(out string pbsName);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetDescr(out string pbsDescr);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetGroups(out string pbsGroups);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetGroupDescr(string bsGroup, out string pbsDescr);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetParaCount(out int pnMinParas, out int pnMaxParas);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetParaTypes(out int pnTypeRes, out int pnTypeArg1, out int pnTypeArg2, out int pnTypeArg3, out int pnTypeArg4);

        /// <summary>
        /// pbsError and pnDecs are passed by reference, so the function can read and overwrite
        /// them. Arguments arrive in four fixed object slots that marshal as VARIANTs, so at most
        /// four can be passed, and nArgs accompanies them as a count.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int CheckSyntax(ref string pbsError, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4);

        /// <summary>
        /// Takes the same arguments as CheckSyntax, but the value comes back through pVarRes, with
        /// its types in pnTypeRes and pnTypeResLL.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int Execute(out object pVarRes, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetVisibleFlag(out bool pbVisible);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetParaValueHint(int nPara, out string pbsHint, out string pbsTabbedList);
    }
}
