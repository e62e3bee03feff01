/*
 * Checks each network-backed data provider against a local server object that speaks its protocol
 * on loopback. The providers covered are JSON over HTTP, CouchDB views, Google Sheets and BigQuery
 * with OAuth tokens, OData, SharePoint lists and GraphQL. Each test fills the server's in-memory
 * data and builds the provider on the server's base URL or port. It then reads tables, columns and
 * child tables through IDataProvider. Helpers such as Column, AssertFahrerUndTouren and
 * FahrtenJson come in through the using static imports. Failure cases cover wrong credentials,
 * unknown tables or views and a missing schema file, each asserting the exception type that
 * reaches the caller.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using StandIns;
using Xunit;
using static Reporting.Tests.DataProviderTests;
using static Reporting.Tests.FileAndObjectProviderTests;

namespace Reporting.Tests
{
    /// <summary>The providers that read network services, each against its stand-in in stubs/ on 127.0.0.1.</summary>
    public class NetworkProviderTests
    {
        [Fact]
        public void Json_FromUrl()
        {
            using (var web = new JsonWebServer())
            {
                // The document is served under a relative path and checked with the same
                // assertions used for file-based JSON.
                web.Documents["daten/fahrten.json"] = FahrtenJson;
                AssertFahrerUndTouren(new JsonDataProvider(web.BaseUrl + "daten/fahrten.json", new JsonDataProviderOptions()), "Fahrer", "Touren");
                // A missing document fails only when Tables is read. Any wrapper exception is
                // accepted as long as the innermost exception is a WebException.
                Exception e = Assert.ThrowsAny<Exception>(() => ((IDataProvider)new JsonDataProvider(web.BaseUrl + "fehlt.json", new JsonDataProviderOptions())).Tables);
                Assert.IsType<WebException>(e.GetBaseException());
            }
        }

        [Fact]
        public void CouchDb_ViewWithNestedRows()
        {
            // The server demands this credential, so the provider below must send the same user
            // and password.
            using (var couch = new CouchDbServer("fuhrpark") { RequiredCredential = new NetworkCredential("leser", "geheim") })
            {
                couch.Documents.Add(new Dictionary<string, object> { { "_id", "f1" }, { "Name", "Anna" }, { "Touren", new[] { new Dictionary<string, object> { { "Ziel", "Hamburg" } }, new Dictionary<string, object> { { "Ziel", "Bremen" } } } } });
                couch.Documents.Add(new Dictionary<string, object> { { "_id", "f2" }, { "Name", "Bert" }, { "Touren", new[] { new Dictionary<string, object> { { "Ziel", "Kiel" } } } } });
                // The view nachName in design document fahrer emits the name as key and, as value,
                // a nested object holding Name and the Touren array.
                couch.Views["fahrer"] = new Dictionary<string, Func<Dictionary<string, object>, IEnumerable<KeyValuePair<object, object>>>>
                {
                    { "nachName", doc => new[] { new KeyValuePair<object, object>(doc["Name"], new Dictionary<string, object> { { "Name", doc["Name"] }, { "Touren", doc["Touren"] } }) } }
                };
                IDataProvider p = new CouchDbDataProvider("127.0.0.1", "fuhrpark", "nachName", couch.Port, "leser", "geheim", "");
                // View output is a table named rows with a key column. The nested value and its
                // Touren array become child tables, reached by rows2value and value2Touren.
                ITable rows = p.GetTable("rows");
                // Keys are compared through ToString, so the stored value type does not matter.
                Assert.Equal(new object[] { "Anna", "Bert" }, Column(rows, "key").Select(v => v.ToString()));
                ITable value = rows.Rows.First().GetChildTable(p.GetRelation("rows2value"));
                ITable touren = value.Rows.First().GetChildTable(p.GetRelation("value2Touren"));
                // Only the first document's two destinations are expected, so child rows stay
                // limited to their parent row.
                Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(touren, "Ziel").Select(v => v.ToString()));
                // The last recorded request carries the view path built from database, design
                // document and view name.
                Assert.Contains("/fuhrpark/_design/fahrer/_view/nachName", couch.Requests.Last());
                // Errors surface in the constructor. An unknown view raises
                // LL_BadDatabaseStructure_Exception, while a wrong password lets the server's
                // WebException through.
                Assert.Throws<LL_BadDatabaseStructure_Exception>(() => new CouchDbDataProvider("127.0.0.1", "fuhrpark", "fehlt", couch.Port, "leser", "geheim", ""));
                Assert.Throws<WebException>(() => new CouchDbDataProvider("127.0.0.1", "fuhrpark", "nachName", couch.Port, "leser", "falsch", ""));
            }
        }

        [Fact]
        public void CouchDb_RelationBeforeTables()
        {
            using (var couch = new CouchDbServer("fuhrpark"))
            {
                couch.Documents.Add(new Dictionary<string, object> { { "_id", "f1" }, { "Name", "Anna" }, { "Touren", new[] { new Dictionary<string, object> { { "Ziel", "Hamburg" } } } } });
                couch.Views["fahrer"] = new Dictionary<string, Func<Dictionary<string, object>, IEnumerable<KeyValuePair<object, object>>>>
                {
                    { "nachName", doc => new[] { new KeyValuePair<object, object>(doc["Name"], new Dictionary<string, object> { { "Name", doc["Name"] }, { "Touren", doc["Touren"] } }) } }
                };
                IDataProvider p = new CouchDbDataProvider("127.0.0.1", "fuhrpark", "nachName", couch.Port);
                // The relation is fetched before any table has been read, and it must still work
                // when GetTable and GetChildTable run afterwards.
                ITableRelation rel = p.GetRelation("rows2value");
                Assert.Equal(new object[] { "Anna" }, Column(p.GetTable("rows").Rows.First().GetChildTable(rel), "Name").Select(v => v.ToString()));
            }
        }

        [Fact]
        public void GoogleSheetsAndBigQuery_WithApiKeyAndRefreshToken()
        {
            using (var oauth = new OAuthTokenServer("client-1", "secret-1", "refresh-1"))
            using (var sheets = new SheetsServer("key-1", oauth))
            using (var bigQuery = new BigQueryServer("projekt-1", oauth))
            {
                // Each local server takes over the host its provider addresses, and this happens
                // before any provider below is built.
                oauth.TakeOverHost("https://accounts.google.com/");
                sheets.TakeOverHost("https://sheets.googleapis.com/");
                bigQuery.TakeOverHost("https://www.googleapis.com/");
                sheets.Spreadsheets["tabelle-1"] = new Dictionary<string, List<string[]>>
                {
                    { "Fahrer", new List<string[]> { new[] { "Id", "Name" }, new[] { "1", "Anna" }, new[] { "2", "Bert" } } },
                    { "Touren", new List<string[]> { new[] { "FahrerId", "Ziel" }, new[] { "1", "Hamburg" } } },
                };
                // With true, the first row of each sheet becomes the header, so Fahrer yields two
                // data rows.
                IDataProvider byKey = new GoogleSpreadsheetsDataProvider("tabelle-1", true, "key-1");
                Assert.Equal(new[] { "Fahrer", "Touren" }, byKey.Tables.Select(t => t.TableName));
                Assert.Equal(new object[] { "Anna", "Bert" }, Column(byKey.GetTable("Fahrer"), "Name").Select(v => v.ToString()));
                // With false and only Touren listed, the header line counts as a row: one data row
                // plus the header gives Count 2.
                IDataProvider byToken = new GoogleSpreadsheetsDataProvider("tabelle-1", false, new ReadOnlyCollection<string>(new[] { "Touren" }), "refresh-1", "client-1", "secret-1");
                Assert.Equal(2, byToken.GetTable("Touren").Count);
                // An unknown API key fails when Tables is first read, with ListLabelException.
                Assert.Throws<ListLabelException>(() => ((IDataProvider)new GoogleSpreadsheetsDataProvider("tabelle-1", true, "falscher-key")).Tables);

                bigQuery.Tables.Add(new StandInTable("touren", new[] { "nr", "fahrer", "km" }, new object[] { 1, "Anna", 120.5 }, new object[] { 2, "Anna", 80.0 }, new object[] { 3, "Bert", 95.0 }));
                // RowsPerDataRequest = 2 is smaller than the three rows of the Touren query, yet
                // all three rows are expected below.
                var provider = new GoogleBigQueryDataProvider("projekt-1", "refresh-1", "client-1", "secret-1") { RowsPerDataRequest = 2 };
                provider.AddTable("Touren", "SELECT nr, km FROM dataset.touren");
                provider.AddTable("Erste", "SELECT * FROM dataset.touren WHERE nr = 1");
                IDataProvider bq = provider;
                ITable touren = bq.GetTable("Touren");
                // Columns follow the SELECT list, which here is nr and km only.
                Assert.Equal(new[] { "nr", "km" }, touren.SchemaRow.Columns.Select(c => c.ColumnName));
                Assert.Equal(3, touren.Count);
                // nr values arrive as the strings 1, 2 and 3, not as the ints held by the source
                // table.
                Assert.Equal(new object[] { "1", "2", "3" }, Column(touren, "nr"));
                // km, supplied as doubles, is reported as float in the schema.
                Assert.Equal(typeof(float), touren.SchemaRow.Columns[1].DataType);
                Assert.Equal(new object[] { "Anna" }, Column(bq.GetTable("Erste"), "fahrer"));
                // Registering a query on an unknown column does not throw. The failure is expected
                // once its table is fetched and its rows are enumerated.
                provider.AddTable("Fehler", "SELECT x FROM dataset.touren");
                Assert.Throws<ListLabelException>(() => bq.GetTable("Fehler").Rows.ToList());
            }
        }

        [Fact]
        public void GoogleBigQuery_TextFilterAndSchemaAfterRows()
        {
            using (var oauth = new OAuthTokenServer("client-1", "secret-1", "refresh-1"))
            using (var bigQuery = new BigQueryServer("projekt-1", oauth))
            {
                oauth.TakeOverHost("https://accounts.google.com/");
                bigQuery.TakeOverHost("https://www.googleapis.com/");
                bigQuery.Tables.Add(new StandInTable("touren", new[] { "nr", "fahrer" }, new object[] { 1, "Anna" }, new object[] { 2, "Bert" }, new object[] { 3, "Anna" }));
                var provider = new GoogleBigQueryDataProvider("projekt-1", "refresh-1", "client-1", "secret-1");
                // The literal in the WHERE clause keeps rows 1 and 3, both belonging to the same
                // driver.
                provider.AddTable("Anna", "SELECT nr FROM dataset.touren WHERE fahrer = 'Anna'");
                ITable anna = ((IDataProvider)provider).GetTable("Anna");
                Assert.Equal(new object[] { "1", "3" }, Column(anna, "nr"));
                // SchemaRow is read after Column has enumerated the rows, and it still gives the
                // single selected column.
                Assert.Equal(new[] { "nr" }, anna.SchemaRow.Columns.Select(c => c.ColumnName));
            }
        }

        [Fact]
        public void OData_TablesRelationSortFilterAndDrilldown()
        {
            // The server demands basic credentials, and the navigation links each Fahrer to its
            // Touren through FahrerId.
            using (var od = new ODataServer { RequiredCredential = new NetworkCredential("leser", "geheim") })
            {
                od.Sets.Add(new ODataServer.EntitySet { Table = new StandInTable("Fahrer", new[] { "Id", "Name" }, new object[] { 1, "Anna" }, new object[] { 2, "Bert" }), TypeName = "Fahrer", Key = "Id" });
                od.Sets.Add(new ODataServer.EntitySet { Table = new StandInTable("Touren", new[] { "Nr", "FahrerId", "Ziel", "Km" }, new object[] { 1, 1, "Hamburg", 120.5 }, new object[] { 2, 1, "Bremen", 80.0 }, new object[] { 3, 2, "Kiel", 95.0 }), TypeName = "Tour", Key = "Nr" });
                od.Navigations.Add(new ODataServer.Navigation { Parent = "Fahrer", Name = "Touren", Child = "Touren", ForeignKey = "FahrerId" });
                IDataProvider p = new ODataDataProvider(od.BaseUrl + "odata", false, new NetworkCredential("leser", "geheim"));
                AssertFahrerUndTouren(p, "Fahrer", "Touren");
                // Reading the related table made the provider request Touren inline through an
                // $expand option.
                Assert.Contains(od.Requests, r => r.Contains("$expand=Touren("));

                ITable touren = p.GetTable("Touren");
                // Sort and filter combine: Km above 90 leaves 120.5 and 95, and descending order
                // gives Hamburg then Kiel, while Bremen at 80 drops out.
                touren.ApplySort("Km DESC");
                ((IAdvancedFiltering)touren).ApplyAdvancedFilter("(Km gt 90)", null);
                Assert.Equal(new object[] { "Hamburg", "Kiel" }, Column(touren, "Ziel"));
                // Km, supplied as doubles, is typed double here, while the BigQuery provider above
                // reports float.
                Assert.Equal(typeof(double), touren.SchemaRow.Columns.Single(c => c.ColumnName == "Km").DataType);
                // The table is fetched again before the simple filter is applied, and only the
                // Kiel row is expected from it.
                touren = p.GetTable("Touren");
                touren.ApplyFilter("Touren=2");
                Assert.Equal(new object[] { "Kiel" }, Column(touren, "Ziel"));
                // An unknown table gives null here, whereas the GraphQL provider below throws
                // KeyNotFoundException.
                Assert.Null(p.GetTable("Fehlt"));
                // A wrong password surfaces when Tables is first read, as the server's
                // WebException.
                Assert.Throws<WebException>(() => ((IDataProvider)new ODataDataProvider(od.BaseUrl + "odata", false, new NetworkCredential("leser", "falsch"))).Tables);
            }
        }

        /// <summary>
        /// The first access fails on credentials. Once the server accepts them, the same provider
        /// must load again instead of keeping the failure.
        /// </summary>
        [Fact]
        public void OData_LoadsAgainAfterAFailedMetadataFetch_AndDisposesUnread()
        {
            using (var od = new ODataServer { RequiredCredential = new NetworkCredential("leser", "neu") })
            {
                od.Sets.Add(new ODataServer.EntitySet { Table = new StandInTable("Fahrer", new[] { "Id", "Name" }, new object[] { 1, "Anna" }, new object[] { 2, "Bert" }), TypeName = "Fahrer", Key = "Id" });
                var provider = new ODataDataProvider(od.BaseUrl + "odata", false, new NetworkCredential("leser", "geheim"));
                IDataProvider p = provider;
                // The server requires a different password than the one the provider sends, so the
                // metadata fetch fails.
                Assert.Throws<WebException>(() => p.Tables);
                // Setting the server's required credential to the provider's lets the next read
                // succeed without building a new provider.
                od.RequiredCredential = new NetworkCredential("leser", "geheim");
                Assert.Equal(new object[] { "Anna", "Bert" }, Column(p.GetTable("Fahrer"), "Name"));
                // Dispose runs on a provider that has read data and then on one that never loaded
                // anything, and neither call may throw.
                provider.Dispose();
                new ODataDataProvider(od.BaseUrl + "odata", false).Dispose();
            }
        }

        [Fact]
        public void OData_DerivedEntityTypeListedBeforeItsBaseType()
        {
            using (var od = new ODataServer())
            {
                var fahrzeuge = new ODataServer.EntitySet { Table = new StandInTable("Fahrzeuge", new[] { "Id", "Name" }, new object[] { 1, "Sprinter" }), TypeName = "Fahrzeug", Key = "Id" };
                // Lkws derives from Fahrzeuge but is added first, so its type comes before its
                // base type in the metadata.
                od.Sets.Add(new ODataServer.EntitySet { Table = new StandInTable("Lkws", new[] { "Id", "Name", "Achsen" }, new object[] { 2, "Actros", 3 }), TypeName = "Lkw", Key = "Id", Base = fahrzeuge });
                od.Sets.Add(fahrzeuge);
                IDataProvider p = new ODataDataProvider(od.BaseUrl + "odata", false);
                Assert.Equal(new object[] { "Sprinter" }, Column(p.GetTable("Fahrzeuge"), "Name"));
                // The derived set's schema lists the base columns Id and Name, followed by its own
                // Achsen.
                Assert.Equal(new[] { "Id", "Name", "Achsen" }, p.GetTable("Lkws").SchemaRow.Columns.Select(c => c.ColumnName));
            }
        }

        [Fact]
        public void SharePoint_ListsFieldsItemsAndLookupRelation()
        {
            using (var sp = new SharePointServer { RequiredCredential = new NetworkCredential("leser", "geheim") })
            {
                var fahrer = new SharePointServer.List { Title = "Fahrer", Fields = { new SharePointServer.Field { Title = "Name", Kind = 2 } } };
                fahrer.Items.Add(new Dictionary<string, object> { { "ID", 1 }, { "Name", "Anna" } });
                fahrer.Items.Add(new Dictionary<string, object> { { "ID", 2 }, { "Name", "Bert" } });
                var touren = new SharePointServer.List { Title = "Touren", Fields = { new SharePointServer.Field { Title = "Ziel", Kind = 2 }, new SharePointServer.Field { Title = "Km", Kind = 9 },
                    new SharePointServer.Field { Title = "FahrerId", Kind = 1 }, new SharePointServer.Field { Title = "Fahrer", Kind = 7, LookupList = "Fahrer" } } };
                touren.Items.Add(new Dictionary<string, object> { { "ID", 1 }, { "Ziel", "Hamburg" }, { "Km", 120.5 }, { "FahrerId", 1 } });
                touren.Items.Add(new Dictionary<string, object> { { "ID", 2 }, { "Ziel", "Kiel" }, { "Km", 95 }, { "FahrerId", 2 } });
                // The third item has a null FahrerId, so its lookup has no target.
                touren.Items.Add(new Dictionary<string, object> { { "ID", 3 }, { "Ziel", "Bremen" }, { "Km", 10 }, { "FahrerId", null } });
                sp.Lists.Add(fahrer);
                sp.Lists.Add(touren);

                IDataProvider p = new SharePointDataProvider(sp.BaseUrl + "sites/fuhrpark", "leser", "geheim", "");
                // The lists come back as tables in the order they were added to the server.
                Assert.Equal(new[] { "Fahrer", "Touren" }, p.Tables.Select(t => t.TableName));
                Assert.Equal(new object[] { "Anna", "Bert" }, Column(p.GetTable("Fahrer"), "Name"));
                ITable t2 = p.GetTable("Touren");
                Assert.Equal(3, t2.Count);
                Assert.Equal(new object[] { "Hamburg", "Kiel", "Bremen" }, Column(t2, "Ziel"));
                // FahrerRelation's parent is Touren, the list that holds the lookup field, not the
                // list it points to.
                ITableRelation rel = p.GetRelation("FahrerRelation");
                Assert.Equal("Touren", rel.ParentTableName);
                // The second item has FahrerId 2, so its lookup table holds the second driver's
                // name.
                ITable lookup = t2.Rows.ElementAt(1).GetChildTable(rel);
                Assert.Contains("Bert", Column(lookup, "Name"));
                // The last item's null FahrerId gives a null child table rather than an empty one.
                Assert.Null(t2.Rows.Last().GetChildTable(rel));
                Assert.Throws<WebException>(() => ((IDataProvider)new SharePointDataProvider(sp.BaseUrl + "sites/fuhrpark", "leser", "falsch", "")).Tables);
            }
        }

        [Fact]
        public void GraphQL_IntrospectionQueryTableAndNestedRelation()
        {
            using (var gql = new GraphQLServer())
            {
                gql.Types["Fahrer"] = new Dictionary<string, string> { { "id", "ID" }, { "name", "String" }, { "touren", "[Tour]" } };
                gql.Types["Tour"] = new Dictionary<string, string> { { "id", "ID" }, { "ziel", "String" }, { "km", "Float" } };
                Func<int, string, double, Dictionary<string, object>> tour = (id, ziel, km) => new Dictionary<string, object> { { "id", id }, { "ziel", ziel }, { "km", km } };
                gql.Queries["fahrer"] = new KeyValuePair<string, List<Dictionary<string, object>>>("[Fahrer]", new List<Dictionary<string, object>>
                {
                    new Dictionary<string, object> { { "id", 1 }, { "name", "Anna" }, { "touren", new[] { tour(1, "Hamburg", 120.5), tour(2, "Bremen", 80) } } },
                    new Dictionary<string, object> { { "id", 2 }, { "name", "Bert" }, { "touren", new[] { tour(3, "Kiel", 95) } } },
                });

                var provider = new GraphQLDataProvider(gql.BaseUrl + "graphql");
                IDataProvider p = provider;
                // The query fahrer is exposed as table Q_fahrer, next to the types found by
                // introspection.
                Assert.Contains("Q_fahrer", p.Tables.Select(t => t.TableName));
                // The relation name joins the query table, the element type and the list field:
                // Q_fahrer, Tour, touren.
                ITableRelation rel = p.GetRelation("Q_fahrer2Tour_touren");
                ((ICanHandleUsedIdentifiers)provider).SetUsedIdentifiers(new ReadOnlyCollection<string>(new[] { "Q_fahrer.id", "Q_fahrer.name", "Tour.ziel" }));
                ((ICanHandleUsedRelations)provider).SetUsedRelations(new ReadOnlyCollection<string>(new[] { rel.RelationName }));
                // The used identifiers and relation are set just before this first GetTable, and
                // they name only id, name and the tour destination.
                ITable fahrer = p.GetTable("Q_fahrer");
                // Sorting by name descending reverses the two rows, so the first driver added ends
                // up last.
                fahrer.ApplySort("name DESC");
                Assert.Equal(new object[] { "Bert", "Anna" }, Column(fahrer, "name").Select(v => v.ToString()));
                ITableRow anna = fahrer.Rows.Last();
                // The last row after the sort is the first driver, whose touren give Hamburg and
                // Bremen in their stored order.
                Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(anna.GetChildTable(rel), "ziel").Select(v => v.ToString()));
                Assert.Contains(gql.Requests, r => r.StartsWith("/graphql"));
                // An unknown table name throws KeyNotFoundException instead of returning null.
                Assert.Throws<KeyNotFoundException>(() => p.GetTable("Fehlt"));
            }
        }

        [Fact]
        public void GraphQL_SchemaFileWrittenLaterAndDecimalArgument()
        {
            // The GUID path does not exist yet, so the first Tables access below fails.
            string schemaFile = Path.Combine(Path.GetTempPath(), "graphql_" + Guid.NewGuid().ToString("N") + ".json");
            CultureInfo culture = CultureInfo.CurrentCulture;
            using (var gql = new GraphQLServer())
            {
                gql.Types["Tour"] = new Dictionary<string, string> { { "ziel", "String" }, { "km", "Float" } };
                gql.Queries["touren"] = new KeyValuePair<string, List<Dictionary<string, object>>>("[Tour]", new List<Dictionary<string, object>>
                {
                    new Dictionary<string, object> { { "ziel", "Hamburg" }, { "km", 120.5 } },
                    new Dictionary<string, object> { { "ziel", "Kiel" }, { "km", 95 } },
                });
                // The schema is read from localMetadataFilePath, and an IOException surfaces while
                // that file is missing.
                var provider = new GraphQLDataProvider(gql.BaseUrl + "graphql", null, localMetadataFilePath: schemaFile);
                IDataProvider p = provider;
                Assert.ThrowsAny<IOException>(() => p.Tables);

                string tour = "{'kind':'OBJECT','name':'Tour','fields':[{'name':'ziel','args':[],'type':{'kind':'SCALAR','name':'String'}},{'name':'km','args':[],'type':{'kind':'SCALAR','name':'Float'}}]}";
                // The schema uses single quotes. The touren query takes a Float argument km and
                // returns a list of Tour.
                File.WriteAllText(schemaFile, "{'data':{'__schema':{'types':[" + tour + ",{'kind':'OBJECT','name':'Query','fields':[{'name':'touren','args':[{'name':'km','type':{'kind':'SCALAR','name':'Float'}}],'type':{'kind':'LIST','name':null,'ofType':" + tour + "}}]}]}}}");
                try
                {
                    // Under de-DE the current culture writes 120.5 as 120,5. The km argument must
                    // still select only the row with km 120.5.
                    CultureInfo.CurrentCulture = new CultureInfo("de-DE");
                    // The table is fetched first. Used identifiers, relations and the km parameter
                    // are then set on the provider before its rows are read.
                    ITable touren = p.GetTable("Q_touren");
                    ((ICanHandleUsedIdentifiers)provider).SetUsedIdentifiers(new ReadOnlyCollection<string>(new[] { "Q_touren.ziel" }));
                    ((ICanHandleUsedRelations)provider).SetUsedRelations(new ReadOnlyCollection<string>(new string[0]));
                    ((ISupportsParameters)provider).ParameterBinder.UpdateParameterValues(new Dictionary<string, object> { { "km", 120.5 } });
                    Assert.Equal(new object[] { "Hamburg" }, Column(touren, "ziel").Select(v => v.ToString()));
                }
                finally
                {
                    // The finally block restores the culture and deletes the schema file even when
                    // an assertion fails, so later tests do not run under de-DE.
                    CultureInfo.CurrentCulture = culture;
                    File.Delete(schemaFile);
                }
            }
        }
    }
}
