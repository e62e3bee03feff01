using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Threading;
using System.ComponentModel;

namespace evrilix.Reporting.Repository
{
    /// <summary>
    /// COM wrapper implementation for ILlRepository interface for interoperability with Reporting engine core.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    internal sealed class LlCoreRepository : ILlRepository, ISupportsLogger, IDisposable
    {
        /// <summary>
        /// HRESULT returned for unsupported info requests.
        /// </summary>
        private const int E_INVALIDARG = unchecked((int)0x80070057);

        /// <summary>
        /// The high-level interface for the repository being wrapped.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "By design - we want to use the type int")]
        private readonly IRepository _wrappedRepository;

        /// <summary>
        /// Allows cancelling the current item loaded via load()
        /// </summary>
        private CancellationTokenSource _loadItemCancelTokenSource;

        /// <summary>
        /// A custom logger instance.
        /// </summary>
        private ILlLogger _externalLogger;

        /// <summary>
        /// Create a LlCoreRepository object using the specified IRepository instance.
        /// </summary>
        /// <param name="wrappedRepository">The repository which should be wrapped by this instance.</param>
        public LlCoreRepository(IRepository wrappedRepository)
        {
            if (wrappedRepository == null)
                throw new ArgumentNullException("wrappedRepository");

            _wrappedRepository = wrappedRepository;
        }
        
        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int DefineItems([In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string folderId, ILlRepositoryItemSink itemsList)
        {
            string lastItemId = "(unknown)";

            try
            {
                foreach (var item in _wrappedRepository.GetAllItems())
                {
                    RepositoryItemDescriptor.SyncItemFromRepository(item, false);
                    if (item.FolderId == folderId)
                    {
                        lastItemId = item.InternalID;
                        Marshal.ThrowExceptionForHR(itemsList.DefineItem(item.InternalID, item.Descriptor));
                    }
                }

                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while defining repository items (last item: '{0}'): {1}",  lastItemId, ex);

                return WinApi.E_FAIL;
            }
            finally
            {
                Marshal.ReleaseComObject(itemsList);
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int Delete([In]IntPtr debugSink, [In][MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                _wrappedRepository.DeleteItem(id);

                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while deleting repository item '{0}': {1}", id, ex);

                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int GetInfo([In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.U4)] RepositoryItemInfo infoType, [In, Out] ref object info)
        {
            using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
            try
            {
                if (id == null)
                {
                    switch (infoType)
                    {
                        case RepositoryItemInfo.ThreadedAccess:
                            info = Attribute.GetCustomAttribute(_wrappedRepository.GetType(), typeof(SingleThreadedAttribute)) == null;
                            return WinApi.S_OK;
                        case RepositoryItemInfo.SupportsHierarchy:
                            info = Attribute.GetCustomAttribute(_wrappedRepository.GetType(), typeof(NoHierarchyAttribute)) == null;
                            return WinApi.S_OK;
                        default:
                            return E_INVALIDARG;
                    }
                }

                RepositoryItem item = _wrappedRepository.GetItem(id);
                if (item == null)
                {
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while getting info '{0}' for repository item '{1}': Item does not exist", infoType, id);
                    return WinApi.E_FAIL;
                }

                switch (infoType)
                {
                    case RepositoryItemInfo.Timestamp:
                        if (item.IsEmpty)
                            info = null;
                        else
                        {
                            var date = item.LastModificationUTC.ToLocalTime();
                            info = date;
                        }
                        return WinApi.S_OK;
                    case RepositoryItemInfo.BLOBData:
                        info = item.Descriptor;
                        return WinApi.S_OK;
                    case RepositoryItemInfo.ReadOnly:
                        info = false;
                        return WinApi.S_OK;
                    default:
                        return E_INVALIDARG;
                }
            }
            catch (Exception ex)
            {
                (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while getting info '{0}' for repository item '{1}': {2}", infoType, id, ex);
                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int Load(
            [In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In]IntPtr nativeStreamPtr)
        {
            try
            {
                if (nativeStreamPtr == IntPtr.Zero)
                {
                    return _wrappedRepository.ContainsItem(id) ? WinApi.S_OK : WinApi.S_FALSE;
                }

                if (_loadItemCancelTokenSource != null)
                    _loadItemCancelTokenSource.Dispose();
                _loadItemCancelTokenSource = new CancellationTokenSource();

                using (ComStreamWrapper targetStream = new ComStreamWrapper(nativeStreamPtr))
                {
                    _wrappedRepository.LoadItem(id, targetStream, _loadItemCancelTokenSource.Token);
                }

                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while loading repository item '{0}': {1}", id, ex);

                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int Save(
            [In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.LPWStr)] string type,
            [In, MarshalAs(UnmanagedType.LPWStr)] string userDefinedID, [In]IntPtr nativeStream,
            [In, MarshalAs(UnmanagedType.LPWStr)] string itemDescriptor)
        {
            try
            {
                RepositoryItem item =
                    new RepositoryItem(id, itemDescriptor, type, DateTime.UtcNow)
                    {
                        IsEmpty = nativeStream == IntPtr.Zero
                    };

                if (nativeStream == IntPtr.Zero)
                {
                    _wrappedRepository.CreateOrUpdateItem(item, userDefinedID, null);
                }
                else
                {
                    using (ComStreamWrapper itemStream = new ComStreamWrapper(nativeStream))
                    {
                        _wrappedRepository.CreateOrUpdateItem(item, userDefinedID, itemStream);
                    }
                }

                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while saving repository item '{0}' (userDefinedID: '{1}'): {2}", id, userDefinedID, ex);

                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int AbortLoad([In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                if (_loadItemCancelTokenSource != null)
                    _loadItemCancelTokenSource.Cancel();

                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while aborting repository load of '{0}': {1}", id, ex);

                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int Lock([In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                return _wrappedRepository.LockItem(id) ? 0 : 1;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while locking repository item '{0}': {1}", id, ex);

                return WinApi.E_FAIL;
            }
        }


        /// <summary>
        /// COM interop wrapper for interface method. For a description of parameters and general
        /// call semantics see <see cref="ILlRepository" />.
        /// </summary>
        public int Unlock([In]IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                _wrappedRepository.UnlockItem(id);
                return WinApi.S_OK;
            }
            catch (Exception ex)
            {
                using (var adapter = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                    (_externalLogger ?? (ILlLogger)adapter).Error(LogCategory.Net, "Error while unlocking repository item '{0}': {1}", id, ex);

                return WinApi.E_FAIL;
            }
        }

        #region ISupportsLogger

        /// <summary>
        /// Sets a custom ILlLogger instance that this repository interface will use to report errors.
        /// </summary>
        /// <param name="logger">An ILlLogger instance or null to disable logging.</param>
        /// <param name="overrideExisting">when false, it will just set the logger if it hasn't been set already</param>
        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            if ((_externalLogger == null) | overrideExisting)
                _externalLogger = logger;
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Releases all resources managed by this instance.
        /// </summary>
        public void Dispose()
        {
            if (_loadItemCancelTokenSource != null)
            {
                _loadItemCancelTokenSource.Dispose();
                _loadItemCancelTokenSource = null;
            }
        }

        #endregion
    }
}
