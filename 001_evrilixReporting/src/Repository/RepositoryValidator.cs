using System;
using System.Collections.Generic;

namespace evrilix.Reporting.Repository
{
	/// <summary>
	/// A utility class that provides methods for validating repository implementations.
	/// </summary>
	public class RepositoryValidator
	{
		private readonly IRepository _repo;

		/// <summary>
		/// Initializes a new instance of the <see cref="RepositoryValidator" /> class.
		/// </summary>
		/// <param name="repository">The custom <see cref="IRepository" /> implementation that should be validated.</param>
		/// <exception cref="ArgumentNullException"><paramref name="repository" /> is null.</exception>
		public RepositoryValidator(IRepository repository)
		{
			if (repository == null)
			{
				throw new ArgumentNullException(nameof(repository));
			}

			_repo = repository;
		}

		/// <summary>
		/// Gets or sets the repository item identifier of a repository item (type is <see cref="RepositoryItemType.ListProject" /> etc) in the repository that should be opened with the Designer. This property is needed / validated by the validation method only if <see cref="ItemToOpenInDesigner" /> was specified.
		/// </summary>
		/// <value>The ID of the repository item in the repository that should be opened initially with the Designer.</value>
		public string ItemToOpenInDesigner
		{
			// NOTE: not via constructor to make a "clean" inheritance possible
			get { return _itemToOpenInDesigner; }
			set
			{
				_itemToOpenInDesigner = value;
				_itemToOpenWasSpecified = true;
			}
		}
		private bool _itemToOpenWasSpecified;
		private string _itemToOpenInDesigner;

		/// <summary>
		/// Validates the implementation of a custom <see cref="IRepository" />.
		/// </summary>
		/// <exception cref="ListLabelException">The <see cref="IRepository" /> implementation seem to be broken. The exception message provides details.</exception>
		public virtual void ValidateRepository()
		{
			var bugNotice = $" This is a bug in your {nameof(IRepository)} implementation, please make sure to store all properties of the repository item exactly as provided in {nameof(IRepository)}.{nameof(IRepository.CreateOrUpdateItem)}().";
			var howToNewProject = $" To create a new project, you need to create an empty project in the repository first (on the server) and then open the empty project with the Designer. You may create an empty project in the repository with the {nameof(RepositoryImportUtil.CreateNewProject)}() method of the {nameof(RepositoryImportUtil)} class.";

			if (_itemToOpenWasSpecified)
			{
				if (!RepositoryItem.IsValidItemId(ItemToOpenInDesigner))
				{
					throw new ListLabelException($"The ID of the repository item that was specified as the project to open has an invalid format (value: '{ItemToOpenInDesigner}')." + howToNewProject);
				}
			}

			int i = 0;
			bool itemToOpenWasFound = false;
			var allItems = _repo.GetAllItems();
			if (allItems == null)
			{
				throw new ListLabelException($"The {nameof(IRepository.GetAllItems)}() method of your {nameof(IRepository)} implementation returned null. This is a bug in your implementation, if no items are available an empty collection must be returned.");
			}
			foreach (var item in allItems)
			{
				if (string.IsNullOrEmpty(item.InternalID))
				{
					throw new ListLabelException($"The repository item at index {i} does not have an ID. The property '{nameof(item.InternalID)}' is null or empty." + bugNotice);
				}

				if (!RepositoryItem.IsValidItemId(item.InternalID))
				{
					throw new ListLabelException($"The ID of the repository item at index {i} has an invalid format (value: '{item.InternalID}')." + bugNotice);
				}

				if (string.IsNullOrEmpty(item.Type))
				{
					throw new ListLabelException($"The repository item with the ID '{item.InternalID}' does not have an item type. The property '{nameof(item.Type)}' is null or empty." + bugNotice);
				}

				if (string.IsNullOrEmpty(item.Descriptor))
				{
					throw new ListLabelException($"The repository item with the ID '{item.InternalID}' does not have a descriptor. The property '{nameof(item.Descriptor)}' is null or empty." + bugNotice);
				}

				if (!item.Descriptor.StartsWith("@2@"))
				{
					throw new ListLabelException($"The descriptor of the repository item with the ID '{item.InternalID}' has an invalid format." + bugNotice);
				}

				if (item.LastModificationUTC == default(DateTime))
				{
					throw new ListLabelException($"The repository item with the ID '{item.InternalID}' has an invalid last modification date. The property '{nameof(item.LastModificationUTC)}' seems to be not initialized." + bugNotice);
				}

				// more specific test for project to open:
				if (item.InternalID == ItemToOpenInDesigner)
				{
					if (!RepositoryItemType.IsProjectType(item.Type, false))
					{
						throw new ListLabelException($"The repository item with the ID '{item.InternalID}' does not have the type of a regular List & Label project (type is '{item.Type}'). This is usually a bug in your application.");
					}

					itemToOpenWasFound = true;
				}

				i++;
			}

			if (_itemToOpenWasSpecified)
			{
				if (!itemToOpenWasFound)
				{
					throw new ListLabelException($"The repository item to open in the Designer (ID: '{ItemToOpenInDesigner}') does not exist in the repository." + howToNewProject);
				}
			}
		}
	}
}
