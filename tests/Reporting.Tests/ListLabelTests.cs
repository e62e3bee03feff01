using System;
using System.Data;
using System.IO;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using evrilix.Reporting.Dom;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>ListLabel with a data source: automatic field definition, print and export (engine stand-in).</summary>
    public class ListLabelTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ll_" + Guid.NewGuid().ToString("N"));

        public ListLabelTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        private static DataSet Fahrten()
        {
            var ds = new DataSet();
            var t = ds.Tables.Add("Fahrt");
            t.Columns.Add("Kennzeichen", typeof(string));
            t.Columns.Add("km", typeof(int));
            t.Columns.Add("Ziel", typeof(string));
            t.Rows.Add("B-XY 1", 120, "Kiel");
            t.Rows.Add("HH-Z 22", 75, "Ulm");
            return ds;
        }

        private string Project(ListLabel ll)
        {
            string file = Path.Combine(dir, "fahrten.lst");
            using (var p = new ProjectList(ll))
            {
                p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                var line = new TableLineData(new SubItemTable(new ObjectReportContainer(p.Objects).SubItems).Lines.Data);
                new TableFieldText(line.Fields) { Contents = "Fahrt.Kennzeichen" };
                new TableFieldText(line.Fields) { Contents = "Str$(Fahrt.km)" };
                p.Save(file);
            }
            return file;
        }

        [Fact]
        public void Export_DataSet_WritesOneRecordPerRow()
        {
            string export = Path.Combine(dir, "fahrten.txt");
            int defined = 0;
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(Fahrten()), DataMember = "Fahrt" })
            {
                ll.AutoDefineField += (s, e) => { defined++; if (e.Name == "Fahrt.km") e.Value = (int)e.Value * 1000; };
                ll.Export(new ExportConfiguration(LlExportTarget.Text, export, Project(ll)) { ProjectType = LlProject.List });
            }
            Assert.Equal(6, defined);   // every column is offered; the project prints Kennzeichen and km only
            Assert.Equal(new[] { "Fahrt.Kennzeichen=B-XY 1\tFahrt.km=120000", "Fahrt.Kennzeichen=HH-Z 22\tFahrt.km=75000" }, File.ReadAllLines(export));
        }

        [Fact]
        public void PreviewControl_AsksForDrilldownJobs_PreviewWindowDeniesThem()
        {
            string project = Path.Combine(dir, "fahrten.lst"), details = Path.Combine(dir, "halte.lst");
            var jobs = new System.Collections.Generic.List<string>();
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(Fahrten()), DataMember = "Fahrt" })
            using (var control = new System.Windows.Forms.Control())
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    var field = new TableFieldText(new TableLineData(new SubItemTable(new ObjectReportContainer(p.Objects).SubItems).Lines.Data).Fields) { Contents = "Fahrt.Ziel" };
                    new DrillDownLink(field.DrillDownLinks) { RelationId = "Fahrt2Halt", ParentKeyField = "Fahrt.Kennzeichen", ChildKeyField = "Halt.Kennzeichen", ProjectFileName = details };
                    p.Save(project);
                }
                ll.Core.DrilldownJob += (s, e) => jobs.Add((LlDrilldownJob)e.JobInfo.Function + " " + e.JobInfo.RelationName + "=" + e.JobInfo.KeyValue + " " + Path.GetFileName(e.JobInfo.PreviewFileName));
                ll.Core.LlPreviewSetTempPath(dir);
                ll.Core.LlAssociatePreviewControl(control.Handle, 1);
                ll.Print(LlProject.List, project, LlPrintMode.Preview);
                ll.Core.LlPreviewDisplay(project, dir, IntPtr.Zero);
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlPreviewDisplay(details, dir, IntPtr.Zero));   // never printed
            }
            Assert.Equal(new[] { "Start Fahrt2Halt=B-XY 1 halte.ll", "Finalize Fahrt2Halt=B-XY 1 halte.ll" }, jobs);
        }

        [Fact]
        public void Print_UnknownDataMember_Throws()
        {
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(Fahrten()), DataMember = "Tour" })
            {
                Assert.Throws<LL_InvalidDataMemberException>(() => ll.Print(LlProject.List, Project(ll)));
                Assert.False(ll.Core.IsPrinting);
            }
        }

        [Fact]
        public void Fields_AddValueTypes_DefineContentsAndTypes()
        {
            using (var ll = new ListLabel())
            {
                ll.Fields.Add("A.Zahl", 42);
                ll.Fields.Add("A.Preis", 1.5m);
                ll.Fields.Add("A.Aktiv", true);
                ll.Fields.Add("A.Datum", new DateTime(2000, 1, 1));
                ll.Variables.Add("V.Fahrer", "Meier");
                ll.Variables.Add("V.Dauer", new TimeSpan(1, 12, 0, 0));
                ll.Core.ChartFields.Add("C.Umsatz", 99.5);
                Assert.Equal("42", ll.Core.LlGetFieldContents("A.Zahl"));
                Assert.Equal("1.5", ll.Core.LlGetFieldContents("A.Preis"));
                Assert.Equal(LlFieldType.Boolean, ll.Core.LlGetFieldType("A.Aktiv"));
                Assert.Equal("2451544.5", ll.Core.LlGetFieldContents("A.Datum"));
                Assert.Equal("Meier", ll.Core.LlGetVariableContents("V.Fahrer"));
                Assert.Equal("1.5", ll.Core.LlGetVariableContents("V.Dauer"));
                Assert.Equal("99.5", ll.Core.LlGetChartFieldContents("C.Umsatz"));
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlGetFieldContents("A.Fehlt"));
            }
        }
    }
}
