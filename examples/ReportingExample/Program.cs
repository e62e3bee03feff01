/*
 * Puts three trips into an in-memory DataSet, binds it to ListLabel, designs a list project with a
 * title and a three-column table through the object model, saves that project and exports it as
 * text, then prints the start of the export. Every step runs inside one try, so the exit code is 0
 * only when all of them succeed and 1 after any exception.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using evrilix.Reporting.Dom;

namespace ReportingExample
{
    /// <summary>
    /// Binds a DataSet through ListLabel, builds a small list project through the object model, exports it as text
    /// and prints the export's first lines. Usage: ReportingExample.exe [folder] (default: the temp folder).
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string dir = args.Length > 0 ? args[0] : Path.GetTempPath();
            // Both files go into the chosen folder, which is the temp path when no argument is
            // given, so repeated runs reuse the same two file names.
            string project = Path.Combine(dir, "fahrten.lst");
            string export = Path.Combine(dir, "fahrten.txt");

            var ds = new DataSet();
            // This table name has to match the DataMember set below and the "Fahrt." prefix given
            // to each table field.
            var t = ds.Tables.Add("Fahrt");
            t.Columns.Add("Kennzeichen", typeof(string));
            t.Columns.Add("Ziel", typeof(string));
            t.Columns.Add("km", typeof(int));
            t.Rows.Add("B-XY 123", "Hamburg", 289);
            t.Rows.Add("M-AB 45", "Augsburg", 71);
            t.Rows.Add("K-CD 678", "Bonn", 28);

            try
            {
                using (var ll = new ListLabel { DataSource = new AdoDataProvider(ds), DataMember = "Fahrt" })
                {
                    using (var p = new ProjectList(ll))
                    {
                        p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                        new Paragraph(new ObjectText(p.Objects) { Name = "Titel" }.Paragraphs) { Contents = "\"Fahrten\"" };
                        var table = new SubItemTable(new ObjectReportContainer(p.Objects).SubItems);
                        var line = new TableLineData(table.Lines.Data);
                        foreach (var column in new[] { "Kennzeichen", "Ziel", "km" })
                        {
                            new TableFieldText(line.Fields) { Contents = "Fahrt." + column };
                        }
                        // The project is saved before Export because Export is handed the
                        // project's file path, not the open object.
                        p.Save(project);
                    }
                    ll.Export(new ExportConfiguration(LlExportTarget.Text, export, project) { ProjectType = LlProject.List });
                }
                Console.WriteLine("Export " + export + ":");
                // At most five lines are printed, and ReadLines stops reading the file once Take
                // has them.
                foreach (var line in File.ReadLines(export).Take(5)) Console.WriteLine("  " + line);
                return 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("Fehler: " + ex.Message);
                return 1;
            }
        }
    }
}
