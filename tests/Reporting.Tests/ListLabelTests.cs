/*
 * Runs ListLabel against ADO.NET DataSets. The tests build list projects through the object model,
 * then print, export to text or preview them while the data provider defines fields automatically.
 * The relational test watches AutoDefineField and AutoDefineNewLine to see which tables are walked
 * and how many values are offered, and compares the text export line by line. Other tests cover
 * drill-down jobs raised by a preview print, failure on an unknown DataMember, and how values
 * added to Fields, Variables and ChartFields are stored as contents and types. Each test uses a
 * temporary folder made in the constructor and removed in Dispose.
 */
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

        /// <summary>
        /// There are two Fahrt rows. The first, B-XY 1, is the one the drill-down jobs report.
        /// </summary>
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

        /// <summary>
        /// Saves a list project that prints Kennzeichen and km, with the number wrapped in Str$,
        /// and returns its path.
        /// </summary>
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

        private static DataSet Depots()
        {
            var ds = new DataSet();
            var depot = ds.Tables.Add("Depot");
            depot.Columns.Add("Nr", typeof(int));
            depot.Columns.Add("Ort", typeof(string));
            depot.Rows.Add(7, "Würzburg");
            depot.Rows.Add(9, "Passau");
            var fahrzeug = ds.Tables.Add("Fahrzeug");
            fahrzeug.Columns.Add("Kennzeichen", typeof(string));
            fahrzeug.Columns.Add("DepotNr", typeof(int));
            fahrzeug.Rows.Add("WÜ-A 1", 7);
            fahrzeug.Rows.Add("PA-B 2", 9);
            fahrzeug.Rows.Add("WÜ-C 3", 7);
            // Depot 7 has WÜ-A 1 and WÜ-C 3, and depot 9 has PA-B 2. The relation serves both the
            // nested table and the parent-field lookup.
            ds.Relations.Add("Depot2Fahrzeug", depot.Columns["Nr"], fahrzeug.Columns["DepotNr"]);
            return ds;
        }

        /// <summary>A list project with one table (TableId, else the DataMember table) printing the fields; returns the table.</summary>
        private static SubItemTable Table(CollectionSubItemCoreBase subItems, string tableId, params string[] fields)
        {
            // An empty TableId leaves the table bound to the ListLabel's DataMember.
            var table = new SubItemTable(subItems) { TableId = tableId };
            var line = new TableLineData(table.Lines.Data);
            foreach (string field in fields) new TableFieldText(line.Fields) { Contents = field };
            return table;
        }

        [Fact]
        public void Export_RelationalDataSource_PrintsChildRowsUnderTheirParentAndParentFields()
        {
            string depots = Path.Combine(dir, "depots.lst"), fahrzeuge = Path.Combine(dir, "fahrzeuge.lst");
            string depotsExport = Path.Combine(dir, "depots.txt"), fahrzeugeExport = Path.Combine(dir, "fahrzeuge.txt");
            var tables = new System.Collections.Generic.List<string>();
            int defined = 0;
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(Depots()), DataMember = "Depot" })
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(depots, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    var depot = Table(new ObjectReportContainer(p.Objects).SubItems, "Depot", "Depot.Nr", "Depot.Ort");
                    // The Fahrzeug table nested in the Depot table prints the vehicles of each
                    // depot row.
                    Table(depot.SubItems, "Fahrzeug", "Fahrzeug.Kennzeichen");
                    p.Save(depots);
                }
                // Each value offered is counted. Depot.Nr is multiplied by ten before printing, so
                // 7 prints as 70.
                ll.AutoDefineField += (s, e) => { defined++; if (e.Name == "Depot.Nr") e.Value = (int)e.Value * 10; };
                // Records the table being printed at each new line. Nested rows report the path
                // Depot.Fahrzeug.
                ll.AutoDefineNewLine += (s, e) => tables.Add(ll.Core.LlPrintDbGetCurrentTable(true));
                ll.Export(new ExportConfiguration(LlExportTarget.Text, depotsExport, depots) { ProjectType = LlProject.List });
                Assert.Equal(new[] { "Depot", "Depot.Fahrzeug", "Depot.Fahrzeug", "Depot", "Depot.Fahrzeug" }, tables);
                // Trace: two Depot rows with two columns each give 4, and three Fahrzeug rows with
                // two columns each give 6, 10 in all.
                Assert.Equal(10, defined);   // every column of each row is offered; the project prints three of them

                // Switching DataMember makes Fahrzeug the root table, so the empty TableId below
                // binds to it.
                ll.DataMember = "Fahrzeug";
                using (var p = new ProjectList(ll))
                {
                    p.Open(fahrzeuge, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    // Depot.Ort is a parent field, reached over the relation from each vehicle to
                    // its depot.
                    Table(new ObjectReportContainer(p.Objects).SubItems, "", "Fahrzeug.Kennzeichen", "Depot.Ort");
                    p.Save(fahrzeuge);
                }
                ll.Export(new ExportConfiguration(LlExportTarget.Text, fahrzeugeExport, fahrzeuge) { ProjectType = LlProject.List });
            }
            // Each export line starts with the table name, followed by tab-separated name=value
            // pairs. Vehicles follow their own depot.
            Assert.Equal(new[]
            {
                "Depot\tDepot.Nr=70\tDepot.Ort=Würzburg", "Fahrzeug\tFahrzeug.Kennzeichen=WÜ-A 1", "Fahrzeug\tFahrzeug.Kennzeichen=WÜ-C 3",
                "Depot\tDepot.Nr=90\tDepot.Ort=Passau", "Fahrzeug\tFahrzeug.Kennzeichen=PA-B 2",
            }, File.ReadAllLines(depotsExport));
            // Vehicles keep their table order, each with its own depot's Ort.
            Assert.Equal(new[]
            {
                "Fahrzeug\tFahrzeug.Kennzeichen=WÜ-A 1\tDepot.Ort=Würzburg", "Fahrzeug\tFahrzeug.Kennzeichen=PA-B 2\tDepot.Ort=Passau",
                "Fahrzeug\tFahrzeug.Kennzeichen=WÜ-C 3\tDepot.Ort=Würzburg",
            }, File.ReadAllLines(fahrzeugeExport));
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
                    // A drill-down from the Ziel field to halte.lst, linked by Kennzeichen, is
                    // what the preview print raises jobs for.
                    new DrillDownLink(field.DrillDownLinks) { RelationId = "Fahrt2Halt", ParentKeyField = "Fahrt.Kennzeichen", ChildKeyField = "Halt.Kennzeichen", ProjectFileName = details };
                    p.Save(project);
                }
                // Formats each job as its function, then relation=key value, then the preview file
                // name.
                ll.Core.DrilldownJob += (s, e) => jobs.Add((LlDrilldownJob)e.JobInfo.Function + " " + e.JobInfo.RelationName + "=" + e.JobInfo.KeyValue + " " + Path.GetFileName(e.JobInfo.PreviewFileName));
                ll.Core.LlPreviewSetTempPath(dir);
                // Associates the preview with the control before the preview print.
                ll.Core.LlAssociatePreviewControl(control.Handle, 1);
                ll.Print(LlProject.List, project, LlPrintMode.Preview);
                ll.Core.LlPreviewDisplay(project, dir, IntPtr.Zero);
                // The details project was only linked and never printed, so there is no preview of
                // it to display.
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlPreviewDisplay(details, dir, IntPtr.Zero));   // never printed
            }
            // There is one Start and one Finalize for the first row, B-XY 1, with the preview file
            // named halte.ll. The display call adds no jobs.
            Assert.Equal(new[] { "Start Fahrt2Halt=B-XY 1 halte.ll", "Finalize Fahrt2Halt=B-XY 1 halte.ll" }, jobs);
        }

        [Fact]
        public void Print_UnknownDataMember_Throws()
        {
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(Fahrten()), DataMember = "Tour" })
            {
                // Tour is not a table of the DataSet. Project(ll) runs inside the lambda, so the
                // project is saved before Print fails.
                Assert.Throws<LL_InvalidDataMemberException>(() => ll.Print(LlProject.List, Project(ll)));
                // The failed print leaves no print job open.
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
                // The decimal 1.5m is stored with a dot as the decimal separator.
                Assert.Equal("1.5", ll.Core.LlGetFieldContents("A.Preis"));
                Assert.Equal(LlFieldType.Boolean, ll.Core.LlGetFieldType("A.Aktiv"));
                // The date is stored as a number string, not as formatted date text.
                Assert.Equal("2451544.5", ll.Core.LlGetFieldContents("A.Datum"));
                Assert.Equal("Meier", ll.Core.LlGetVariableContents("V.Fahrer"));
                // The TimeSpan of one day and twelve hours is stored in days, giving 1.5.
                Assert.Equal("1.5", ll.Core.LlGetVariableContents("V.Dauer"));
                Assert.Equal("99.5", ll.Core.LlGetChartFieldContents("C.Umsatz"));
                // Reading a field that was never added throws rather than returning empty text.
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlGetFieldContents("A.Fehlt"));
            }
        }
    }
}
