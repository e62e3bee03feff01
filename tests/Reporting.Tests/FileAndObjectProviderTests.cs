/*
 * Feeds the same small driver-and-tour data through the XML, JSON, object-list and ASP.NET
 * data-source providers. Each must yield a Fahrer table, a child table and a relation between
 * them. The shared AssertFahrerUndTouren helper checks this, using the Column and Val helpers
 * imported from DataProviderTests. The XML and JSON providers also accept a file name carrying a
 * "{{Datei=…}}" parameter, whose new value makes them read another file. Other tests cover XML
 * filtering on text with an apostrophe, schema-typed decimals, sorting and parent lookup on object
 * rows, and the XLS provider. Files live in a per-instance temporary folder removed on Dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Web.UI.WebControls;
using System.Xml;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using Xunit;
using static Reporting.Tests.DataProviderTests;

namespace Reporting.Tests
{
    /// <summary>XML, JSON, object and spreadsheet providers, the ASP.NET data-source wrappers and parameter binding.</summary>
    public class FileAndObjectProviderTests : IDisposable
    {
        /// <summary>
        /// Anna has two tours and Bert one, so the first Fahrer row has two child rows. The XML
        /// repeats Tour elements while the JSON holds a Touren array, which is why the child table
        /// names differ.
        /// </summary>
        internal const string FahrtenXml = "<Fahrten><Fahrer><Id>1</Id><Name>Anna</Name><Tour><Ziel>Hamburg</Ziel></Tour><Tour><Ziel>Bremen</Ziel></Tour></Fahrer>" +
            "<Fahrer><Id>2</Id><Name>Bert</Name><Tour><Ziel>Kiel</Ziel></Tour></Fahrer></Fahrten>";
        internal const string FahrtenJson = "{\"Fahrer\":[{\"Id\":1,\"Name\":\"Anna\",\"Touren\":[{\"Ziel\":\"Hamburg\"},{\"Ziel\":\"Bremen\"}]},{\"Id\":2,\"Name\":\"Bert\",\"Touren\":[{\"Ziel\":\"Kiel\"}]}]}";
        private readonly string dir = Path.Combine(Path.GetTempPath(), "provider_" + Guid.NewGuid().ToString("N"));

        public FileAndObjectProviderTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        /// <summary>Names of the first table's rows and the child rows of the first row over the relation parent→child.</summary>
        internal static void AssertFahrerUndTouren(IDataProvider p, string fahrer, string touren, string ziel = "Ziel")
        {
            // Both names must appear, in source order.
            Assert.Equal(new object[] { "Anna", "Bert" }, Column(p.GetTable(fahrer), "Name").Select(v => v.ToString()));
            // Single also proves there is exactly one relation from the parent table to the child
            // table under these names.
            ITableRelation rel = p.Relations.Single(r => r.ParentTableName == fahrer && r.ChildTableName == touren);
            // These are the children of the first row only, Anna's, so Bert's Kiel must not
            // appear.
            ITable children = p.GetTable(fahrer).Rows.First().GetChildTable(rel);
            Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(children, ziel).Select(v => v.ToString()));
        }

        [Fact]
        public void Xml_FromFileAndNavigable()
        {
            string file = Path.Combine(dir, "fahrten.xml");
            File.WriteAllText(file, FahrtenXml);
            AssertFahrerUndTouren(new XmlDataProvider(file), "Fahrer", "Tour");
            var doc = new XmlDocument();
            doc.LoadXml(FahrtenXml);
            IDataProvider p = new XmlDataProvider(doc);
            AssertFahrerUndTouren(p, "Fahrer", "Tour");
            // An unknown table name gives null rather than an exception.
            Assert.Null(p.GetTable("Fehlt"));
        }

        [Fact]
        public void Xml_FileNameAsParameter_NewValueReadsTheOtherFile()
        {
            File.WriteAllText(Path.Combine(dir, "a.xml"), FahrtenXml);
            File.WriteAllText(Path.Combine(dir, "b.xml"), "<Fahrten><Fahrer><Id>3</Id><Name>Carla</Name></Fahrer></Fahrten>");
            // The doubled braces in the path mark a parameter named Datei whose default is a.xml,
            // so the first read uses a.xml.
            var xml = new XmlDataProvider(Path.Combine(dir, "{{Datei=a.xml}}"));
            AssertFahrerUndTouren(xml, "Fahrer", "Tour");
            ((ISupportsParameters)xml).ParameterBinder.UpdateParameterValues(new Dictionary<string, object> { { "Datei", "b.xml" } });
            // Once Datei is set to b.xml, the next GetTable reads that file, which holds one
            // Fahrer, Carla.
            Assert.Equal(new object[] { "Carla" }, Column(((IDataProvider)xml).GetTable("Fahrer"), "Name").Select(v => v.ToString()));
        }

        [Fact]
        public void Xml_FilterOnTextWithApostrophe()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<Fahrten><Fahrer><Name>Anna</Name></Fahrer><Fahrer><Name>O'Neil</Name></Fahrer></Fahrten>");
            ITable fahrer = ((IDataProvider)new XmlDataProvider(doc)).GetTable("Fahrer");
            var filter = (IAdvancedFiltering)fahrer;
            object name = "";
            object field = filter.TranslateFilterSyntax(LlExpressionPart.Field, ref name, 1, new object[] { "Fahrer.Name" });
            object text = filter.TranslateFilterSyntax(LlExpressionPart.Text, ref name, 1, new object[] { "O'Neil" });
            // The equality combines the translated field and text parts. The apostrophe in O'Neil
            // must survive the quoting of the text so that only that row passes.
            filter.ApplyAdvancedFilter(filter.TranslateFilterSyntax(LlExpressionPart.RelationEqual, ref name, 2, new[] { field, text }).ToString(), null);
            Assert.Equal(new object[] { "O'Neil" }, Column(fahrer, "Name").Select(v => v.ToString()));
        }

        [Fact]
        public void Xml_SchemaTypedDecimalWithCents()
        {
            var doc = new XmlDocument();
            doc.Schemas.Add(null, XmlReader.Create(new StringReader("<xs:schema xmlns:xs=\"http://www.w3.org/2001/XMLSchema\"><xs:element name=\"Touren\"><xs:complexType><xs:sequence>" +
                "<xs:element name=\"Tour\" maxOccurs=\"unbounded\"><xs:complexType><xs:sequence><xs:element name=\"Preis\" type=\"xs:decimal\"/></xs:sequence></xs:complexType></xs:element>" +
                "</xs:sequence></xs:complexType></xs:element></xs:schema>")));
            doc.LoadXml("<Touren><Tour><Preis>12.50</Preis></Tour><Tour><Preis>7</Preis></Tour></Touren>");
            // Validation types the Preis values by the schema, so the provider returns decimals
            // rather than text.
            doc.Validate(null);
            // Decimal equality ignores scale, so the value read from "12.50" equals 12.5m.
            Assert.Equal(new object[] { 12.5m, 7m }, Column(((IDataProvider)new XmlDataProvider(doc)).GetTable("Tour"), "Preis"));
        }

        [Fact]
        public void Json_FromStringReaderAndFile_FileNameAsParameter()
        {
            AssertFahrerUndTouren(new JsonDataProvider(FahrtenJson), "Fahrer", "Touren");
            AssertFahrerUndTouren(new JsonDataProvider(new StringReader(FahrtenJson)), "Fahrer", "Touren");
            File.WriteAllText(Path.Combine(dir, "a.json"), FahrtenJson);
            File.WriteAllText(Path.Combine(dir, "b.json"), "{\"Fahrer\":[{\"Id\":3,\"Name\":\"Carla\"}]}");
            var json = new JsonDataProvider(Path.Combine(dir, "{{Datei=a.json}}"), new JsonDataProviderOptions());
            AssertFahrerUndTouren(json, "Fahrer", "Touren");

            // parameters: the file name is a datasource parameter, a new value reads the other file
            IParameterBinder binder = ((ISupportsParameters)json).ParameterBinder;
            // The file name yields exactly one parameter, and its default is taken from inside the
            // braces.
            DatasourceParameter parameter = binder.GetParameters().Single();
            Assert.Equal("Datei", parameter.Name);
            Assert.Equal("a.json", parameter.DefaultValue);
            binder.UpdateParameterValues(new Dictionary<string, object> { { "Datei", "b.json" } });
            Assert.Equal(new object[] { "Carla" }, Column(json.GetTable("Fahrer"), "Name").Select(v => v.ToString()));
            // A JSON array at the top level has no named tables and is rejected with a structure
            // exception.
            Assert.Throws<LL_BadDatabaseStructure_Exception>(() => new JsonDataProvider("[]").Tables);
        }

        public class Tour { public string Ziel { get; set; } }
        public class Fahrzeug { public string Kennzeichen { get; set; } }
        public class Fahrer
        {
            public int Id { get; set; }
            public string Name { get; set; }
            public Fahrzeug Fahrzeug { get; set; }
            /// <summary>
            /// The list is created here so that the collection initializers in Alle can add tours
            /// to it.
            /// </summary>
            public List<Tour> Touren { get; set; } = new List<Tour>();
            public static List<Fahrer> Alle() => new List<Fahrer>
            {
                new Fahrer { Id = 1, Name = "Anna", Fahrzeug = new Fahrzeug { Kennzeichen = "HH-A 1" }, Touren = { new Tour { Ziel = "Hamburg" }, new Tour { Ziel = "Bremen" } } },
                new Fahrer { Id = 2, Name = "Bert", Touren = { new Tour { Ziel = "Kiel" } } },
            };
        }

        [Fact]
        public void Objects_ListWithChildCollection_AndDataSourceWrappers()
        {
            IDataProvider p = new ObjectDataProvider(Fahrer.Alle());
            AssertFahrerUndTouren(p, "Fahrer", "Touren");
            // The nested Fahrzeug object is flattened into a dotted column. Bert has no Fahrzeug,
            // so his value is null.
            Assert.Equal(new object[] { "HH-A 1", null }, Column(p.GetTable("Fahrer"), "Fahrzeug.Kennzeichen"));
            // The child table holds the tours of all drivers together: Anna's two and Bert's one.
            Assert.Equal(3, p.GetTable("Touren").Count);
            ITable sorted = p.GetTable("Fahrer");
            // Sorting by Name descending puts Bert before Anna.
            sorted.ApplySort("Name DESC");
            Assert.Equal("Bert", Val(sorted.Rows.First(), "Name"));
            ITableRow kiel = p.GetTable("Touren").Rows.Last();
            // The single relation shows that the nested Fahrzeug produced no relation of its own.
            // Kiel, the last tour, leads back to Bert.
            Assert.Equal("Bert", Val(kiel.GetParentRow(p.Relations.Single()), "Name"));

            // ASP.NET data sources reach the providers through the internal wrappers
            var objects = new ObjectDataSource(typeof(Fahrer).AssemblyQualifiedName, nameof(Fahrer.Alle));
            // The object data source gets the type's assembly-qualified name and Alle as the
            // method to call.
            AssertFahrerUndTouren(Wrap("ObjectDataSourceDataProvider", objects), "Fahrer", "Touren");
            var xml = new XmlDataSource { Data = FahrtenXml, EnableCaching = false };
            AssertFahrerUndTouren(Wrap("XmlDataSourceDataProvider", xml), "Fahrer", "Tour");
        }

        private static IDataProvider Wrap(string wrapper, object dataSource)
        {
            // The wrappers are not public, so each is found by its full name in the provider
            // assembly and built through a non-public constructor that takes the data source.
            Type type = typeof(IDataProvider).Assembly.GetType("evrilix.Reporting.DataProviders." + wrapper);
            return (IDataProvider)Activator.CreateInstance(type, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { dataSource }, null);
        }

        [Fact]
        public void Xls_WithoutTheNativeReader_ReportsItselfUnavailable()
        {
            // No file is written for this test. The exception's message must name XLS.
            var e = Assert.Throws<FileNotFoundException>(() => new XlsDataProvider(Path.Combine(dir, "touren.xls"), true));
            Assert.Contains("XLS", e.Message);
        }
    }
}
