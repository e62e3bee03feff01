using System;
using System.IO;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Globalization;
using System.Collections;
using System.Linq;

namespace evrilix.Reporting.Repository
{
	/// <summary>
	/// Utility class that provides various methods for importing an existing List &amp; Label project or other resources such as images into an external repository.
	/// </summary>
	public class RepositoryImportUtil : IDisposable
	{
		/// <summary>A list of file extensions that are supported for importing images.</summary>
		private static List<string> _allowedImageExtensions = new List<string>()
			{
				".jpg", ".jpeg", ".png", ".gif",
				".svg", ".svgz",
				".bmp", ".rle", ".wmf", ".emf", ".ico", ".dib", ".pcx", ".scr", ".tif", ".tiff", ".pcd",
				".jxr", ".wdp", ".hdp", // HD Photo (JPEG extended range)
				".heif", ".heic", // HEIF
				".webp", // WebP
			};

		#region Private Fields
		private bool _isDisposed;
		private IntPtr _repositoryComWrapper;
		private readonly IRepository _repository;
		private readonly IDictionary<string /*original file path*/, string /*repo item id*/> _importedFiles;
		#endregion

		#region Constructor & Destructor
		/// <summary>
		/// Initializes a new instance of the <see cref="RepositoryImportUtil"/> class.
		/// </summary>
		/// <param name="targetRepository">The target repository.</param>
		/// <exception cref="ArgumentNullException"><paramref name="targetRepository"/> is null.</exception>
		public RepositoryImportUtil(IRepository targetRepository)
		{
			if (targetRepository == null)
			{
				throw new ArgumentNullException(nameof(targetRepository));
			}

			_repository = targetRepository;
			_repositoryComWrapper = Marshal.GetIUnknownForObject(new LlCoreRepository(targetRepository));
			_importedFiles = new Dictionary<string, string>();
		}
		#endregion

		#region Public Functionality
		/// <summary>
		/// Creates a new List &amp; Label project item of the specified project type.
		/// </summary>
		/// <param name="projectType">Type of the project.</param>
		/// <param name="uiName">The optional UI name of the project as shown in the repository controls (last used culture is set).</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The id of the new project item.</returns>
		public string CreateNewProject(LlProject projectType, string uiName = null, string folderId = "")
		{
			var id = LlCore.LlRepositoryGetNewId();
			LlCore.LlRepositoryCreateItemForType(_repositoryComWrapper, RepositoryItemType.FromLlProject(projectType).Value, folderId, id, null);

			// Optionally set the display name for the GUI:
			if (!string.IsNullOrEmpty(uiName))
			{
				SetItemUIName(id, uiName, CultureInfo.InvariantCulture.LCID);
			}

			return id;
		}

		/// <summary>
		/// Imports a list/label/card project along with an optional printer config and sketch image.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel"/> instance.</param>
		/// <param name="filePath">The project to import.</param>
		/// <param name="userImportData">User defined data that will be imported along with the file (default: null). Later on you can use <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)"/> to retrieve the values.</param>
		/// <param name="printerConfigFile">The printer configuration file to import (default: null). Usually it has the extension *.pfp.</param>
		/// <param name="sketchImageFile">The sketch image to import (default: null). Usually it has the extension *.png or *.jpg.</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the newly imported repository item for the project.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">One of the specified files for import (e.g. project, printer configuration, ...) does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportProjectFile(ListLabel ll, string filePath, string userImportData = null, string printerConfigFile = null, string sketchImageFile = null, string folderId = "")
		{
			string projectId = SetItemFromFile(ll, filePath, RepositoryItemType.FromLlProject(ll.Core.LlUtilsGetProjectType(filePath)).Value, folderId, null, null, userImportData);
			if (printerConfigFile != null)
			{
				SetItemFromFile(ll, printerConfigFile, RepositoryItemType.PrinterConfig.Value, folderId, null, projectId, userImportData);
			}
			if (sketchImageFile != null)
			{
				SetItemFromFile(ll, sketchImageFile, RepositoryItemType.SketchImage.Value, folderId, null, projectId, userImportData);
			}

			return projectId;
		}

		/// <summary>
		/// Tries to return the repository item ID of the repository item that was created during the import process for the specified source file.
		/// </summary>
		/// <param name="originalFilePath">The original source file path of a file that was imported with this instance of <see cref="RepositoryImportUtil" />.</param>
		/// <param name="assignedRepositoryItemId">The ID of the repository item if the specified source file.</param>
		/// <returns>True if the specified source file was imported and its ID was found, false otherwise.</returns>
		public bool TryGetPreviouslyImportedItem(string originalFilePath, out string assignedRepositoryItemId)
		{
			return _importedFiles.TryGetValue(originalFilePath,  out assignedRepositoryItemId);
		}

		/// <summary>
		/// Imports a List &amp; Label project file along with all files that are referenced in the project or the auto-backup list of the project.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel"/> instance.</param>
		/// <param name="projectFilePath">The file path of the project to import.</param>
		/// <param name="repositoryItemId">An optional repository item ID that should be assigned to the imported project file. In this case each dependency will be assigned an explicitly set item ID as well, which results in the import being repeatable without creating duplicate items in the repository. If this is not possible for a certain project file or dependency then an ArgumentException is thrown.</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the repository item that was created for the project file.</returns>
		/// <exception cref="ObjectDisposedException">This <see cref="RepositoryImportUtil"/> instance was disposed.</exception>
		public string ImportProjectFileWithDependencies(ListLabel ll, string projectFilePath, string repositoryItemId = null, string folderId = "")
		{
			if (!string.IsNullOrEmpty(repositoryItemId) && !RepositoryItem.IsValidItemId(repositoryItemId))
			{
				throw new ArgumentException(message: "The provided repository item ID has an invalid format.", paramName: nameof(repositoryItemId));
			}

			// file resolver:
			using (var commonResolver = new AutoRepositoryImportHandler(ll, this, Path.GetTempPath()))
			{
				return commonResolver.ProcessProjectAndAddToRepository(projectFilePath, ll, repositoryItemId, folderId);
			}
		}

		/// <summary>
		/// Imports an existing ESRI shapfile into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel"/> instance.</param>
		/// <param name="shpFilePath">The path of the .shp file.</param>
		/// <param name="dbfFilePath">The path of the attached attribute database file (.dbf).</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>A tuple where the first element is the repository item ID of the imported <c>.shp</c> file and the second element is the ID of the imported <c>.dbf</c> file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">Either the *.shp file or the *.dbf file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public Tuple<string, string> ImportShapefile(ListLabel ll, string shpFilePath, string dbfFilePath, string userImportData = null, string folderId = "")
		{
			var id = SetItemFromFile(ll, shpFilePath, RepositoryItemType.Shapefile.Value, folderId, null, null, userImportData);
			var dbfId = SetItemFromFile(ll, dbfFilePath, RepositoryItemType.ShapefileDatabase.Value, folderId, null, id, userImportData);

			// Optional: Set the display name for the GUI:
			SetItemUIName(id, Path.GetFileName(shpFilePath), CultureInfo.InvariantCulture.LCID);

			return Tuple.Create(id, dbfId);
		}

		/// <summary>
		/// Imports an existing PDF file into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel"/> instance.</param>
		/// <param name="filePath">The path of the *.pdf file.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported PDF item.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportPdfFile(ListLabel ll, string filePath, string userImportData = null, string folderId = "")
		{
			return SetItemFromFile(ll, filePath, RepositoryItemType.PDF.Value, folderId, null, null, userImportData);
		}

		/// <summary>
		/// Imports an existing image file into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the image file.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported image file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportImageFile(ListLabel ll, string filePath, string userImportData = null, string folderId = "")
		{
			return SetItemFromFile(ll, filePath, RepositoryItemType.Image.Value, folderId, null, null, userImportData);
		}

		/// <summary>
		/// Imports an existing project reverse side file into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the project reverse side file.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported project file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">The specified file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportReverseSideFile(ListLabel ll, string filePath, string userImportData = null, string folderId = "")
		{
			return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectReverseSide.Value, folderId, null, null, userImportData);
		}

		/// <summary>
		/// Imports an existing project TOC file into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the project TOC file.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported project file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">The specified file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportTableOfContentsFile(ListLabel ll, string filePath, string userImportData = null, string folderId = "")
		{
			return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectTableOfContents.Value, folderId, null, null, userImportData);
		}

		/// <summary>
		/// Imports an existing project index file into the repository.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the project index file.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported project file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">The specified file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportIndexFile(ListLabel ll, string filePath, string userImportData = null, string folderId = "")
		{
			return SetItemFromFile(ll, filePath, RepositoryItemType.ProjectIndex.Value, folderId, null, null, userImportData);
		}

		/// <summary>
		/// Imports an existing project printer configuration file into the repository and attaches it to a project.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the project printer configuration file.</param>
		/// <param name="parentProjectItemId">The ID of the parent project item. Please create or import a project first and then use its ID.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported printer config file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">The specified file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportPrinterConfigFile(ListLabel ll, string filePath, string parentProjectItemId, string userImportData = null, string folderId = "")
		{
			if (string.IsNullOrEmpty(parentProjectItemId))
			{
				throw new ArgumentNullException(nameof(parentProjectItemId));
			}
			return SetItemFromFile(ll, filePath, RepositoryItemType.PrinterConfig.Value, folderId, null, parentProjectItemId, userImportData);
		}

		/// <summary>
		/// Imports an existing project sketch image file file into the repository and attaches it to a project.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="filePath">The path of the project sketch image file.</param>
		/// <param name="parentProjectItemId">The ID of the parent project item. Please create or import a project first and then use its ID.</param>
		/// <param name="userImportData">The user defined data that is imported with the file. Later on (e.g. in the Designer), you can retrieve the value with <see cref="IRepository.GetRepositoryItemUserDefinedProperty(ListLabel, string)" /> (default: null)</param>
		/// <param name="folderId">The id of the folder that contains the project (default: "", root folder)</param>
		/// <returns>The ID of the imported sketch image file.</returns>
		/// <exception cref="ArgumentNullException">Not all parameters were provided with a valid value.</exception>
		/// <exception cref="FileNotFoundException">The specified file does not exist.</exception>
		/// <exception cref="LLException">An error occurred during import (e.g. can't read the file in the right format).</exception>
		public string ImportSketchImageFile(ListLabel ll, string filePath, string parentProjectItemId, string userImportData = null, string folderId = "")
		{
			if (string.IsNullOrEmpty(parentProjectItemId))
			{
				throw new ArgumentNullException(nameof(parentProjectItemId));
			}
			return SetItemFromFile(ll, filePath, RepositoryItemType.SketchImage.Value, folderId, null, parentProjectItemId, userImportData);
		}

		/// <summary>
		///  Creates a new folder with specified name inside the specified folder.
		/// </summary>
		/// <param name="ll">The <see cref="ListLabel" /> instance.</param>
		/// <param name="parentFolderId">The ID of the parent folder.</param>
		/// <param name="folderName">The name of the folder.</param>
		/// <returns>The new folder ID.</returns>
		public string CreateFolder(ListLabel ll, string parentFolderId, string folderName)
		{
			return SetItemFromFile(ll, folderName, RepositoryItemType.Folder.Value, parentFolderId, null, null, null);
		}
		#endregion

		#region Internal Functionality
		internal string SetItemFromFile(ListLabel ll, string filePath, string type, string folderId, string itemId, string parentId, string userImportData = null)
		{
			var isFolder = type == RepositoryItemType.Folder.Value;

			#region Arguments Check
			if (_isDisposed)
			{
				throw new ObjectDisposedException(nameof(RepositoryImportUtil));
			}

			if (string.IsNullOrEmpty(filePath))
			{
				throw new ArgumentNullException(nameof(filePath));
			}

			if (ll == null)
			{
				throw new ArgumentNullException(nameof(ll));
			}

			if (type == null)
			{
				throw new ArgumentNullException(nameof(type));
			}
			else if (type.Length > 100)
			{
				throw new ArgumentException("The repository item type is longer than the maximum length.", nameof(type));
			}

			if (!isFolder && !File.Exists(filePath))
			{
				throw new FileNotFoundException("File for repository import does not exist: " + filePath);
			}

			if (string.IsNullOrEmpty(itemId))
			{
				itemId = LlCore.LlRepositoryGetNewId();
			}
			#endregion

			ll.Core.LlRepositoryCreateItemFromFileWithHierarchy(_repositoryComWrapper, type, folderId, itemId, parentId, filePath, userImportData);

			if (!isFolder)
				_importedFiles[Path.GetFullPath(filePath)] = itemId;
			return itemId;
		}
		#endregion

		#region Repository Item Handling

		/// <summary>
		/// Sets the UI name of a repository that is shown in the repository controls.
		/// In case that <paramref name="lcid" /> is greater than zero then the name is set in the current culture for the specified language code.
		/// If <paramref name="lcid" /> equals zero then all UI names for the repository item are removed (naming will be derived from the item type).
		/// </summary>
		/// <param name="itemId">The item identifier.</param>
		/// <param name="uiName">The UI name.</param>
		/// <param name="lcid">The LCID to specify a culture/language for the name (zero to invariant)</param>
		/// <exception cref="ObjectDisposedException">This <see cref="RepositoryImportUtil" /> instance was disposed.</exception>
		public void SetItemUIName(string itemId, string uiName, int lcid = 0)
		{
			if (_isDisposed)
			{
				throw new ObjectDisposedException(nameof(RepositoryImportUtil));
			}

			var repoItem = _repository.GetItem(itemId);
			var desc = RepositoryItemDescriptor.LoadFromDescriptorString(repoItem.Descriptor);

			desc.SetUIName(lcid, uiName);
			repoItem.Descriptor = desc.SerializeToString();

			_repository.CreateOrUpdateItem(repoItem, null, null);
		}

		/// <summary>
		/// Sets the folder identifier of the repository item.
		/// </summary>
		/// <param name="itemId">The identifier of the item.</param>
		/// <param name="folderId">The folder identifier.</param>
		/// <exception cref="ObjectDisposedException">This <see cref="RepositoryImportUtil" /> instance was disposed.</exception>
		public void SetItemFolderId(string itemId, string folderId)
		{
			if (_isDisposed)
			{
				throw new ObjectDisposedException(nameof(RepositoryImportUtil));
			}

			var repoItem = _repository.GetItem(itemId);
			var desc = RepositoryItemDescriptor.LoadFromDescriptorString(repoItem.Descriptor);

			desc.SetFolderId(folderId);
			repoItem.Descriptor = desc.SerializeToString();
			repoItem.FolderId = folderId;

			_repository.CreateOrUpdateItem(repoItem, null, null);
		}

		/// <summary>
		/// Imports a project file, image file or PDF file into the repository.
		/// </summary>
		/// <param name="ll">The List &amp; Label component instance.</param>
		/// <param name="filePath">The file path.</param>
		/// <param name="parentId">The targeted parent folder ID of the item to import. The default is the root folder with an empty string.</param>
		/// <returns>The item ID that was assigned as result of the import or null if the file type is not supported.</returns>
		public string ImportFileByExtension(ListLabel ll, string filePath, string parentId = "")
		{
			var extension = Path.GetExtension(filePath)?.ToLowerInvariant();
			if (extension != null)
			{
				if (_allowedImageExtensions.Contains(extension))
					return ImportImageFile(ll, filePath, null, parentId);
				if (extension == ".pdf")
					return ImportPdfFile(ll, filePath, null, parentId);

				try
				{
					var projectType = ll.Core.LlUtilsGetProjectType(filePath);
					switch (projectType)
					{
						case LlProject.Index:
							return ImportIndexFile(ll, filePath, null, parentId);
						case LlProject.ReverseSide:
							return ImportReverseSideFile(ll, filePath, null, parentId);
						case LlProject.TableOfContents:
							return ImportTableOfContentsFile(ll, filePath, null, parentId);
						default:
							return ImportProjectFile(ll, filePath, null, null, null, parentId);
					}
				}
				catch (Exception ex)
				{
					throw new ArgumentException("File Invalid", nameof(filePath), ex);
				}

			}

			return null;
		}
		#endregion

		#region IDisposable Support
		/// <summary>
		/// Releases unmanaged and - optionally - managed resources.
		/// </summary>
		/// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!_isDisposed)
			{
				if (_repositoryComWrapper != IntPtr.Zero)
				{
					Marshal.Release(_repositoryComWrapper);
					_repositoryComWrapper = IntPtr.Zero;
				}


				_isDisposed = true;
			}
		}


		/// <summary>
		/// Releases unmanaged resources and performs other cleanup operations before the
		/// <see cref="RepositoryImportUtil"/> is reclaimed by garbage collection.
		/// </summary>
		~RepositoryImportUtil()
		{
			Dispose(false);
		}


		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	}
}
