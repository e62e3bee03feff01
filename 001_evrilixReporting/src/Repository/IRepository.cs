using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace evrilix.Reporting.Repository
{
    /// <summary>
    /// Defines properties and methodes to work with a report import repository
    /// </summary>
    public interface IRepository
    {
        /// <summary>
        /// Determines if the repository contains an item defined by the given id.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        /// <returns>true, if the repository contains an item with the given id, false if not.</returns>
        bool ContainsItem(string id);

        /// <summary>
        /// Loads an item (content of the report) from the storage defined by the given id.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        /// <param name="destinationStream">Stream to load the item</param>
        /// <param name="cancelToken">CancellationToken to abort the import process (file opening operation)</param>
        void LoadItem(string id, Stream destinationStream, CancellationToken cancelToken);

        /// <summary>
        /// Returns all repositiory items
        /// </summary>
        IEnumerable<RepositoryItem> GetAllItems();

        /// <summary>
        /// Gets the item defined by the given id.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        RepositoryItem GetItem(string id);

        /// <summary>
        /// Deletes the item defined by the given id.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        void DeleteItem(string id);

        /// <summary>
        /// Creates an item in the repository with the same id as the given item.
        /// </summary>
        /// <param name="item">repository item</param>
        /// <param name="sourceStream">Stream for the content of the report to store</param>
        /// <param name="importUserData">user data set by the "DashboardDesignerReportImport" function</param>
        void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream sourceStream);

        /// <summary>
        /// Locks the item defined by the given id during the presence of a modification operation.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        /// <returns>true, if the item identified by the given id is not locked and the lock operation succeeds, false if the item identified by the given id is already locked.</returns>
        bool LockItem(string id);

        /// <summary>
        /// Unlocks the item defined by the given id. This operation should only be called after the lock operation succeeds.
        /// </summary>
        /// <param name="id">The unique ID of the repository item</param>
        void UnlockItem(string id);
    }
}
