/*
 * Exercises the managed data providers through IDataProvider on small data made in the test: an
 * ADO.NET DataSet of drivers (Fahrer) and tours (Touren) joined by a relation, and in-memory
 * SQLite databases with the same rows plus a distance column Km. Each test builds a provider,
 * fetches tables and child tables through relations, and reads cells by column name with Val and
 * Column. Sort, filter, advanced filter and used-identifier calls change the fetched ITable, so
 * later assertions depend on the state earlier calls leave. The parameter test binds a query
 * parameter from a value written in double braces and then rebinds it through the provider's
 * IParameterBinder.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Xml;
using evrilix.Reporting;
using evrilix.Reporting.DataProviders;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>The managed data providers, each served through IDataProvider on data the test makes.</summary>
    public class DataProviderTests
    {
        /// <summary>
        /// Single throws when the row has no column of that name, so a wrong or aliased-away name
        /// fails the test here instead of yielding null.
        /// </summary>
        internal static object Val(ITableRow row, string column) => row.Columns.Single(c => c.ColumnName == column).Content;

        /// <summary>
        /// Reads the rows in their current order, so it reflects any sort or filter applied to the
        /// table before.
        /// </summary>
        internal static List<object> Column(ITable table, string column) => table.Rows.Select(r => Val(r, column)).ToList();

        /// <summary>
        /// Anna (Id 1) owns Hamburg and Bremen, Bert (Id 2) owns Kiel; the relation links Fahrer.Id
        /// to Touren.FahrerId, so Anna's children are the first two tours in insertion order.
        /// </summary>
        private static DataSet Fahrten()
        {
            var ds = new DataSet();
            DataTable f = ds.Tables.Add("Fahrer");
            f.Columns.Add("Id", typeof(int));
            f.Columns.Add("Name");
            DataTable t = ds.Tables.Add("Touren");
            t.Columns.Add("FahrerId", typeof(int));
            t.Columns.Add("Ziel");
            f.Rows.Add(1, "Anna");
            f.Rows.Add(2, "Bert");
            t.Rows.Add(1, "Hamburg");
            t.Rows.Add(1, "Bremen");
            t.Rows.Add(2, "Kiel");
            ds.Relations.Add("Fahrer_Touren", f.Columns["Id"], t.Columns["FahrerId"]);
            return ds;
        }

        [Fact]
        public void Ado_DataSetTableViewAndManager()
        {
            DataSet ds = Fahrten();
            IDataProvider p = new AdoDataProvider(ds);
            Assert.Equal(new[] { "Fahrer", "Touren" }, p.Tables.Select(t => t.TableName));
            ITableRelation rel = p.GetRelation("Fahrer_Touren");
            Assert.Equal("Id", rel.ParentColumnName);
            ITableRow anna = p.GetTable("Fahrer").Rows.First();
            Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(anna.GetChildTable(rel), "Ziel"));
            Assert.Null(p.GetTable("Fehlt"));

            // A provider built from a lone DataTable still serves it under that table's name.
            ITable touren = ((IDataProvider)new AdoDataProvider(ds.Tables["Touren"])).GetTable("Touren");
            touren.ApplySort("Ziel DESC");
            // Descending by Ziel gives Kiel, Hamburg, Bremen.
            Assert.Equal(new object[] { "Kiel", "Hamburg", "Bremen" }, Column(touren, "Ziel"));
            var view = new DataView(ds.Tables["Touren"]) { RowFilter = "FahrerId = 1" };
            // The view's RowFilter keeps only Anna's two tours, and the provider counts the
            // filtered view, not the underlying three rows.
            Assert.Equal(2, ((IDataProvider)new AdoDataProvider(view)).Tables[0].Count);
            Assert.Single(((IDataProvider)new AdoDataProvider(ds.DefaultViewManager)).Relations);
        }

        [Fact]
        public void Ado_DataSet_UsedIdentifiersBeforeTablesAndFilterReset()
        {
            var ado = new AdoDataProvider(Fahrten());
            // Used identifiers are set before any table is fetched; filtering and resetting must
            // still work on the table fetched afterwards.
            ado.SetUsedIdentifiers(new ReadOnlyCollection<string>(new[] { "Touren.Ziel" }));
            ITable touren = ((IDataProvider)ado).GetTable("Touren");
            touren.ApplyFilter("FahrerId=1");
            Assert.Equal(2, touren.Count);
            // An empty filter string clears the filter, bringing back all three tours in insertion
            // order.
            touren.ApplyFilter("");
            Assert.Equal(new object[] { "Hamburg", "Bremen", "Kiel" }, Column(touren, "Ziel"));
            ((IAdvancedFiltering)touren).ApplyAdvancedFilter("Ziel = 'Kiel'", null);
            Assert.Equal(1, touren.Count);
            ((IAdvancedFiltering)touren).ApplyAdvancedFilter("", null);
            Assert.Equal(3, touren.Count);
        }

        private static SQLiteConnection Database(string name)
        {
            // Each ':memory:' connection gets its own private SQLite database that lives only
            // while the connection is open, so it is returned open for the providers to query.
            var connection = new SQLiteConnection("Data Source=:memory:;Version=3;New=True;");
            connection.Open();
            using (IDbCommand cmd = connection.CreateCommand())
            {
                // Km values 120.5, 80 and 95 drive the later sort and filter expectations; the
                // foreign key is the only link between the tables.
                cmd.CommandText = "CREATE TABLE Fahrer (Id INTEGER PRIMARY KEY, Name TEXT);" +
                    "CREATE TABLE Touren (Nr INTEGER PRIMARY KEY, FahrerId INTEGER, Ziel TEXT, Km REAL, FOREIGN KEY (FahrerId) REFERENCES Fahrer(Id));" +
                    "INSERT INTO Fahrer VALUES (1, 'Anna'), (2, 'Bert');" +
                    "INSERT INTO Touren VALUES (1, 1, 'Hamburg', 120.5), (2, 1, 'Bremen', 80), (3, 2, 'Kiel', 95);";
                cmd.ExecuteNonQuery();
            }
            return connection;
        }

        private static IDbCommand Command(IDbConnection connection, string sql)
        {
            IDbCommand cmd = connection.CreateCommand();
            cmd.CommandText = sql;
            return cmd;
        }

        [Fact]
        public void DbCommandSet_CommandsRelationSortFilterAndCount()
        {
            SQLiteConnection db = Database("set");
            var set = new DbCommandSetDataProvider();
            // The two format strings quote identifiers in double quotes and build parameter names
            // with an @ prefix; a later test passes null for both.
            set.AddCommand(Command(db, "SELECT * FROM Fahrer"), "Fahrer", "\"{0}\"", "@{0}");
            // Km > 50 keeps all three tours, and Ziel is aliased to Ort, so every later lookup on
            // this table uses Ort.
            set.AddCommand(Command(db, "SELECT Nr, FahrerId, Ziel AS Ort, Km FROM Touren WHERE Km > 50 ORDER BY Nr"), "Touren", "\"{0}\"", "@{0}");
            set.AddRelation("Fahrer2Touren", "Fahrer", "Touren", "Id", "FahrerId");
            IDataProvider p = set;

            ITableRow anna = p.GetTable("Fahrer").Rows.First();
            ITableRelation rel = p.GetRelation("Fahrer2Touren");
            Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(anna.GetChildTable(rel), "Ort"));

            ITable touren = p.GetTable("Touren");
            Assert.Equal(3, touren.Count);
            touren.ApplySort("Km ASC");
            // Ascending Km: Bremen 80, Kiel 95, Hamburg 120.5.
            Assert.Equal(new object[] { "Bremen", "Kiel", "Hamburg" }, Column(touren, "Ort"));
            touren.ApplyFilter("FahrerId=2");
            Assert.Equal(new object[] { "Kiel" }, Column(touren, "Ort"));

            // used identifiers shrink the select list, an advanced filter wraps the query
            ITable schmal = p.GetTable("Touren");
            ((ICanHandleUsedIdentifiers)schmal).SetUsedIdentifiers(new ReadOnlyCollection<string>(new[] { "Nr", "Ort", "Km" }));
            ((IAdvancedFiltering)schmal).ApplyAdvancedFilter("(Km < @LLAdvancedFilterKeyVal1)", new object[] { 100 });
            // Only the used identifiers come back as columns, in the order given.
            Assert.Equal(new[] { "Nr", "Ort", "Km" }, schmal.Rows.First().Columns.Select(c => c.ColumnName));
            // The advanced filter binds 100 to its placeholder, so Bremen 80 and Kiel 95 remain,
            // in Nr order.
            Assert.Equal(new object[] { "Bremen", "Kiel" }, Column(schmal, "Ort"));

            // Adding a relation under a name already taken throws.
            Assert.Throws<LL_BadDatabaseStructure_Exception>(() => set.AddRelation("Fahrer2Touren", "Fahrer", "Touren", "Id", "FahrerId"));
            // A command created without a connection is refused.
            Assert.Throws<ArgumentException>(() => set.AddCommand(new SQLiteCommand("SELECT 1"), "Ohne", "\"{0}\"", "@{0}"));
        }

        [Fact]
        public void DbCommandSet_NoDelimiterFormatNoParametersAndSchemaPrefixedRelation()
        {
            SQLiteConnection db = Database("schema");
            var set = new DbCommandSetDataProvider();
            set.AddCommand(Command(db, "SELECT * FROM Fahrer"), "Fahrer", null, null);
            Assert.Equal(new object[] { "Anna", "Bert" }, Column(((IDataProvider)set).GetTable("Fahrer"), "Name"));
            // A command with no parameters gives the binder nothing to list.
            Assert.Empty(((ISupportsParameters)set).ParameterBinder.GetParameters());

            // the relation takes the schemas of the prefixed commands
            var prefixed = new DbCommandSetDataProvider { PrefixTableNameWithSchema = true };
            prefixed.AddCommand(Command(db, "SELECT * FROM main.Fahrer"), "Fahrer", "\"{0}\"", "@{0}");
            prefixed.AddCommand(Command(db, "SELECT * FROM main.Touren"), "Touren", "\"{0}\"", "@{0}");
            // main is SQLite's name for the primary database; parent and child are named with that
            // schema prefix, as the prefixed provider names its tables.
            prefixed.AddRelation("Fahrer2Touren", "main.Fahrer", "main.Touren", "Id", "FahrerId");
            IDataProvider p = prefixed;
            ITableRelation rel = p.GetRelation("Fahrer2Touren");
            Assert.Equal("main.Fahrer", rel.ParentTableName);
            Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(p.GetTable("main.Fahrer").Rows.First().GetChildTable(rel), "Ziel"));
        }

        [Fact]
        public void DbCommandSet_LegacyRegexTokenizerAndUnparsableQuery()
        {
            SQLiteConnection db = Database("regex");
            var set = new DbCommandSetDataProvider { UseLegacyRegexSqlTokenizer = true };
            set.AddCommand(Command(db, "SELECT * FROM Touren WHERE Km > 90"), "Touren", "\"{0}\"", "@{0}");
            // the grammar does not take a window function with OVER; the regex tokenizer splits it all the same
            var grammar = new DbCommandSetDataProvider();
            // The grammar cannot parse OVER, yet the test expects this table to still return all
            // three rows.
            grammar.AddCommand(Command(db, "SELECT Ziel, ROW_NUMBER() OVER (ORDER BY Km) AS Rang FROM Touren"), "Rang", "\"{0}\"", "@{0}");
            ITable touren = ((IDataProvider)set).GetTable("Touren");
            touren.ApplySort("Ziel DESC");
            // Km > 90 keeps Hamburg and Kiel, sorted descending by Ziel.
            Assert.Equal(new object[] { "Kiel", "Hamburg" }, Column(touren, "Ziel"));
            Assert.Equal(3, ((IDataProvider)grammar).GetTable("Rang").Rows.Count());
        }

        [Fact]
        public void SQLiteConnectionAndInMemory_FindTheProviderByTypeName()
        {
            SQLiteConnection db = Database("sqlite");
            IDataProvider p = new SQLiteConnectionDataProvider(db);
            // Table order is not asserted, so the names are sorted before comparing.
            Assert.Equal(new[] { "Fahrer", "Touren" }, p.Tables.Select(t => t.TableName).OrderBy(n => n));
            ITableRelation rel = p.Relations.Single();
            Assert.Equal("Fahrer", rel.ParentTableName);
            // Bert is the last row, so his only child tour is Kiel.
            ITableRow bert = p.GetTable("Fahrer").Rows.Last();
            Assert.Equal(new object[] { "Kiel" }, Column(bert.GetChildTable(rel), "Ziel"));
            // A connection that is not a SQLite connection is refused.
            Assert.Throws<ListLabelException>(() => new SQLiteConnectionDataProvider(new System.Data.Odbc.OdbcConnection()));

            var memory = new InMemoryDataProvider();
            // Each call takes a fresh copy of the DataSet and names the table to take from it.
            memory.AddTable(new AdoDataProvider(Fahrten()), "Fahrer");
            memory.AddTable(new AdoDataProvider(Fahrten()), "Touren");
            memory.AddRelation("Fahrer2Touren", "Fahrer", "Touren", "Id", "FahrerId");
            IDataProvider m = memory;
            ITable joined = m.GetTable("Touren");
            Assert.Equal(3, joined.Count);
            Assert.Equal(new object[] { "Hamburg", "Bremen" }, Column(m.GetTable("Fahrer").Rows.First().GetChildTable(m.GetRelation("Fahrer2Touren")), "Ziel"));
        }

        [Fact]
        public void Parameters_BindValuesIntoTheQuery()
        {
            SQLiteConnection db = Database("parameter");
            IDbCommand cmd = Command(db, "SELECT Ziel FROM Touren WHERE Km > @MinKm ORDER BY Km");
            // The value holds name MinKm, default 100 and format Number; bound to the default,
            // only Hamburg (120.5) passes Km > 100.
            var minKm = new SQLiteParameter("@MinKm", DbType.Double) { Value = "{{MinKm=100|Format=Number}}" };
            cmd.Parameters.Add(minKm);
            var set = new DbCommandSetDataProvider();
            set.AddCommand(cmd, "Touren", "\"{0}\"", "@{0}");
            IDataProvider p = set;
            Assert.Equal(new object[] { "Hamburg" }, Column(p.GetTable("Touren"), "Ziel"));

            IParameterBinder binder = ((ISupportsParameters)set).ParameterBinder;
            DatasourceParameter parameter = binder.GetParameters().Single();
            Assert.Equal(DatasourceParameterType.Number, parameter.Format);
            // The next GetTable runs with 90, giving Kiel 95 and Hamburg 120.5 ordered by Km.
            binder.UpdateParameterValues(new Dictionary<string, object> { { "MinKm", 90 } });
            Assert.Equal(new object[] { "Kiel", "Hamburg" }, Column(p.GetTable("Touren"), "Ziel"));

            // a parameter without a default value is refused when the table is bound
            minKm.Value = "{{ohneWert}}";
            var broken = new DbCommandSetDataProvider();
            broken.AddCommand(cmd, "Touren", "\"{0}\"", "@{0}");
            // Adding the command succeeds; the exception comes only when the table is fetched.
            Assert.Throws<LL_BadDatabaseStructure_Exception>(() => ((IDataProvider)broken).GetTable("Touren"));
        }
    }
}
