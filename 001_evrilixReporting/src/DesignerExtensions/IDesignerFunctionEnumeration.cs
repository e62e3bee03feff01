/*
 * Enumerator over designer functions in the COM enumerator style. Next takes a size and returns a
 * batch of functions as IUnknown together with a count. Skip, Reset and Clone complete the set.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace evrilix.Reporting.DesignerExtensions
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("3cbae4e6-8880-11d2-96a3-0060086fefd5")]
    [ComVisible(true)]
    public interface IDesignerFunctionEnumeration
    {
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int Next(int size, [MarshalAs(UnmanagedType.IUnknown)] out object functions, out int count);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int Skip(int value);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int Reset();

        /// <summary>
        /// Without PreserveSig, a failing HRESULT from Clone surfaces as an exception, and the
        /// interface comes back as the return value.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        IDesignerFunctionEnumeration Clone();
    }
}
