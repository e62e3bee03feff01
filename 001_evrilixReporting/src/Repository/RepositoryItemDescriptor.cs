using System;

namespace evrilix.Reporting.Repository
{
	/// <summary>
	/// Utility class for accessing/modifying the internal representation of a repository item descriptor.
	/// </summary>
	public class RepositoryItemDescriptor
	{
		private readonly ILlRepositoryItemDescriptor _coreObject;


		private RepositoryItemDescriptor(ILlRepositoryItemDescriptor coreObject)
		{
			_coreObject = coreObject;
		}


		/// <summary>
		/// Creates the object from descriptor string.
		/// </summary>
		/// <param name="descriptor">The descriptor.</param>
		/// <returns>The repository item descriptor object.</returns>
		/// <exception cref="LLException">The descriptor observed an unexpected format.</exception>
		public static RepositoryItemDescriptor LoadFromDescriptorString(string descriptor)
		{
			return new RepositoryItemDescriptor(LlCore.LlRepositoryCreateItemFromBLOB(descriptor));
		}


		/// <summary>
		/// Gets the type of the item.
		/// </summary>
		/// <value>The type of the item.</value>
		public string Type
		{
			get
			{
				System.Object type = null;
				LLException.CheckReturn(_coreObject.GetItemType(out type));
				return (string)type;
			}
		}


		/// <summary>
		/// Sets the UI name of the repository item. If <paramref name="lcid" /> equals zero then all UI names of the item are deleted.
		/// </summary>
		/// <param name="lcid">The LCID.</param>
		/// <param name="name">The name.</param>
		public void SetUIName(int lcid, string name)
		{
			LLException.CheckReturn(_coreObject.SetUIDescription(lcid, name));
		}


		/// <summary>
		/// Gets the UI name of the repository item.
		/// </summary>
		/// <param name="lcid">The LCID.</param>
		/// <returns>Returns the UI name of the repository item for the specified culture.</returns>
		public string GetUIName(int lcid)
		{
			System.Object name = null;
			LLException.CheckReturn(_coreObject.GetUIDescription(lcid, out name));
			return (string)name;
		}


		/// <summary>
		/// Removes all UI names of the repository item.
		/// </summary>
		public void ClearUINames()
		{
			SetUIName(0, null);
		}


		/// <summary>
		/// Serializes the current state to the repository item descriptor format.
		/// </summary>
		/// <returns>Returns the serialized state.</returns>
		public string SerializeToString()
		{
			System.Object blob = null;
			LLException.CheckReturn(_coreObject.GetBLOB(out blob));
			return (string)blob;
		}


		/// <summary>
		/// Gets the parent item ID of the repository item.
		/// </summary>
		/// <returns>Returns the parent item ID of the repository item.</returns>
		public string GetParentId()
		{
			System.Object id = null;
			LLException.CheckReturn(_coreObject.GetParentId(out id));
			return (string)id;
		}

		/// <summary>
		/// Gets the folder ID of the repository item.
		/// </summary>
		/// <returns>Returns the folder ID of the repository item.</returns>
		public string GetFolderId()
		{
			System.Object id = null;
			LLException.CheckReturn(_coreObject.GetFolderId(out id));
			return (string)id;
		}
		/// <summary>
		/// Sets the folder ID of the repository item.
		/// </summary>
		/// <param name="id">The folder ID.</param>
		public void SetFolderId(string id)
		{
			LLException.CheckReturn(_coreObject.SetFolderId(id));
		}



		#region static
		/// <summary>
		/// Updates the provided repository item instance and synchronizes it (the instance)
		/// with the repository item descriptor. The UI name and the folder ID are only
		/// updated if they are <c>null</c>, unless a synchronization is forced.
		/// </summary>
		/// <param name="repo">The repository item to update/synchornize.</param>
		/// <param name="forceSync">If true then the input item is updated in any case. If false then it is udpated only if the respective properties are <c>null</c></param>
		public static void SyncItemFromRepository(RepositoryItem repo, bool forceSync = false)
		{
			RepositoryItemDescriptor parsedDesc = null; // lazy initialized
			if (repo.UIName == null || forceSync)
			{
				if (parsedDesc == null)
				{
					parsedDesc = RepositoryItemDescriptor.LoadFromDescriptorString(repo.Descriptor);
				}

				repo.UIName = parsedDesc.GetUIName(lcid: 0);
			}

			if (repo.FolderId == null || forceSync)
			{
				if (parsedDesc == null)
				{
					parsedDesc = RepositoryItemDescriptor.LoadFromDescriptorString(repo.Descriptor);
				}

				repo.FolderId = parsedDesc.GetFolderId();
			}
		}
		#endregion
	}
}
