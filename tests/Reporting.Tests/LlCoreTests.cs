/*
 * Runs a full cycle through ListLabel. A project is created and saved through the object model,
 * then reopened to check the stored object name. A field is then defined and printed into a text
 * export. A second test checks that starting a print on a missing project throws and leaves the
 * job not printing. Each test instance gets a GUID directory for its files, which Dispose removes.
 */
using System;
using System.IO;
using evrilix.Reporting;
using evrilix.Reporting.Dom;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>Drives LlCore and the object model against the engine stand-in (stubs/ReportingEngine).</summary>
    public class LlCoreTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "reporting_" + Guid.NewGuid().ToString("N"));

        public LlCoreTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        [Fact]
        public void FieldDomPropertyAndPrint_ReachTheEngine()
        {
            string project = Path.Combine(dir, "fahrten.lst");
            string export = Path.Combine(dir, "fahrten.txt");
            using (var ll = new ListLabel())
            {
                // DOM: a text object with a name, saved and read back
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    new ObjectText(p.Objects).Name = "Kopf";
                    p.Save(project);
                }
                using (var p = new ProjectList(ll))
                {
                    // Reopening in Open mode reads the file saved above, so the name check tests
                    // what was written to disk.
                    p.Open(project, LlDomFileMode.Open, LlDomAccessMode.ReadWrite);
                    Assert.Equal("Kopf", p.Objects[0].Name);
                }

                // a field, printed into a text export
                ll.Core.LlDefineFieldStart();
                ll.Core.LlDefineField("Fahrt.Kennzeichen", "B-XY 123");
                // The export file is set before LlPrintStart, and the field printed by
                // LlPrintFields lands in it as one name=value line.
                ll.Core.LlXSetParameter(LlExtensionType.Export, "TXT", "Export.File", export);
                ll.Core.LlPrintStart(LlProject.List, project, LlPrintMode.Export);
                ll.Core.LlPrintFields();
                ll.Core.LlPrintEnd(0);
            }
            Assert.Equal("Fahrt.Kennzeichen=B-XY 123", File.ReadAllText(export).Trim());
        }

        [Fact]
        public void PrintStart_MissingProject_ThrowsListLabelException()
        {
            using (var ll = new ListLabel())
            {
                var ex = Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlPrintStart(LlProject.List, Path.Combine(dir, "fehlt.lst"), LlPrintMode.Export));
                Assert.Contains("LL_ERR_CFGNOTFOUND", ex.Message);
                // A failed start leaves IsPrinting false.
                Assert.False(ll.Core.IsPrinting);
            }
        }
    }
}
