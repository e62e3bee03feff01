using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Threading;
using System.Text.RegularExpressions;
using System.ComponentModel;

namespace evrilix.Reporting.Repository
{
    /// <summary>
    /// High level interface for a repository item.
    /// </summary>
    [DebuggerDisplay("UIName: {UIName}; ID: {InternalID}; Folder: {FolderId}")]
    public class RepositoryItem
    {
        /// <summary>
        /// Regular expression for repository ids.
        /// </summary>
        private const string REGEX_REPOSITORY_ID = @"^repository:\/\/\{[a-z0-9\-]{36}\}$";

        /// <summary>
        /// The number of characters which are available for a repository item type
        /// </summary>
        public const int MAXIMUM_TYPE_LENGTH = 100;

        /// <summary>
        /// Optional. Human readable name for the item
        /// </summary>
        public string UIName { get; set; }

        /// <summary>
        /// Repository ID for the item.
        /// </summary>
        public string InternalID { get; set; }

        /// <summary>
        /// The content, either a relative path or content via data URL (see RFC2397)
        /// </summary>
        public string Descriptor { get; set; }

        /// <summary>
        /// The item type, to check if it is a report project. Equals to the various ll_repositoryitem_type_* constants
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Optional. Folder that the item belongs to.
        /// </summary>
        public string FolderId { get; set; }

        /// <summary>
        /// The DateTime the item was created or last modified on
        /// </summary>
        public DateTime LastModificationUTC { get; set; }

        /// <summary>
        /// Indicates whether RepositoryItem.Content is empty
        /// </summary>
        public bool IsEmpty { get; set; }
        
        /// <summary>
        /// Create a new repository item with the specified content
        /// </summary>
        /// <param name="internalID">The item's repository identifier</param>
        /// <param name="descriptor">The item's content, either a relative path or content via data URL (see RFC2397)</param>
        /// <param name="type">The item's type. Use <see cref="RepositoryItemType" /> for known types.</param>
        /// <param name="lastModificationUTC">The DateTime the item was last modified on.</param>
        public RepositoryItem(string internalID, string descriptor, string type, DateTime lastModificationUTC)
        {
            this.InternalID = internalID;
            this.Descriptor = descriptor;
            this.Type = type;
            this.LastModificationUTC = lastModificationUTC;
        }

        /// <summary>
        /// Checks, if the specified string is a valid RepositoryID.
        /// </summary>
        /// <param name="repoId">The string which should be checked.</param>
        /// <returns>true, if the specified string is a valid ID, false if not.</returns>
        public static bool IsValidItemId(string repoId)
        {
            if (string.IsNullOrEmpty(repoId))
                return false;

            return Regex.IsMatch(repoId, REGEX_REPOSITORY_ID, RegexOptions.IgnoreCase);
        }
        
        /// <summary>
        /// Gets the display name (localized) for a repository item.
        /// </summary>
        /// <param name="lcid">The LCID that should be used to extract the descriptor data. Use zero to use the thread culture</param>
        /// <returns>If available, the item's description, otherwise, null.</returns>
        public string ExtractDisplayName(int lcid = 0)
        {
            var descriptorObj = RepositoryItemDescriptor.LoadFromDescriptorString(this.Descriptor);
            string result = descriptorObj.GetUIName(lcid);

            if ((result != null) && (result.Length == 0))
                result = null;

            return result;
        }
    }
    
    /// <summary>
    /// Describes types of repository items. You can use this class to create your own item types.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1036:OverrideMethodsOnComparableTypes", Justification="We do not need comparisons since that is handled via reference equality")]
    public sealed class RepositoryItemType
    {
        private RepositoryItemType(string type)
        {
            this.Value = type;
        }

        /// <summary>
        /// Represents the type of an item
        /// </summary>
        /// <remarks>
        /// <para>When a repository item for an item type is created, this property should be set to the corresponding value. Certain
        /// lookup and determination operations depend on the valid identification of item types.</para>
        /// <para>Applications can create their own item types using different values.</para>
        /// </remarks>
        public string Value { get; private set; }

        /// <summary>
        /// Gets the value of the item type.
        /// </summary>
        /// <returns>The value of <see cref="Value"/></returns>
        public override string ToString()
        {
            return this.Value;
        }

        /// <summary>
        /// Returns the <see cref="RepositoryItemType" /> instance for the provided <see cref="LlProject" />.
        /// </summary>
        /// <param name="project">The LlProject to determine the RepositoryItemType of. Should only have one flag set.</param>
        /// <returns>The matching <see cref="RepositoryItemType" /> instance.</returns>
        public static RepositoryItemType FromLlProject(LlProject project)
        {
            switch (project & (LlProject)0xF /* only special/project types */)
            {
                case LlProject.Card:
                    return ProjectCard;
                case LlProject.Label:
                    return ProjectLabel;
                case LlProject.List:
                    return ProjectList;
                case LlProject.Index:
                    return ProjectIndex;
                case LlProject.ReverseSide:
                    return ProjectReverseSide;
                case LlProject.TableOfContents:
                    return ProjectTableOfContents;
                default:
                    throw new ArgumentException("The value " + ((int)project).ToString() + " is not a recognized project type!");
            }
        }

        /// <summary>
        /// Returns the <see cref="LlProject" /> instance for the provided item type.
        /// </summary>
        /// <param name="itemType">The itemType to determine the LlProject of.</param>
        /// <returns>The matching <see cref="LlProject" /> value.</returns>
        public static LlProject ToLlProject(string itemType)
        {
            if (itemType == ProjectList.Value)
                return LlProject.List;
            else if (itemType == ProjectCard.Value)
                return LlProject.Card;
            else if (itemType == ProjectLabel.Value)
                return LlProject.Label;
            else if (itemType == ProjectIndex.Value)
                return LlProject.Index;
            else if (itemType == ProjectReverseSide.Value)
                return LlProject.ReverseSide;
            else if (itemType == ProjectTableOfContents.Value)
                return LlProject.TableOfContents;
            else
                throw new ArgumentException("The provided item type '" + itemType + "' is not a project type.");
        }

        /// <summary>
        /// Returns the <see cref="RepositoryItemType" /> instance for the provided item type.
        /// </summary>
        /// <param name="typeValue">The item type that should result in the item returned.</param>
        /// <returns>The matching <see cref="RepositoryItemType" /> instance for the provided type.</returns>
        /// <exception cref="System.ArgumentException"><paramref name="typeValue" /> is not a valid repository item type.</exception>
        public static RepositoryItemType FromStringValue(string typeValue)
        {
            switch (typeValue)
            {
                case "resource/image":
                    return RepositoryItemType.Image;
                case "resource/pdf":
                    return RepositoryItemType.PDF;
                case "ll/project/lst":
                    return RepositoryItemType.ProjectList;
                case "ll/project/crd":
                    return RepositoryItemType.ProjectCard;
                case "ll/project/lbl":
                    return RepositoryItemType.ProjectLabel;
                case "ll/project/idx":
                    return RepositoryItemType.ProjectIndex;
                case "ll/project/gtc":
                    return RepositoryItemType.ProjectReverseSide;
                case "ll/project/toc":
                    return RepositoryItemType.ProjectTableOfContents;
                case "ll/printerconfig":
                    return RepositoryItemType.PrinterConfig;
                case "ll/sketch":
                    return RepositoryItemType.SketchImage;
                case "resource/shapefile":
                    return RepositoryItemType.Shapefile;
                case "resource/shapefile/database":
                    return RepositoryItemType.ShapefileDatabase;
                case "repos/folder":
                    return RepositoryItemType.Folder;
                default:
                    throw new ArgumentException(string.Format("'{0}' is not a valid repository item type.", typeValue));
            }
        }

        /// <summary>
        /// Checks if the provided repository item type is a project type, i.e. project fragment, label or list
        /// </summary>
        /// <param name="typeValue">The item type value to check for being a project type</param>
        /// <param name="allowSpecialProjectTypes">If true, the check also returns "true" if the value is a special project type like index, toc or reverse side.</param>
        public static bool IsProjectType(string typeValue, bool allowSpecialProjectTypes = true)
        {
            if (typeValue == null)
                throw new ArgumentNullException("typeValue");

            if (allowSpecialProjectTypes)
                return typeValue.StartsWith("ll/project");
            else
                return typeValue.StartsWith("ll/project")
                    && !typeValue.EndsWith("toc")
                    && !typeValue.EndsWith("gtc")
                    && !typeValue.EndsWith("idx");
        }

        /// <summary>
        /// Checks if the provided repository item type is a project type, i.e. project fragment, label or list
        /// </summary>
        /// <param name="typeValue">The item type value to check for being a project type</param>
        /// <param name="allowSpecialProjectTypes">If true, the check also returns "true" if the value is a special project type like index, toc or reverse side.</param>
        public static bool IsProjectType(RepositoryItemType typeValue, bool allowSpecialProjectTypes = true)
        {
            if (typeValue == null)
                throw new ArgumentNullException("typeValue");

            return IsProjectType(typeValue.Value, allowSpecialProjectTypes);
        }

        /// <summary>
        /// Checks if the provided type specifies a folder.
        /// </summary>
        public static bool IsFolder(string typeValue)
        {
            if (typeValue == null)
                throw new ArgumentNullException("typeValue");

            return typeValue == RepositoryItemType.Folder.Value;
        }
        
        /// <summary>
        /// A png or jpg image
        /// </summary>
        public static readonly RepositoryItemType Image = new RepositoryItemType("resource/image");
        /// <summary>
        /// A pdf document
        /// </summary>
        public static readonly RepositoryItemType PDF = new RepositoryItemType("resource/pdf");
        /// <summary>
        /// A project of type List
        /// </summary>
        public static readonly RepositoryItemType ProjectList = new RepositoryItemType("ll/project/lst");
        /// <summary>
        /// A project of type Card
        /// </summary>
        public static readonly RepositoryItemType ProjectCard = new RepositoryItemType("ll/project/crd");
        /// <summary>
        /// A project of type Label
        /// </summary>
        public static readonly RepositoryItemType ProjectLabel = new RepositoryItemType("ll/project/lbl");
        /// <summary>
        /// A project of type Index
        /// </summary>
        public static readonly RepositoryItemType ProjectIndex = new RepositoryItemType("ll/project/idx");
        /// <summary>
        /// A project of type ReverseSide Card
        /// </summary>
        public static readonly RepositoryItemType ProjectReverseSide = new RepositoryItemType("ll/project/gtc");
        /// <summary>
        /// A project of type Table of Contents
        /// </summary>
        public static readonly RepositoryItemType ProjectTableOfContents = new RepositoryItemType("ll/project/toc");
        /// <summary>
        /// A printer configuration object
        /// </summary>
        public static readonly RepositoryItemType PrinterConfig = new RepositoryItemType("ll/printerconfig");
        /// <summary>
        /// Sketch data document
        /// </summary>
        public static readonly RepositoryItemType SketchImage = new RepositoryItemType("ll/sketch");
        /// <summary>
        /// ESRI Shapefile
        /// </summary>
        public static readonly RepositoryItemType Shapefile = new RepositoryItemType("resource/shapefile");
        /// <summary>
        /// ESRI Shapefile DBase file (part of Shapefile set)
        /// </summary>
        public static readonly RepositoryItemType ShapefileDatabase = new RepositoryItemType("resource/shapefile/database");
        /// <summary>
        /// Folder. Represents a folder in the repository
        /// </summary>
        public static readonly RepositoryItemType Folder = new RepositoryItemType("repos/folder");
    }
      
    /// <summary>
    /// This class can be used to keep track of .NET repository interface instances
    /// and allows attaching to any <see cref="ListLabel" /> instances and automatically replace
    /// file paths with imported/stored repository urn:* references.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class AutoRepositoryImportHandler : IDisposable
    {
        /// <summary>
        /// Dispose state
        /// </summary>
        private bool disposedValue = false;

        private readonly ProjectImportContext _importContext;

        private readonly LlProjectLoadType _expectedProjectLoadType;

        private readonly string _tempDir;

        /// <summary>
        /// Indicates whether this instance is attached to the root ListLabel object
        /// </summary>
        private readonly bool _isMonitorOfRootProject;

        /// <summary>
        /// Data required for all used AutoRepositoryImportHandler instances
        /// </summary>
        private class ProjectImportContext : IDisposable
        {
            /// <summary>
            /// The ListLabel instance the repository was attached and defined to and
            /// which caused creation of projects nested inside this intance of AutoRepositoryImportHandler.
            /// </summary>
            public ListLabel RootListLabelInstance { get; private set; }
            
            /// <summary>
            /// The RepositoryImportUtil instance used. It is initialized using the ListLabel's repository,
            /// but might be replaced by a shared instance to speed up the import.
            /// </summary>
            public RepositoryImportUtil RepositoryImportUtil { get; private set; }

            /// <summary>
            /// Indicates whether RepositoryImportUtil is owned by this instance and should be disposed when this
            /// instance is disposed.
            /// </summary>
            private bool disposeImportUtil = false;

            /// <summary>
            /// Sub projects currently being processed (full path), mapped to the repository ID reserved for them.
            /// </summary>
            public readonly Dictionary<string, string> ProjectsInProgress = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

            /// <summary>
            /// The Log instance to log debug and error messages to
            /// </summary>
            public ILlLogger Log
            {
                get
                {
                    return this.RootListLabelInstance.Logger;
                }
            }

            /// <summary>
            /// Create the context.
            /// </summary>
            /// <param name="rootLL">The ListLabel instance whose repository and logger are used.</param>
            /// <param name="importUtil">An instance of <see cref="RepositoryImportUtil"/> to share among multiple instances of RepositoryImportContext or null. If null, an own instance is created and disposed automatically when this context is disposed.</param>
            public ProjectImportContext(ListLabel rootLL, RepositoryImportUtil importUtil = null)
            {
                this.RootListLabelInstance = rootLL;

                if (importUtil == null)
                {
                    disposeImportUtil = true;
                    this.RepositoryImportUtil = new RepositoryImportUtil(rootLL.FileRepository);
                }
                else
                    this.RepositoryImportUtil = importUtil;
            }

            /// <summary>
            /// Dispose state
            /// </summary>
            private bool disposedValue = false;

            /// <summary>
            /// Virtual Dispose method.
            /// </summary>
            /// <param name="disposing">TRUE if instance is currently being disposed</param>
            protected virtual void Dispose(bool disposing)
            {
                if (!disposedValue)
                {
                    if (disposing)
                    {
                        if (disposeImportUtil)
                            this.RepositoryImportUtil.Dispose();

                        this.RepositoryImportUtil = null;
                    }

                    disposedValue = true;
                }
            }

            /// <summary>
            /// Releases all resources used by this object
            /// </summary>
            public void Dispose()
            {
                Dispose(true);
            }
        }

        /// <summary>
        /// Construct a new AutoRepositoryImportHandler instance with the specified temporary directory.
        /// </summary>
        /// <param name="ll">A ListLabel instance to monitor project loading messages.</param>
        /// <param name="expectedLoadType">Project load type that is expected for loaded external projects. For most common report generation, this is DesignOrDOM.</param>
        /// <param name="projectFile">optional project file name to include into the log message if DEBUG is enabled.</param>
        /// <param name="tempDir">The directory used internally to serialize projects which will be included</param>
        public AutoRepositoryImportHandler(ListLabel ll, LlProjectLoadType expectedLoadType, string projectFile, string tempDir)
        {
            if (ll == null || ll.FileRepository == null)
                throw new ArgumentException("ListLabel.FileRepository was not specified.");

            _importContext = new ProjectImportContext(ll, null);
            _expectedProjectLoadType = expectedLoadType;
            _tempDir = tempDir;
            _isMonitorOfRootProject = true;

            AttachImportHandlerTo(ll, projectFile);
        }

        /// <summary>
        /// Initializes the import handler for files direct to repository import (sketches, PDFs, shapefiles)
        /// </summary>
        /// <param name="ll">The ListLabel instance to attach to</param>
        /// <param name="importUtil">an instance of RepositoryImportUtil</param>
        /// <param name="tempDir">Intermediate directory for storing temporary project files</param>
        internal AutoRepositoryImportHandler(ListLabel ll, RepositoryImportUtil importUtil, string tempDir)
        {
            if (ll == null || ll.FileRepository == null)
                throw new ArgumentException("ListLabel.FileRepository was not specified.");

            _importContext = new ProjectImportContext(ll, importUtil);
            _expectedProjectLoadType = (LlProjectLoadType)(-1);    // set an invalid value here, so that this instance is never called implicitly
            _tempDir = tempDir;
            _isMonitorOfRootProject = true;
        }


        /// <summary>
        /// Constructs a child import handler, that attaches to a separate list label instance.
        /// It is used to import sub reports into the same repository.
        /// </summary>
        private AutoRepositoryImportHandler(ProjectImportContext importContext, LlProjectLoadType expectedLoadType, string tempDir)
        {
            _importContext = importContext;
            _expectedProjectLoadType = expectedLoadType;
            _tempDir = tempDir;
            _isMonitorOfRootProject = false;
        }

        /// <summary>
        /// Attach this instance to the specified ListLabel object.
        /// </summary>
        /// <param name="ll">The ListLabel instance that should be monitored to detect project loads.</param>
        /// <param name="nameOfMonitoredProject">The input parameter file path to monitor (for debugging purposes)</param>
        private void AttachImportHandlerTo(ListLabel ll, string nameOfMonitoredProject)
        {
            if (disposedValue)
                throw new ObjectDisposedException("AutoRepositoryImportHandler");

            _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Started monitoring object load events of project '{0}'", nameOfMonitoredProject);

            ll.QueryFileNameReplacement += new EventHandler<QueryFileNameReplacementEventArgs>(Ll_QueryFileNameReplacement);
            ll.QueryObjectLoadAllowed += new EventHandler<QueryObjectLoadAllowedEventArgs>(Ll_QueryObjectLoadAllowed);
        }

        /// <summary>
        /// Detach this instance from the specified ListLabel object
        /// </summary>
        /// <param name="ll">The ListLabel instance that should not longer be monitored.</param>
        /// <param name="pathOfMonitoredProject">The path of the monitored project, only used for debugging.</param>
        private void DetachFromListLabel(ListLabel ll, string pathOfMonitoredProject)
        {
            if (disposedValue)
                throw new ObjectDisposedException("AutoRepositoryImportHandler");

            ll.QueryFileNameReplacement -= Ll_QueryFileNameReplacement;
            ll.QueryObjectLoadAllowed -= Ll_QueryObjectLoadAllowed;

            _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Stopped monitoring object load events of project '{0}'", pathOfMonitoredProject);
        }

        /// <summary>
        /// Handles the QueryObjectLoadAllowed event of this ListLabel instance.
        /// </summary>
        /// <param name="sender">The ListLabel object which fired the event.</param>
        /// <param name="e">Contains information about the event.</param>
        void Ll_QueryObjectLoadAllowed(object sender, QueryObjectLoadAllowedEventArgs e)
        {
            if (this.disposedValue)
                throw new ObjectDisposedException("AutoRepositoryImportHandler");

            // Rest of processing as part of this project is handled in the derived class
            if (e.LoadType != _expectedProjectLoadType)
                return;

            // Dispatch to derived class
            this.QueryObjectLoadAllowed(sender, e);
        }

        /// <summary>
        /// Is called when an object of the expected load type is about to be loaded.
        /// The default implementation does nothing.
        /// </summary>
        /// <param name="sender">Value of sender param of event.</param>
        /// <param name="e">Value of e param of event.</param>
        protected virtual void QueryObjectLoadAllowed(object sender, QueryObjectLoadAllowedEventArgs e)
        {
        }


        /// <summary>
        /// Handles the QueryFileNameReplacement event of a ListLabel object. Processes nested images, drilldown, etc..
        /// </summary>
        /// <param name="sender">The ListLabel object which fired the event.</param>
        /// <param name="e">Additional data belonging to the event.</param>
        private void Ll_QueryFileNameReplacement(object sender, QueryFileNameReplacementEventArgs e)
        {
            if (this.disposedValue)
                throw new ObjectDisposedException("AutoRepositoryImportHandler");

            // The file is only replaced if it is loaded when loading exactly this one (callee) project
            if (e.LoadType != _expectedProjectLoadType)
                return;

            var filepath = e.FilepathOrRepositoryId;

            // If user did not specify a file name to replace
            if (string.IsNullOrEmpty(filepath))
                return;

            _importContext.Log.Debug(
                LogCategory.Net,
                "[AutoRepositoryImportHandler] Trying to import external file reference ({1}): {0}",
                filepath,
                e.ItemType.ToString());


            // If the file is already imported, reuse the already stored repository item
            // If it is referenced multiple times, use the same repository item to avoid importing them
            // again and again, using multiple drive space in the repository.
            string existingRepositoryItemId;
            if (_importContext.RepositoryImportUtil.TryGetPreviouslyImportedItem(filepath, out existingRepositoryItemId))
            {
                _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] File has already been imported, reusing repository item '{0}'.", existingRepositoryItemId);
                e.FilepathOrRepositoryId = existingRepositoryItemId;
                return;
            }

            // Check, if the specified file exists. If it does not,
            // don't do anything, because maybe everything will work anyway.
            if (File.Exists(filepath) == false)
            {
                _importContext.Log.Warn(LogCategory.Net, "[AutoRepositoryImportHandler] File does not exist!");
                return;
            }


            if (e.ItemType == LlItemPathReplaceFileType.Drawing)
            {
                e.FilepathOrRepositoryId = _importContext.RepositoryImportUtil.ImportImageFile((ListLabel)sender, filepath, null, "");
            }
            else if (e.ItemType == LlItemPathReplaceFileType.Drilldown
                || e.ItemType == LlItemPathReplaceFileType.ReportSection_GTC
                || e.ItemType == LlItemPathReplaceFileType.ReportSection_Index
                || e.ItemType == LlItemPathReplaceFileType.ReportSection_TOC
                || e.ItemType == LlItemPathReplaceFileType.Template)
            {
                e.FilepathOrRepositoryId = this.ProcessProjectAndAddToRepository(filepath, sender as ListLabel);
            }
            else
            {
                _importContext.Log.Warn(LogCategory.Net, "[AutoRepositoryImportHandler] Auto-Import of external file into repository not possible, unknown file type: " + e.ItemType.ToString());
                return;
            }

            _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Replaced '{0}' with '{1}'", filepath, e.FilepathOrRepositoryId);
        }

        /// <summary>
        /// Processes a sub project and imports it into the repository.
        /// </summary>
        /// <param name="sourceFilePath">The path of the project file to import.</param>
        /// <param name="rootLL">The host ListLabel instance assigned to the repository</param>
        /// <param name="predefinedRepositoryId">When specified, sets a predefined repository ID for the resulting item which can overwrite existing items</param>
        /// <param name="folderId">Target repository folder</param>
        /// <returns>An ID referencing the corresponding repository item of the file.</returns>
        internal string ProcessProjectAndAddToRepository(string sourceFilePath, ListLabel rootLL, string predefinedRepositoryId = null, string folderId = "")
        {
            if (rootLL == null)
                throw new ArgumentNullException("rootLL");

            if (string.IsNullOrEmpty(sourceFilePath))
                throw new ArgumentException("File path must not be null/empty.", "sourceFilePath");

            sourceFilePath = Path.GetFullPath(sourceFilePath);

            // A project that is already being processed further up is referenced by its reserved ID
            string inProgressId;
            if (_importContext.ProjectsInProgress.TryGetValue(sourceFilePath, out inProgressId))
                return inProgressId;

            if (string.IsNullOrEmpty(predefinedRepositoryId))
                predefinedRepositoryId = LlCore.LlRepositoryGetNewId();

            _importContext.ProjectsInProgress[sourceFilePath] = predefinedRepositoryId;

            string tempName = Path.Combine(
                _tempDir,
                Path.GetFileName(sourceFilePath)
            );

            // Now, the main processing starts...
            _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Started processing sub project '{0}' to temporary project '{1}'.", sourceFilePath, tempName);

            // Import the file to the repository
            try
            {
                using (AutoRepositoryImportHandler h = new AutoRepositoryImportHandler(_importContext, LlProjectLoadType.DesignOrDOM, _tempDir))
                {
                    h.ProcessSubProject(sourceFilePath, tempName);
                }

                _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Importing processed sub project '{0}' to repository.", tempName);

                var descriptor = RepositoryItemType.FromLlProject(
                        _importContext.RootListLabelInstance.Core.LlUtilsGetProjectType(tempName)
                    ).Value;

                string repoId = _importContext.RepositoryImportUtil.SetItemFromFile(
                    _importContext.RootListLabelInstance,
                    tempName,
                    descriptor,
                    folderId,
                    predefinedRepositoryId,
                    null,
                    null
                );

                _importContext.Log.Debug(LogCategory.Net, "[AutoRepositoryImportHandler] Finished repository import of sub project '{0}', Repository ID is '{1}'.", sourceFilePath, repoId);

                return repoId;
            }
            finally
            {
                _importContext.ProjectsInProgress.Remove(sourceFilePath);
                File.Delete(tempName);
            }
        }

        /// <summary>
        /// Loads and saves a project file in a separate, temporary thread, so that all resources can be freed properly.
        /// </summary>
        /// <param name="sourceProjectPath">The full path to the project to load</param>
        /// <param name="targetProjectPath">The temporary filename, if there is the need to process the project first before uploading</param>
        private void ProcessSubProject(string sourceProjectPath, string targetProjectPath)
        {
            if (this.disposedValue)
                throw new ObjectDisposedException("AutoRepositoryImportHandler");

            Exception exceptionInProcessing = null;

            Thread worker = new Thread(delegate()
            {
                using (ListLabel ll = new ListLabel())
                {
                    // Clone the license of the parent, because events are not raised on a fallback DEMO license
                    ll.LicensingInfo = _importContext.RootListLabelInstance.LicensingInfo;

                    // Transfer the reference to the file repository to the new instance
                    ll.FileRepository = _importContext.RootListLabelInstance.FileRepository;

                    AttachImportHandlerTo(ll, sourceProjectPath);

                    try
                    {
                        using (evrilix.Reporting.Dom.ProjectBase project = this.GetProjectOfType(ll, sourceProjectPath))
                        {
                            project.Open(sourceProjectPath, evrilix.Reporting.Dom.LlDomFileMode.Open, evrilix.Reporting.Dom.LlDomAccessMode.ReadWrite, true);

                            if (string.IsNullOrEmpty(project.ProjectParameters[LlProjectParameter.ProjectDescription].Contents))
                                project.ProjectParameters[LlProjectParameter.ProjectDescription].Contents = Path.GetFileNameWithoutExtension(sourceProjectPath);
                            
                            project.Save(targetProjectPath);
                        }
                    }
                    catch (Exception ex)
                    {
                        _importContext.Log.Error(LogCategory.Net, "[AutoRepositoryImportHandler] Exception while processing sub project ({0}): {1}", sourceProjectPath, ex.ToString());
                        exceptionInProcessing = ex;
                    }
                    finally
                    {
                        DetachFromListLabel(ll, sourceProjectPath);
                    }
                }
            });

            worker.Start();
            worker.Join();

            // rethrow exceptions in the current thread
            if (exceptionInProcessing != null)
                throw new Exception("Exception while processing subproject. See InnerException for details", exceptionInProcessing);
        }

        private evrilix.Reporting.Dom.ProjectBase GetProjectOfType(ListLabel ll, string filePath)
        {
            LlProject projectType = ll.Core.LlUtilsGetProjectType(filePath);

            switch (projectType)
            {
                case LlProject.List:
                    return new evrilix.Reporting.Dom.ProjectList(ll);
                case LlProject.Label:
                    return new evrilix.Reporting.Dom.ProjectLabel(ll);
                case LlProject.Card:
                    return new evrilix.Reporting.Dom.ProjectCard(ll);
                case LlProject.Index:
                    return new evrilix.Reporting.Dom.ProjectIndex(ll);
                case LlProject.ReverseSide:
                    return new evrilix.Reporting.Dom.ProjectReverseSide(ll);
                case LlProject.TableOfContents:
                    return new evrilix.Reporting.Dom.ProjectTableOfContents(ll);
                default:
                    throw new NotImplementedException("Tried to create DOM project for unknown project type: " + projectType.ToString());
            }
        }


        /// <summary>
        /// Virtual Dispose method.
        /// </summary>
        /// <param name="disposing">TRUE if instance is currently being disposed</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing && _isMonitorOfRootProject)
                {
                    _importContext.Dispose();

                    DetachFromListLabel(_importContext.RootListLabelInstance, "[root]");
                }

                disposedValue = true;
            }
        }
                
        /// <summary>
        /// Releases all resources used by this object
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
