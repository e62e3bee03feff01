/*
 * Exercises per-job options, the expression engine, printer files, mail jobs and RTF objects
 * through ListLabel's Core and the static LlCore functions. Most tests open their own ListLabel in
 * a using block, so it is disposed even when an assertion fails. Each test checks a working call
 * and a failing one that must throw. The mail test runs a small SMTP responder on a loopback
 * TcpListener in a background task, and reads what it captured only after that task has ended. A
 * second class prints a 45-row table to a preview file and inspects it through the LlStgsys
 * storage functions.
 */
using System;
using evrilix.Reporting;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>LlCore's options and expressions as a caller uses them (engine stand-in).</summary>
    public class LlCoreGroupsTests
    {
        /// <summary>
        /// Two jobs run side by side: an option set on one must not show up on the other, and a
        /// Core kept past Dispose must refuse further calls.
        /// </summary>
        [Fact]
        public void Options_AreKeptPerJob()
        {
            using (var ll = new ListLabel())
            using (var other = new ListLabel())
            {
                // AddVarsToFields is set to 1 on ll only, and the check on other below still
                // expects the default 0.
                ll.Core.LlSetOption(LlOption.AddVarsToFields, 1);
                ll.Core.LlSetOptionString(LlOptionString.List_PrinterSettingsFileExtension, "lsp");
                Assert.Equal(1, (int)ll.Core.LlGetOption(LlOption.AddVarsToFields));
                Assert.Equal("lsp", ll.Core.LlGetOptionString(LlOptionString.List_PrinterSettingsFileExtension));
                Assert.Equal(0, (int)other.Core.LlGetOption(LlOption.AddVarsToFields));
                string path = new string('p', LlCore.DefaultBufferSize + 5);   // longer than the first buffer: asked again with the size
                ll.Core.LlSetOptionString(LlOptionString.List_PrinterSettingsFileExtension, path);
                // The full string must come back, so no characters may be cut off at the first
                // buffer's length.
                Assert.Equal(path, ll.Core.LlGetOptionString(LlOptionString.List_PrinterSettingsFileExtension));
                // The Core reference is taken before Dispose, so it still points at the closed
                // job, and any later call through it must throw ListLabelException.
                var closed = other.Core;
                other.Dispose();
                Assert.ThrowsAny<ListLabelException>(() => closed.LlSetOptionString(LlOptionString.List_PrinterSettingsFileExtension, "lsp"));
            }
        }

        [Fact]
        public void Expressions_EvaluateFieldsAndVariables()
        {
            using (var ll = new ListLabel())
            {
                ll.Fields.Add("Fahrt.km", 120);
                ll.Variables.Add("Fahrer", "Meier");
                // With Fahrt.km = 120 this is (120 - 20) * 2 + 1 = 201, which comes back as text
                // while the type query reports Double.
                IntPtr sum = ll.Core.LlExprParse("(Fahrt.km - 20) * 2 + 1", true);
                Assert.Equal("201", ll.Core.LlExprEvaluate(sum));
                Assert.Equal(LlExprType.Double, ll.Core.LlExprType(sum));
                ll.Core.LlExprFree(sum);
                IntPtr text = ll.Core.LlExprParse("\"Fahrer: \" + Fahrer", false);
                Assert.Equal("Fahrer: Meier", ll.Core.LlExprEvaluate(text));
                // The expression reads the variable Fahrer, so it is not constant even though it
                // also holds a string literal.
                Assert.False(ll.Core.LlExprIsConstant(text));
                // Only identifiers are reported, so the literal 2 and the operator leave a single
                // name.
                Assert.Equal(new[] { "Fahrt.km" }, ll.Core.LlExprGetUsedVars("Fahrt.km * 2", true));

                // Fahrt.Ziel was never defined, so parsing returns IntPtr.Zero instead of
                // throwing, and the reason is read afterwards from LlExprError.
                Assert.Equal(IntPtr.Zero, ll.Core.LlExprParse("Fahrt.Ziel", true));
                Assert.Contains("Fahrt.Ziel", ll.Core.LlExprError());
            }
        }

        [Fact]
        public void PrinterFile_KeepsPrinterPerPageRange()
        {
            // The GUID in the name keeps repeated runs from sharing a printer file, which sits
            // beside the project with the lsp extension.
            string project = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "drucker_" + Guid.NewGuid().ToString("N") + ".lst");
            string printerFile = System.IO.Path.ChangeExtension(project, "lsp");
            using (var ll = new ListLabel())
            {
                // No printer file exists yet, so reading one must throw.
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlGetPrinterFromPrinterFile(LlProject.List, project, LlPrinterIndex.AllPages));
                // The overload without a page index sets the printer for all pages, and the next
                // call then overrides only the first page.
                ll.Core.LlSetPrinterInPrinterFile(LlProject.List, project, "Buero");
                ll.Core.LlSetPrinterInPrinterFile(LlProject.List, project, LlPrinterIndex.FirstPage, "Briefpapier");
                Assert.Equal("Briefpapier", ll.Core.LlGetPrinterFromPrinterFile(LlProject.List, project, LlPrinterIndex.FirstPage).dmDeviceName);
                // OtherPages still reports the printer set for all pages, so setting FirstPage
                // left the rest unchanged.
                Assert.Equal("Buero", ll.Core.LlGetPrinterFromPrinterFile(LlProject.List, project, LlPrinterIndex.OtherPages).dmDeviceName);
            }
            System.IO.File.Delete(printerFile);
        }

        [Fact]
        public void MailJob_SendsFileBySmtp()
        {
            // Port 0 lets the system pick a free port, which is read back from LocalEndpoint when
            // the server port is configured.
            var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            listener.Start();
            var received = new System.Text.StringBuilder();
            // The responder takes one connection and greets with 220. It answers 250 to ordinary
            // commands, 354 on DATA, and 221 on QUIT, after which it stops.
            var server = System.Threading.Tasks.Task.Run(() =>
            {
                using (var client = listener.AcceptTcpClient())
                using (var stream = client.GetStream())
                using (var reader = new System.IO.StreamReader(stream))
                using (var writer = new System.IO.StreamWriter(stream) { AutoFlush = true, NewLine = "\r\n" })
                {
                    writer.WriteLine("220 stand-in");
                    bool data = false;
                    // The loop also ends when ReadLine returns null, that is, when the client
                    // closes the connection without QUIT.
                    for (string line; (line = reader.ReadLine()) != null;)
                    {
                        // In data mode every line is recorded until a line holding only a dot,
                        // which ends the message and gets 250.
                        if (data) { if (line == ".") { data = false; writer.WriteLine("250 OK"); } else received.AppendLine(line); continue; }
                        if (line.StartsWith("DATA")) { data = true; writer.WriteLine("354 go"); }
                        else if (line.StartsWith("QUIT")) { writer.WriteLine("221 bye"); break; }
                        else writer.WriteLine("250 OK");
                    }
                }
            });
            string file = System.IO.Path.GetTempFileName();
            System.IO.File.WriteAllText(file, "Fahrt.Kennzeichen=B-XY 1");
            IntPtr mail = LlCore.LsMailJobOpen(0);
            // Sending before any server, sender or recipient is set must fail with a parameter
            // exception.
            Assert.Throws<LL_Parameter_Exception>(() => LlCore.LsMailSendFile(mail, IntPtr.Zero));
            LlCore.LsMailSetOptionString(mail, "SMTP.ServerAddress", "127.0.0.1");
            LlCore.LsMailSetOptionString(mail, "SMTP.ServerPort", ((System.Net.IPEndPoint)listener.LocalEndpoint).Port.ToString());
            LlCore.LsMailSetOptionString(mail, "From", "bericht@example.org");
            LlCore.LsMailSetOptionString(mail, "To", "dispo@example.org");
            LlCore.LsMailSetOptionString(mail, "Subject", "Fahrtenbericht");
            // The attachment is the temp file written above, and its file name is searched for
            // later in the captured data.
            LlCore.LsMailSetOptionString(mail, "AttachmentList", file);
            Assert.Equal("Fahrtenbericht", LlCore.LsMailGetOptionString(mail, "Subject"));
            LlCore.LsMailSendFile(mail, IntPtr.Zero);
            LlCore.LsMailJobClose(mail);
            // Up to ten seconds are allowed for the session to end. Only after this wait is
            // received read, so the background task has finished writing to it.
            Assert.True(server.Wait(10000));
            listener.Stop();
            System.IO.File.Delete(file);
            // The subject header and the attachment name must both appear among the lines captured
            // between DATA and the closing dot.
            Assert.Contains("Subject: Fahrtenbericht", received.ToString());
            Assert.Contains(System.IO.Path.GetFileName(file), received.ToString());
        }

        [Fact]
        public void RtfObject_KeepsTextAndGivesPlainText()
        {
            using (var ll = new ListLabel())
            {
                IntPtr rtf = ll.Core.LlRTFCreateObject();
                ll.Core.LlRTFSetText(rtf, @"{\rtf1\ansi {\b Fahrt} 12\par}");
                // Plain mode drops control words and groups, so the bold Fahrt and the following
                // 12 come back as Fahrt 12.
                Assert.Equal("Fahrt 12", ll.Core.LlRTFGetText(rtf, LlRTFTextMode.Plain, LlRTFContentMode.AllText));
                // Mode 0 returns the stored RTF exactly as it was set.
                Assert.Equal(@"{\rtf1\ansi {\b Fahrt} 12\par}", ll.Core.LlRTFGetText(rtf, 0));
                ll.Core.LlRTFDeleteObject(rtf);
                // After LlRTFDeleteObject the handle is gone, and using it must throw
                // ListLabelException.
                Assert.ThrowsAny<ListLabelException>(() => ll.Core.LlRTFSetText(rtf, "x"));
            }
        }
    }
}

namespace Reporting.Tests
{
    using System.Data;
    using System.IO;
    using evrilix.Reporting.DataProviders;
    using evrilix.Reporting.Dom;

    /// <summary>Preview files: print to preview, open the storage, read pages, convert, delete.</summary>
    public class PreviewStorageTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own GUID-named
        /// directory, which Dispose removes recursively.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "stg_" + Guid.NewGuid().ToString("N"));

        public PreviewStorageTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        [Fact]
        public void PreviewPrint_StorageHoldsPagesAndConverts()
        {
            // Forty-five rows of one int column make the preview run to two pages.
            var t = new DataTable("Fahrt");
            t.Columns.Add("Nr", typeof(int));
            for (int i = 1; i <= 45; i++) t.Rows.Add(i);
            string project = Path.Combine(dir, "liste.lst"), preview = Path.Combine(dir, "liste.ll"), text = Path.Combine(dir, "liste.txt");
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(t) })
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    // The paragraph's contents are the expression Fahrt.Nr, so each printed row
                    // shows its Nr.
                    new Paragraph(new ObjectText(p.Objects).Paragraphs) { Contents = "Fahrt.Nr" };
                    p.Save(project);
                }
                // The temp path is set before printing so that liste.ll lands in dir, where the
                // storage is opened and later deleted.
                ll.Core.LlPreviewSetTempPath(dir);
                ll.Print(LlProject.List, project, LlPrintMode.Preview);

                IntPtr stg = LlCore.LlStgsysStorageOpen(preview, dir, true, false);
                Assert.NotEqual(IntPtr.Zero, stg);
                Assert.Equal(1, LlCore.LlStgsysGetJobCount(stg));
                Assert.Equal("liste", LlCore.LlStgsysGetJobOptionStringEx(stg, "ProjectName"));
                // Two pages, with Nr 41 to 45 on the last, means the first page holds rows 1 to
                // 40.
                Assert.Equal(2, LlCore.LlStgsysGetPageCount(stg));
                // Each line of page text is the table name, a tab, then field=value, and lines are
                // joined by \n.
                Assert.Equal("Fahrt\tFahrt.Nr=41\nFahrt\tFahrt.Nr=42\nFahrt\tFahrt.Nr=43\nFahrt\tFahrt.Nr=44\nFahrt\tFahrt.Nr=45", LlCore.LlStgsysGetPageOptionString(stg, 2, LlStgsysOption.PageText));
                // The storage holds a single job, so selecting job 2 must throw.
                Assert.ThrowsAny<ListLabelException>(() => LlCore.LlStgsysSetJob(stg, 2));
                LlCore.LlStgsysConvert(stg, text, "TXT");
                LlCore.LlStgsysStorageClose(stg);
                // The TXT conversion writes one line per printed row, which gives 45 lines for 45
                // rows.
                Assert.Equal(45, File.ReadAllLines(text).Length);

                ll.Core.LlPreviewDeleteFiles(project, dir);
                Assert.False(File.Exists(preview));
            }
        }
    }
}
