/*
 * Builds list projects through the project object model, saves them to one temporary .lst file and
 * reopens it. The checks cover objects, table lines, layers, variables, report parameters, chart
 * engines and drill-down parameters. Each test opens a ProjectList in Create mode, adds objects to
 * its collections and saves. It then opens a second ProjectList on the same ListLabel in Open
 * mode. The order of p.Objects follows the order of creation, which the index-based casts rely on.
 * A second class checks that opening a missing file throws, and a small extension derives the
 * short kind names compared in the assertions.
 */
using System;
using System.CodeDom;
using System.IO;
using System.Linq;
using evrilix.Reporting;
using evrilix.Reporting.Dom;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>Builds a list project through the object model, saves it, opens it again (engine stand-in).</summary>
    public class DomTests : IDisposable
    {
        /// <summary>
        /// There is one file path per test instance. Dispose removes it, and File.Delete does not
        /// throw when a test never created the file.
        /// </summary>
        private readonly string file = Path.Combine(Path.GetTempPath(), "dom_" + Guid.NewGuid().ToString("N") + ".lst");

        public void Dispose() { File.Delete(file); }

        [Fact]
        public void ListProject_ObjectsTableLayersVariables_SurviveSaveAndOpen()
        {
            using (var ll = new ListLabel())
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    // Each object model element is added to the collection passed to its
                    // constructor, so no separate Add call is needed.
                    var text = new ObjectText(p.Objects) { Name = "Titel" };
                    text.Position.Left = "10000";
                    // Contents are expressions: the quoted text is a literal, unlike the unquoted
                    // field references in the table below. Font properties are strings too, so
                    // Bold takes "True" rather than a bool.
                    new Paragraph(text.Paragraphs) { Contents = "\"Fahrtenbuch\"" }.Font.Bold = "True";
                    new ObjectRectangle(p.Objects) { Rounding = "20" };
                    new ObjectLine(p.Objects) { Name = "Linie" };
                    new ObjectBarcode(p.Objects) { BarColor = "LL.Color.Blue" };
                    // No property is set on this chart, so the DataMode read back later comes only
                    // from the chart type given here.
                    new ObjectChart(LlChartType.Bar2DClustered, p.Objects);
                    // The report container holds the table as a sub-item. Header and footer lines
                    // are added with AddNew, while the data line is built by passing the Data
                    // collection to its constructor.
                    var table = new SubItemTable(new ObjectReportContainer(p.Objects).SubItems);
                    new TableFieldText(table.Lines.Header.AddNew().Fields) { Contents = "\"Kennzeichen\"" };
                    new TableFieldText(new TableLineData(table.Lines.Data).Fields) { Contents = "Fahrt.Kennzeichen" };
                    new TableFieldText(table.Lines.Footer.AddNew().Fields) { Contents = "Count(Fahrt.Kennzeichen)" };
                    new Layer(p.Layers) { Name = "Rueckseite" };
                    new UserVariable(p.UserVariables) { Name = "@Summe", Contents = "0" };
                    new SumVariable(p.SumVariables) { Name = "@Km", Contents = "Fahrt.km" };
                    new ReportParameter(p.ReportParameters) { Identifier = "Fahrer", Prompt = "Fahrer?" };
                    p.Save(file);
                }

                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Open, LlDomAccessMode.ReadWrite);
                    // ObjectTypeName strips the "Object" prefix, so ObjectText reads "Text". The
                    // expected order is the order of creation.
                    Assert.Equal(new[] { "Text", "Rectangle", "Line", "Barcode", "Chart", "ReportContainer" }, p.Objects.Select(o => o.ObjectTypeName()).ToArray());
                    Assert.Equal("LL.Color.Blue", ((ObjectBarcode)p.Objects[3]).BarColor);
                    // The saved DataMode string is compared with what the chart got on creation.
                    Assert.Equal("2", ((ObjectChart)p.Objects[4]).Definition.ChartEngine.DataMode);
                    var text = (ObjectText)p.Objects[0];
                    Assert.Equal("10000", text.Position.Left);
                    Assert.Equal("True", text.Paragraphs[0].Font.Bold);
                    Assert.Equal("20", ((ObjectRectangle)p.Objects[1]).Rounding);
                    var table = (SubItemTable)((ObjectReportContainer)p.Objects[5]).SubItems[0];
                    Assert.Equal("Fahrt.Kennzeichen", ((TableFieldText)table.Lines.Data[0].Fields[0]).Contents);
                    Assert.Equal("Count(Fahrt.Kennzeichen)", ((TableFieldText)table.Lines.Footer[0].Fields[0]).Contents);
                    Assert.Equal("Rueckseite", p.Layers[0].Name);
                    Assert.Equal("@Summe", p.UserVariables[0].Name);
                    Assert.Equal("Fahrt.km", p.SumVariables[0].Contents);
                    Assert.Equal("Fahrer?", p.ReportParameters[0].Prompt);

                    // GenerateCode appends CodeDom statements that rebuild the objects under the
                    // given variable path. Only their count is checked here.
                    var method = new CodeMemberMethod();
                    p.Objects.GenerateCode(method, "proj.Objects");
                    Assert.True(method.Statements.Count > 4);
                }
            }
        }

        [Fact]
        public void InputObjects_AreSavedAsInputsOfTheirKind()
        {
            using (var ll = new ListLabel())
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    new ObjectInputEdit(p.Objects);
                    new ObjectInputCheckbox(p.Objects);
                    new ObjectInputCombobox(p.Objects);
                    p.Save(file);
                }

                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    // Each input object comes back as its own input type after reopening.
                    Assert.Equal(new[] { "InputEdit", "InputCheckbox", "InputCombobox" }, p.Objects.Select(o => o.ObjectTypeName()).ToArray());
                }
            }
        }

        [Fact]
        public void Charts_RscriptChartGeneratesCode_DonutSwitchedToPieIsSavedAsPie()
        {
            using (var ll = new ListLabel())
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    new ObjectChart(LlChartType.Rscript, p.Objects);
                    // Building the Pie2D engine on the donut chart's engine switches that chart to
                    // a pie. The reopened project and the generated code both show this.
                    new PropertyChartEnginePie2D(new ObjectChart(LlChartType.Donut2D, p.Objects).Definition.ChartEngine);
                    p.Save(file);
                }

                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    Assert.IsType<PropertyChartEnginePie2D>(((ObjectChart)p.Objects[1]).Definition.ChartEngine);

                    var method = new CodeMemberMethod();
                    p.Objects.GenerateCode(method, "proj.Objects");
                    var code = new StringWriter();
                    // Each statement is rendered to C# text so that the assertions can search it
                    // for the chart type names.
                    foreach (CodeStatement statement in method.Statements)
                        new Microsoft.CSharp.CSharpCodeProvider().GenerateCodeFromStatement(statement, code, null);
                    Assert.Contains("LlChartType.Rscript", code.ToString());
                    Assert.Contains("LlChartType.Pie2D", code.ToString());
                }
            }
        }

        [Fact]
        public void DrillDownReportParameters_TheRemovedOneIsGone()
        {
            using (var ll = new ListLabel())
            {
                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    var table = new SubItemTable(new ObjectReportContainer(p.Objects).SubItems);
                    var field = new TableFieldText(new TableLineData(table.Lines.Data).Fields) { Contents = "Fahrt.Nr" };
                    // Adds a drill-down link to a parameterized subreport and takes its parameter
                    // list for editing.
                    var parameters = field.DrillDownLinks.AddNewDrillDownLinkForParameterizedSubreport().ReportParameterList;
                    var fahrer = parameters.AddNew("Fahrer", "Fahrt.Fahrer", ReportParameterValueType.String);
                    parameters.AddNew("Datum", "Fahrt.Datum", ReportParameterValueType.Date);
                    // Removing the first parameter leaves only Datum, which the reopened link must
                    // hold.
                    parameters.Remove(fahrer);
                    p.Save(file);
                }

                using (var p = new ProjectList(ll))
                {
                    p.Open(file, LlDomFileMode.Open, LlDomAccessMode.ReadOnly);
                    var table = (SubItemTable)((ObjectReportContainer)p.Objects[0]).SubItems[0];
                    var link = (DrillDownLinkForParameterizedSubreport)((TableFieldText)table.Lines.Data[0].Fields[0]).DrillDownLinks[0];
                    // Single throws if the removed parameter survived, so this checks the count as
                    // well as the value.
                    Assert.Equal("Fahrt.Datum", link.ReportParameterList.Single().Value);
                }
            }
        }

        [Fact]
        public void ReportParameterChoices_ReplacedAndClearedInTheProject()
        {
            using (var ll = new ListLabel())
            using (var p = new ProjectList(ll))
            {
                // Nothing is saved here. Both checks read the parameter back through
                // p.ReportParameters, which shows that edits made through fahrer reach the
                // project.
                p.Open(file, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                var fahrer = new ReportParameter(p.ReportParameters) { Identifier = "Fahrer" };
                fahrer.Source.ManualItems.Add("\"Meier\"");
                fahrer.Source.ManualItems.Add("\"Schulz\"");
                // Assigning by index replaces "Meier" in place, and "Schulz" stays second.
                fahrer.Source.ManualItems[0] = "\"Weber\"";
                Assert.Equal(new[] { "\"Weber\"", "\"Schulz\"" }, p.ReportParameters[0].Source.ManualItems);
                fahrer.Source.ManualItems.Clear();
                Assert.Empty(p.ReportParameters[0].Source.ManualItems);
            }
        }
    }

    public class DomErrorTests
    {
        [Fact]
        public void Open_MissingProject_Throws()
        {
            using (var ll = new ListLabel())
            using (var p = new ProjectList(ll))
            {
                // The GUID in the name makes sure the file is absent, so Open in Open mode must
                // fail.
                Assert.ThrowsAny<ListLabelException>(() => p.Open(Path.Combine(Path.GetTempPath(), "fehlt_" + Guid.NewGuid().ToString("N") + ".lst"), LlDomFileMode.Open, LlDomAccessMode.ReadOnly));
            }
        }
    }

    internal static class DomTestExtensions
    {
        /// <summary>
        /// Substring drops as many leading characters as "Object" has, so ObjectInputEdit gives
        /// "InputEdit".
        /// </summary>
        public static string ObjectTypeName(this ObjectBase o) => o.GetType().Name.Substring("Object".Length);
    }
}
