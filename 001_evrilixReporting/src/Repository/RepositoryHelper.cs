using System;
using System.Linq;

namespace evrilix.Reporting.Repository
{
    /// <summary>
    /// Provides advanced functionality for working with the <see cref="IRepository"/> interface.
    /// </summary>
    public class RepositoryHelper
    {
        private IRepository _repository;

        /// <summary>
        /// Create a new RepositoryHelper object for the specified repository interface.
        /// </summary>
        public RepositoryHelper(IRepository targetRepository)
        {
            if (targetRepository == null)
                throw new ArgumentNullException("targetRepository");

            _repository = targetRepository;
        }

        /// <summary>
        /// Deletes all repository items that are either the specified parent object or childs of the parent item (refer ILlDescriptor.GetParentId).
        /// If the item IDs are not stored as user-defined IDs in the repository, the item ID should be equal to the parent ID.
        /// </summary>
        /// <param name="parentId">The ID of the parent item, which is attached to the childs</param>
        public void DeleteItemWithDependencies(string parentId)
        {
            // Determine the object IDs
            var objects = from item in _repository.GetAllItems()
                          select new Tuple<string, string>(item.InternalID, RepositoryItemDescriptor.LoadFromDescriptorString(item.Descriptor).GetParentId());

            // Remove all matching items
            foreach (var item in objects)
            {
                if ((item.Item1 == parentId) || (item.Item2 == parentId))
                    _repository.DeleteItem(item.Item1);
            }
        }
    }
}
