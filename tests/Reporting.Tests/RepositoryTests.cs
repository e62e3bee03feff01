/*
 * Runs the repository helpers against MemoryRepository, a dictionary-backed IRepository defined
 * here. RepositoryImportUtil writes items and contents into it, and RepositoryItemDescriptor
 * parses the stored descriptor strings. RepositoryValidator checks the repository and
 * RepositoryHelper deletes from it. The dependency tests set FileRepository on ListLabel and
 * import projects that reference files or other projects. They then write the stored bytes back to
 * disk and reopen them to check that item IDs replaced the paths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using evrilix.Reporting;
using evrilix.Reporting.Dom;
using evrilix.Reporting.Repository;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>Repository import, descriptors, validation and deletion against an in-memory IRepository (engine stand-in).</summary>
    public class RepositoryTests : IDisposable
    {
        /// <summary>
        /// Items and Contents are both keyed by InternalID, and an item saved with a null stream
        /// has no contents entry.
        /// </summary>
        private sealed class MemoryRepository : IRepository
        {
            public readonly Dictionary<string, RepositoryItem> Items = new Dictionary<string, RepositoryItem>();
            public readonly Dictionary<string, byte[]> Contents = new Dictionary<string, byte[]>();
            public bool ContainsItem(string id) => Items.ContainsKey(id);
            /// <summary>
            /// An unknown id throws KeyNotFoundException from the dictionary indexer.
            /// </summary>
            public void LoadItem(string id, Stream destinationStream, CancellationToken cancelToken) => destinationStream.Write(Contents[id], 0, Contents[id].Length);
            /// <summary>
            /// A copied list is returned, so callers can delete items while iterating over it.
            /// </summary>
            public IEnumerable<RepositoryItem> GetAllItems() => Items.Values.ToList();
            public RepositoryItem GetItem(string id) => Items[id];
            public void DeleteItem(string id) { Items.Remove(id); Contents.Remove(id); }
            public void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream sourceStream)
            {
                Items[item.InternalID] = item;
                // A null stream updates the item but keeps any earlier contents.
                if (sourceStream != null) { var m = new MemoryStream(); sourceStream.CopyTo(m); Contents[item.InternalID] = m.ToArray(); }
            }
            /// <summary>
            /// Locking always succeeds and unlocking does nothing.
            /// </summary>
            public bool LockItem(string id) => true;
            public void UnlockItem(string id) { }
        }

        private readonly string dir = Path.Combine(Path.GetTempPath(), "repo_" + Guid.NewGuid().ToString("N"));

        public RepositoryTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        [Fact]
        public void Import_Describe_Validate_DeleteWithDependencies()
        {
            var repo = new MemoryRepository();
            string project = Path.Combine(dir, "Fahrten.lst"), printer = Path.Combine(dir, "Fahrten.lsp");
            File.WriteAllText(printer, "Drucker");
            using (var ll = new ListLabel())
            using (var util = new RepositoryImportUtil(repo))
            {
                using (var p = new ProjectList(ll)) { p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite); p.Save(project); }
                string projectId = util.ImportProjectFile(ll, project, printerConfigFile: printer);
                string emptyId = util.CreateNewProject(LlProject.Label, "Etikett");
                string folderId = util.CreateFolder(ll, "", "Berichte");

                // Three calls give four items, so one of them stores two.
                Assert.Equal(4, repo.Items.Count);
                // The descriptor is stored as a string on the item and parsed back, and its UI
                // name is the file name without extension.
                var desc = RepositoryItemDescriptor.LoadFromDescriptorString(repo.Items[projectId].Descriptor);
                Assert.Equal(RepositoryItemType.ProjectList.Value, desc.Type);
                Assert.Equal("Fahrten", desc.GetUIName(0));
                Assert.Equal(File.ReadAllBytes(project), repo.Contents[projectId]);
                Assert.Equal("Etikett", RepositoryItemDescriptor.LoadFromDescriptorString(repo.Items[emptyId].Descriptor).GetUIName(0));
                Assert.Equal("Berichte", RepositoryItemDescriptor.LoadFromDescriptorString(repo.Items[folderId].Descriptor).GetUIName(0));

                new RepositoryValidator(repo).ValidateRepository();
                // Naming a folder as the item to open in the designer makes validation throw.
                Assert.Throws<ListLabelException>(() => new RepositoryValidator(repo) { ItemToOpenInDesigner = folderId }.ValidateRepository());

                new RepositoryHelper(repo).DeleteItemWithDependencies(projectId);
                // After the deletion only the empty project and the folder remain. Both sides are
                // sorted, so dictionary order does not matter.
                Assert.Equal(new[] { emptyId, folderId }.OrderBy(x => x), repo.Items.Keys.OrderBy(x => x));
            }
        }

        [Fact]
        public void ImportFileByExtension_TakesUpperCaseExtensions()
        {
            var repo = new MemoryRepository();
            // Upper-case extensions must still map to the Image and PDF item types.
            string logo = Path.Combine(dir, "Logo.PNG"), agb = Path.Combine(dir, "AGB.PDF");
            File.WriteAllBytes(logo, new byte[] { 0x89, 0x50, 0x4E, 0x47 });
            File.WriteAllText(agb, "%PDF-1.4");
            using (var ll = new ListLabel())
            using (var util = new RepositoryImportUtil(repo))
            {
                string logoId = util.ImportFileByExtension(ll, logo), agbId = util.ImportFileByExtension(ll, agb);

                Assert.Equal(RepositoryItemType.Image.Value, repo.Items[logoId].Type);
                Assert.Equal(File.ReadAllBytes(logo), repo.Contents[logoId]);
                Assert.Equal(RepositoryItemType.PDF.Value, repo.Items[agbId].Type);
                Assert.Equal(File.ReadAllBytes(agb), repo.Contents[agbId]);
            }
        }

        [Fact]
        public void ImportWithDependencies_ReplacesFileReferencesByRepositoryItems()
        {
            var repo = new MemoryRepository();
            string project = Path.Combine(dir, "Anhang.lst"), pdf = Path.Combine(dir, "agb.pdf"), details = Path.Combine(dir, "Details.lst");
            File.WriteAllText(pdf, "%PDF-1.4");
            // FileRepository ties the job to the same repository that the import writes to.
            using (var ll = new ListLabel { FileRepository = repo })
            using (var util = new RepositoryImportUtil(repo))
            {
                using (var p = new ProjectList(ll))
                {
                    // The drilldown target is created and saved first, and the same ProjectList
                    // then creates the main project.
                    p.Open(details, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    new ObjectText(p.Objects) { Name = "Halte" };
                    p.Save(details);
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    new ObjectPdf(p.Objects).Definition.Source.FileInfo.FileName = pdf;
                    // The text field sits in a table's data line inside a report container, and
                    // the drilldown link is attached to that field.
                    var field = new TableFieldText(new TableLineData(new SubItemTable(new ObjectReportContainer(p.Objects).SubItems).Lines.Data).Fields);
                    new DrillDownLink(field.DrillDownLinks) { ProjectFileName = details, RelationId = "Fahrt2Halt" };
                    p.Save(project);
                }
                string projectId = util.ImportProjectFileWithDependencies(ll, project);

                // Single requires exactly one item of type Image, whose contents must match the
                // PDF file.
                string pdfId = repo.Items.Values.Single(i => i.Type == RepositoryItemType.Image.Value).InternalID;
                Assert.Equal(File.ReadAllBytes(pdf), repo.Contents[pdfId]);
                string stored = Path.Combine(dir, "gespeichert.lst");
                File.WriteAllBytes(stored, repo.Contents[projectId]);
                using (var p = new ProjectList(ll))
                {
                    p.Open(stored, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    // The PDF object's file name now holds the item ID instead of the path.
                    Assert.Equal(pdfId, ((ObjectPdf)p.Objects[0]).Definition.Source.FileInfo.FileName);
                    var table = (SubItemTable)((ObjectReportContainer)p.Objects[1]).SubItems[0];
                    var link = (DrillDownLink)((TableFieldText)table.Lines.Data[0].Fields[0]).DrillDownLinks[0];
                    Assert.Equal("Fahrt2Halt", link.RelationId);
                    // The link's ProjectFileName is an item ID, so it serves as the key into
                    // Contents.
                    File.WriteAllBytes(stored, repo.Contents[link.ProjectFileName]);   // the drilldown project, imported as an item
                    p.Open(stored, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    Assert.Equal("Halte", p.Objects[0].Name);
                }
            }
        }

        /// <summary>
        /// A project whose drilldown points back at itself must be imported once and must refer to
        /// its own item.
        /// </summary>
        [Fact]
        public void ImportWithDependencies_DrilldownToTheProjectItself_ReferencesItsOwnItem()
        {
            var repo = new MemoryRepository();
            string project = Path.Combine(dir, "Touren.lst");
            using (var ll = new ListLabel { FileRepository = repo })
            using (var util = new RepositoryImportUtil(repo))
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    var field = new TableFieldText(new TableLineData(new SubItemTable(new ObjectReportContainer(p.Objects).SubItems).Lines.Data).Fields);
                    new DrillDownLink(field.DrillDownLinks) { ProjectFileName = project, RelationId = "Tour2Folgetour" };
                    p.Save(project);
                }
                // The import runs on a task with a 30-second wait, so a self-reference that never
                // completes fails the test instead of blocking it.
                var import = Task.Run(() => util.ImportProjectFileWithDependencies(ll, project));
                Assert.True(import.Wait(30000));
                string projectId = import.Result;

                // Exactly one item exists, so the self-reference did not store a second copy.
                Assert.Equal(new[] { projectId }, repo.Items.Keys);
                string stored = Path.Combine(dir, "gespeichert.lst");
                File.WriteAllBytes(stored, repo.Contents[projectId]);
                using (var p = new ProjectList(ll))
                {
                    p.Open(stored, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    var table = (SubItemTable)((ObjectReportContainer)p.Objects[0]).SubItems[0];
                    // The stored link's ProjectFileName is the project's own item ID.
                    Assert.Equal(projectId, ((DrillDownLink)((TableFieldText)table.Lines.Data[0].Fields[0]).DrillDownLinks[0]).ProjectFileName);
                }
            }
        }
    }
}
