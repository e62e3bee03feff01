using System.ComponentModel;
using System.Runtime.InteropServices;

namespace evrilix.Reporting.Repository
{
    #region ILlRepositoryItemDescriptor
    /// <summary>
    /// Exposed C++ COM interface "ILlRepositoryItemDescriptor"
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("7BA7D759-863F-4EB8-9CDC-93C7A1E137CC"), Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public interface ILlRepositoryItemDescriptor
    {
        #region Methods
        /// <summary>
        /// Exposed C++ COM method "GetItemType"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int GetItemType(out object type);

        /// <summary>
        /// Exposed C++ COM method "GetUIDescription"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int GetUIDescription(int lcid, out object description);

        /// <summary>
        /// Exposed C++ COM method "SetUIDescription"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int SetUIDescription(int lcid, [MarshalAs(UnmanagedType.Struct)] object description);

        /// <summary>
        /// Exposed C++ COM method "GetBLOB"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int GetBLOB(out object descriptor);

        /// <summary>
        /// Exposed C++ COM method "GetParentId"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int GetParentId(out object description);

        /// <summary>
        /// Exposed C++ COM method "GetFolderId"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int GetFolderId(out object description);

        /// <summary>
        /// Exposed C++ COM method "SetFolderId"
        /// </summary>
        [PreserveSig]
        [return:MarshalAs(UnmanagedType.Error)]
        int SetFolderId([MarshalAs(UnmanagedType.Struct)] object id);
        #endregion
    }
    #endregion
}
