/*
 * Runs DBUtils against SQL Server. Each test connects a working database under a new name, and an
 * install database is built once and filled with a small catalogue set. The tests check that
 * IsDbEmpty tracks categories in the working database. They also check that a load copies only the
 * chosen catalogues and norms, moves paths under the standard folder, and is refused when the
 * working database already holds documents.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using SMAP6.Base;
using SMAP6.Base.DB;
using Xunit;

namespace InstallDBCommon.Tests
{
    /// <summary>
    /// The work behind the loader's licence check: DBUtils on a working database (xse220_ + a new
    /// name per test) and an install database made at the path the loader attaches.
    /// </summary>
    public class DBUtilsTests : IClassFixture<SqlServerFixture>
    {
        /// <summary>
        /// Static because xUnit creates a new instance for each test, so the install database is
        /// built once per run.
        /// </summary>
        private static bool _installDbMade;
        private readonly SqlServerFixture _server;

        public DBUtilsTests(SqlServerFixture server)
        {
            _server = server;
            // Settings.DBName is shared state; a fresh eight-character name per test keeps the
            // tests' working databases apart.
            Settings.DBName = "Load" + Guid.NewGuid().ToString("N").Substring(0, 8);
            DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, null, Settings.eTargetPlatform.Classic, false);
        }

        private static void Execute(SqlConnection conn, string sql)
        {
            using (var cmd = new SqlCommand(sql, conn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Reads the first column of every row from the working database as strings, in query
        /// order.
        /// </summary>
        private static List<string> Column(string sql)
        {
            using (SqlConnection conn = Administrative.Get_Connection())
            using (var cmd = new SqlCommand(sql, conn))
            using (var r = cmd.ExecuteReader())
            {
                var l = new List<string>();
                while (r.Read())
                {
                    l.Add(Convert.ToString(r[0]));
                }
                return l;
            }
        }

        /// <summary>
        /// The install database, once for all tests, built by DBUtils in the Parent_Parts folder: machinery
        /// ANSI and DIN, machinery ISO and piping ANSI categories with one document each.
        /// </summary>
        private void MakeInstallDb()
        {
            if (_installDbMade)
            {
                return;
            }
            DBUtils.CreateInstallDbWithNoIndexes(_server.ParentPartsFolder);
            using (var conn = new SqlConnection(string.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, Constants.INSTALL_DB_NAME)))
            {
                conn.Open();
                // Four categories with one document each: Bolts (catalogue 1, norm 1), Nuts (2,
                // 2), Pins (3, norm 9) and Pipes (catalogue 9, norm 1). Doc 1 has three language
                // rows, docs 1 and 3 have property values, docs 1 and 4 have bc rows, and doc 4
                // has a cs_val row.
                Execute(conn, @"INSERT INTO categories (branch, specification, scatalog, id_norm, aguid, version) VALUES ('Bolts', 'ANSI B18', 1, 1, '{A}', 1), ('Nuts', 'DIN 934', 2, 2, '{D}', 1), ('Pins', 'ISO 2338', 3, 9, '{I}', 1), ('Pipes', 'ANSI B36', 9, 1, '{P}', 1);
INSERT INTO documents (filepath, sourcefilepath, status, id_cat, aguid) VALUES ('Bolts\b1.par', 'Bolts\b1.src', 1, 1, '{A1}'), ('Nuts\n1.par', '#', 1, 2, '{D1}'), ('Pins\p1.par', '#', 1, 3, '{I1}'), ('Pipes\t1.par', '#', 1, 4, '{P1}');
INSERT INTO lngdoc VALUES (1, 2, 'Bolt'), (1, 3, 'Schraube'), (1, 5, 'Vis'), (2, 2, 'Nut'), (3, 2, 'Pin'), (4, 2, 'Pipe');
INSERT INTO prop_vals VALUES (1, 1, 8, 'M8', 0), (3, 1, 5, 'D5', 0);
INSERT INTO bc (aguid, id_norm, CatGUID) VALUES ('{A1}', 1, '{A}'), ('{P1}', 1, '{P}');
INSERT INTO cs_val (aguid, id_norm) VALUES ('{P1}', 1);
INSERT INTO paths VALUES ('C:\Install', '-1', -1)");
            }
            _installDbMade = true;
        }

        [Fact]
        public void IsDbEmpty_TrueUntilTheWorkingDatabaseHoldsACategory()
        {
            // A fresh working database counts as empty; one category row makes it non-empty.
            Assert.True(DBUtils.IsDbEmpty());
            using (SqlConnection conn = Administrative.Get_Connection())
            {
                Execute(conn, "INSERT INTO Categories (branch, specification, scatalog, id_norm, aguid, version) VALUES ('Bolts', 'ISO 4017', 1, 9, '{C1}', 1)");
            }
            Assert.False(DBUtils.IsDbEmpty());
        }

        [Fact]
        public void LoadStandardPartsDbFromInstallDb_CopiesTheChosenCataloguesAndNormsOnly()
        {
            MakeInstallDb();
            DBUtils.TestInstallDbByNameAndDefaultPathConnection();

            // Default language 3, the machinery catalogues and norms 1 and 2 are chosen. Bolts and
            // Nuts are kept, Pins drops out on norm 9, and Pipes is expected to drop out on its
            // catalogue, along with doc 3's value and doc 4's bc and cs_val rows. Only languages 2
            // and 3 of doc 1 are kept.
            DBUtils.LoadStandardPartsDbFromInstallDb(3, Settings.StandardFolder, new List<int>(Constants.MachineryCatalogItems), new List<int> { 1, 2 });

            // The standard folder and a backslash are put in front of relative file and source
            // paths, a # source path stays as it is, and Paths holds only that root.
            string root = Settings.StandardFolder + @"\";
            Assert.Equal(new[] { "1", "2" }, Column("SELECT id_cat FROM Categories ORDER BY id_cat"));
            Assert.Equal(new[] { root + @"Bolts\b1.par", root + @"Nuts\n1.par" }, Column("SELECT filepath FROM Documents ORDER BY id_doc"));
            Assert.Equal(root + @"Bolts\b1.src", Column("SELECT sourcefilepath FROM Documents WHERE id_doc = 1").Single());
            Assert.Equal("#", Column("SELECT sourcefilepath FROM Documents WHERE id_doc = 2").Single());
            Assert.Equal(new[] { "1:2", "1:3", "2:2" }, Column("SELECT CONVERT(NVARCHAR(10), id_doc) + ':' + CONVERT(NVARCHAR(10), id_lang) FROM lngDoc ORDER BY id_doc, id_lang"));
            Assert.Equal(new[] { "M8" }, Column("SELECT strval FROM prop_vals"));
            Assert.Equal(new[] { "{A1}" }, Column("SELECT aguid FROM bc"));
            Assert.Empty(Column("SELECT aguid FROM cs_val"));
            Assert.Equal(new[] { "3" }, Column("SELECT deflang FROM DBconfig"));
            Assert.Equal(new[] { root }, Column("SELECT path FROM Paths"));
        }

        [Fact]
        public void LoadStandardPartsDbFromInstallDb_RefusesAWorkingDatabaseWithDocuments()
        {
            using (SqlConnection conn = Administrative.Get_Connection())
            {
                // A document already in the working database makes the load throw
                // TransformException and leaves that row in place.
                Execute(conn, @"INSERT INTO Documents (filepath, sourcefilepath, id_cat, aguid) VALUES ('C:\parts\own.par', '#', 1, '{OWN}')");
            }
            MakeInstallDb();
            DBUtils.TestInstallDbByNameAndDefaultPathConnection();
            Assert.Throws<TransformException>(() => DBUtils.LoadStandardPartsDbFromInstallDb(1, Settings.StandardFolder, null, null));
            Assert.Equal(new[] { @"C:\parts\own.par" }, Column("SELECT filepath FROM Documents"));
        }
    }
}
