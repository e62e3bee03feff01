/*
 * Exercises designer objects registered on a ListLabel. A project holds an extension object by
 * name, and printing raises that designer object's draw event inside the rectangle stored in the
 * project. Design sessions, the designer control and printing drive the create, edit and draw
 * events in turn, sharing the project file named by AutoProjectFile. Each test works in its own
 * temporary folder, made in the constructor and removed with its contents in Dispose.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using evrilix.Reporting.Dom;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>Designer objects and the designer session against the engine stand-in.</summary>
    public class DesignerTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per test instance keeps repeated or parallel runs from sharing files.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "des_" + Guid.NewGuid().ToString("N"));

        public DesignerTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        [Fact]
        public void DesignerObject_IsDrawnWhereTheProjectHoldsIt()
        {
            var t = new DataTable("Fahrt");
            t.Columns.Add("Nr", typeof(int));
            t.Rows.Add(1);
            string project = Path.Combine(dir, "stempel.lst");
            var drawn = Rectangle.Empty;
            var stempel = new DesignerObject { ObjectName = "Stempel", Description = "Firmenstempel" };
            // The handler records the clip rectangle so that the assertion can compare it with the
            // stored position.
            stempel.DrawDesignerObject += (s, e) => { drawn = e.ClipRectangle; e.Graphics.FillRectangle(Brushes.Blue, e.ClipRectangle); };
            using (var ll = new ListLabel { DataSource = new AdoDataProvider(t) })
            {
                ll.DesignerObjects.Add(stempel);
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    // The extension object is matched to the registered designer object by the
                    // name "Stempel". Its position strings are in project units.
                    var pos = new ExtensionObject("Stempel", p.Objects).Position;
                    pos.Left = "10000"; pos.Top = "20000"; pos.Width = "30000"; pos.Height = "10000";
                    // An extension object with no registered designer object is saved as well. The
                    // final assertion shows that printing still draws Stempel at its place.
                    new ExtensionObject("Unbekannt", p.Objects);
                    p.Save(project);
                }
                ll.Print(LlProject.List, project);
            }
            // Project units map to hundredths: Left 10000 becomes 100, Top 20000 becomes 200,
            // Width 30000 becomes 300 and Height 10000 becomes 100.
            Assert.Equal(new Rectangle(100, 200, 300, 100), drawn);
        }

        [Fact]
        public void Design_CreatesAndEditsDesignerObjects_PrintDrawsTheEditedOne()
        {
            var t = new DataTable("Fahrt");
            t.Columns.Add("Nr", typeof(int));
            t.Rows.Add(1);
            string project = Path.Combine(dir, "objekte.lst"), log = "";
            var stempel = new DesignerObject { ObjectName = "Stempel" };
            // Setting Created to true keeps the new object in the project. The Text set here is
            // what the later edit event sees.
            stempel.CreateDesignerObject += (s, e) => { log += "C"; ((DesignerObject)s).ObjectProperties["Text"] = "Eingang"; e.Created = true; };
            stempel.EditDesignerObject += (s, e) => { log += "E" + ((DesignerObject)s).ObjectProperties["Text"]; ((DesignerObject)s).ObjectProperties["Text"] = "Erledigt"; e.HasChanged = true; };
            stempel.DrawDesignerObject += (s, e) => log += "D" + ((DesignerObject)s).ObjectProperties["Text"];
            var abgelehnt = new DesignerObject { ObjectName = "Abgelehnt" };
            // Refusing creation leaves nothing in the project, so each later session offers
            // Abgelehnt again.
            abgelehnt.CreateDesignerObject += (s, e) => { log += "A"; e.Created = false; };
            using (var ll = new ListLabel { AutoProjectFile = project, DataSource = new AdoDataProvider(t) })
            {
                ll.DesignerObjects.Add(stempel);
                ll.DesignerObjects.Add(abgelehnt);
                ll.Design();   // inserts Stempel
                using (var control = new DesignerControl { ParentComponent = ll }) control.CreateControl();   // edits Stempel
                // Marking Stempel read-only makes the next design session skip its edit event.
                ll.DesignerWorkspace.ReadOnlyObjects.Add("Stempel");
                ll.Design();   // read-only: not edited
                ll.Print(LlProject.List, project);
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    // Only Stempel was saved; the refused Abgelehnt never reached the project.
                    Assert.Single(p.Objects);
                }
            }
            // Trace: the first Design gives C then A. The control edits Stempel (EEingang) and
            // offers Abgelehnt (A). The read-only Design offers only Abgelehnt (A). Print draws
            // the edited text (DErledigt).
            Assert.Equal("CAEEingangAADErledigt", log);
        }

        [Fact]
        public void Design_SavesTheProject_AndNeedsAFile()
        {
            string project = Path.Combine(dir, "neu.lst");
            using (var ll = new ListLabel { AutoProjectFile = project })
            {
                ll.DesignerWorkspace.ProhibitedFunctions.Add("Now");
                ll.Design();
                using (var p = new ProjectList(ll))
                {
                    p.Open(project, LlDomFileMode.Open, LlDomAccessMode.ReadWrite);
                    // A design session with no designer objects still saves an empty project to
                    // AutoProjectFile.
                    Assert.Empty(p.Objects);
                }
                ll.AutoProjectFile = null;
                // With no project file, Design throws.
                Assert.ThrowsAny<ListLabelException>(() => ll.Design());
            }
        }
    }
}
