/*
 * COM-exposed table interface. A caller opens a table, or a child table through a relation, and
 * each call hands back a further provider as IUnknown. The caller then configures that provider
 * with used identifiers, sort order, filters and options, and walks its rows with MoveNext.
 * Results come back as HRESULT codes rather than as exceptions.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace evrilix.Reporting.DataProviders
{
    /// <summary>
    /// IUnknown-based and bound to a fixed GUID, so the GUID and the member order form the binary
    /// contract; reordering or inserting members breaks native callers.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    [Guid("3cbae450-8880-11d2-96a3-0060086fefff")]
    public interface ILlDataProvider
    {
        /// <summary>
        /// PreserveSig keeps the HRESULT as the int return value on every member here, so callers
        /// must check it instead of catching exceptions.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int OpenTable([In] [MarshalAs(UnmanagedType.LPWStr)] string tableName, [MarshalAs(UnmanagedType.IUnknown)] out object dataProvider);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int OpenChildTable([In] [MarshalAs(UnmanagedType.LPWStr)] string relationName, [MarshalAs(UnmanagedType.IUnknown)] out object dataProvider);

        /// <summary>
        /// count is passed by reference so the implementation writes the row total into the
        /// caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetRowCount(ref int count);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int DefineDelayedInfo(int delayedInfo);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int MoveNext();

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int DefineRow(int parentRowMode, ref object parentPath);

        /// <summary>
        /// A COM method of its own, unrelated to IDisposable, which this interface does not
        /// inherit; it reports its result as an HRESULT like the other members.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int Dispose();

        /// <summary>
        /// Parameters typed as object marshal as VARIANTs, so identifier lists, filter keys and
        /// values, and option values all cross the boundary as variants.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int SetUsedIdentifiers([In] ref object usedIdentifiers);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int ApplySortOrder([In] [MarshalAs(UnmanagedType.LPWStr)] string sortDescription);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int ApplyFilter([In] ref object keys, [In] ref object values);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int ApplyAdvancedFilter([In] [MarshalAs(UnmanagedType.LPWStr)] string filter, [In] ref object parameters);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int SetOption([In] TableOption option, [In] ref object value);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetOption([In] TableOption option, [In] [Out] ref object value);
    }
}
