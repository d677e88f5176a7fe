/*
 * Builds and fills a local SQL Server install database, then copies a filtered part of it into a
 * working database. CreateInstallDbWithNoIndexes detaches any database named QuickDB_V17_00,
 * deletes its old files, and creates the database and its tables from resource scripts.
 * LoadIntallDbFromProductionAndApplicationDb then bulk-copies every table from a SQL Server source
 * and from a SQLite file into it, strips the stored root folder from document paths, and only then
 * builds indexes. LoadStandardPartsDbFromInstallDb streams selected rows from the install database
 * into the connection returned by Get_Connection inside one transaction, and puts the new root
 * folder back in front of the paths. Private helpers build the optional scatalog and id_norm
 * filter clauses, and the static _tbl field lets the bulk-copy progress handler name the table in
 * progress.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;

using AlleVia.Common;
using SMAP6.Base;

namespace InstallDBCommon
{
    /// <summary>
    /// All members are static, so the only state shared between calls is the _tbl field below.
    /// </summary>
    public class DBUtils
    {
        // this is a variable used in events for BulkCopy result messages
        private static string _tbl = "";

        /// <summary>
        /// Opens a connection with SQL Server login credentials and disposes it at once, only to
        /// prove that the host, database and login work. Any failure, such as an unknown host, a
        /// bad login or a missing catalog, is rethrown as TransformException carrying only the
        /// original message text, not the original exception.
        /// </summary>
        public static void TestSqlServerDbConnection(string hostName, string dbName, string userName, string password)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection("Data Source=" + hostName + ";Initial Catalog=" + dbName + ";User ID=" + userName + ";Password=" + password))
                {
                    connection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(String.Format(Singleton<LRS>.Instance["dblTestSQLServerDBConnectionFailed", "#MSSQL Server connection failed: '{0}'"], ex.Message));
            }
        }

        /// <summary>
        /// Same check as the overload above, but with Windows integrated security instead of a user
        /// name and password. IsDbEmpty(host, db) calls it before counting rows, so a bad
        /// connection surfaces as TransformException rather than as a raw SqlException.
        /// </summary>
        public static void TestSqlServerDbConnection(string hostName, string dbName)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection("Data Source=" + hostName + ";Initial Catalog=" + dbName + ";Integrated Security=true"))
                {
                    connection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(String.Format(Singleton<LRS>.Instance["dblTestSQLServerDBConnectionFailed", "#MSSQL Server connection failed: '{0}'"], ex.Message));
            }
        }

        /// <summary>
        /// Opens the SQLite file named by fileName and closes it again. Failures become
        /// TransformException with the underlying message, the same way as the SQL Server tests.
        /// </summary>
        public static void TestAppSqliteDbConnection(string fileName)
        {
            try
            {
                using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + fileName))
                {
                    connection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(String.Format(Singleton<LRS>.Instance["dblTestSQLiteDBConnectionFailed", "#SQLite connection for source application database failed: '{0}'"], ex.Message));
            }
        }

        /// <summary>
        /// Opens the install database by catalog name, with the fixed name filled into the
        /// connection string template. LoadIntallDbFromProductionAndApplicationDb calls it before
        /// copying, so copying stops early if the database is not reachable under that name.
        /// </summary>
        public static void TestInstallDbByNameConnection()
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V17_00")))
                {
                    connection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(String.Format(Singleton<LRS>.Instance["dblTestQuickDBConnectionByNameFailed", "#MSSQL LocalDB connection for Quick DB by name failed: '{0}'"], ex.Message));
            }
        }

        public static void TestInstallDbByNameAndDefaultPathConnection()
        {
            try
            {
                // Detaching happens on a master connection that is closed before the by-path
                // connection below is opened. The fixed-name database and the configured full name
                // (uppercased) are each detached only if db_id finds them.
                using (SqlConnection connection = new SqlConnection(Constants.INSTALL_DB_MASTER_CONN_STRING))
                {
                    connection.Open();
                    //different than current base name - detach from common
                    DetachInstallDbIfExistsByName(connection, "QuickDB_V17_00");

                    //selected base - detach if re-import
                    DetachInstallDbIfExistsByName(connection, SettingsUtils.GetInstallDbFullName().ToUpper());
                }

                // Opening this connection is the actual test: the catalog is given by the full
                // name from SettingsUtils.
                using (SqlConnection connection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_PATH_CONN_STRING, SettingsUtils.GetInstallDbFullName())))
                {
                    connection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(String.Format(Singleton<LRS>.Instance["dblTestQuickDBConnectionFailedByPath", "#MSSQL LocalDB connection for Quick DB by name and path failed: '{0}'"], ex.Message));
            }
        }

        /// <summary>
        /// Creates an empty install database in folderName with tables but no indexes. Steps on
        /// master: detach a live database of the same name, delete any leftover .mdf/.ldf files,
        /// then run CREATE_INSTALL_DB formatted with the folder, database name, logical data name,
        /// data file, logical log name and log file as arguments {0} to {5}. Indexes are added
        /// later by CreateInstallDbIndexes.
        /// </summary>
        public static void CreateInstallDbWithNoIndexes(string folderName)
        {
            using (SqlConnection connection = new SqlConnection(Constants.INSTALL_DB_MASTER_CONN_STRING))
            {
                if (connection == null) { throw new TransformException("localdb: connection == null"); }
                connection.Open();

                // The detach must come before the file delete, because SQL Server keeps the files
                // of an attached database open.
                DetachInstallDbIfExistsByName(connection, "QuickDB_V17_00");
                DeleteInstallDbIfInPath(folderName, "QuickDB_V17_00.mdf", "QuickDB_V17_00.ldf");

                using (SqlCommand command = new SqlCommand(String.Format(Properties.Resource.CREATE_INSTALL_DB, folderName, "QuickDB_V17_00", "QuickDB_V17_00_Data", "QuickDB_V17_00.mdf", "QuickDB_V17_00_Log", "QuickDB_V17_00.ldf"), connection))
                {
                    if (command == null) { throw new TransformException("localdb: command == null"); }
                    command.ExecuteNonQuery();
                }
            }

            // A second connection is needed because the catalog can only be named in a connection
            // string once the create script above has made it.
            using (SqlConnection connection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V17_00")))
            {
                if (connection == null) { throw new TransformException("localdb: connection == null"); }
                connection.Open();

                // The table script runs in the new database, so the later bulk copies find
                // destination tables with matching names.
                using (SqlCommand command = new SqlCommand(Properties.Resource.CREATE_INSTALL_DB_TABLES, connection))
                {
                    if (command == null) { throw new TransformException("localdb: command == null"); }
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Fills the install database from two sources. First, every table of the SQL Server
        /// catalog is copied under the same name. Second, every SQLite table is copied the same
        /// way, except that dbconfig goes into dbconfig_sqlite. The destination tables must already
        /// exist, so CreateInstallDbWithNoIndexes has to run first. Indexes are created only after
        /// both passes.
        /// </summary>
        public static void LoadIntallDbFromProductionAndApplicationDb(string sqlServerHost, string sqlServerDbName, string sqlServerUserName, string sqlServerPassword, string sqliteDbPath)
        {
            //first re-test connections
            TestSqlServerDbConnection(sqlServerHost, sqlServerDbName, sqlServerUserName, sqlServerPassword);
            TestAppSqliteDbConnection(sqliteDbPath);
            TestInstallDbByNameConnection();


            // SqlBulkCopy receives this string rather than an open connection, so each copy opens
            // and closes its own connection to the install database.
            string installDbConn = String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V17_00");
            //from here on, the local base already exists - all subsequest code changes will be directly to the statement execution
            using (var connection = new SqlConnection("Data Source=" + sqlServerHost + ";Initial Catalog=" + sqlServerDbName + ";User ID=" + sqlServerUserName + ";Password=" + sqlServerPassword))
            {
                connection.Open();

                // Lists the base tables and views of the source catalog. A null database name is
                // sent as DBNull, and "= NULL" matches no rows in SQL, so the list would then be
                // empty.
                using (var command = new SqlCommand("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = @catalog", connection))
                {
                    command.CommandTimeout = Constants.COMMAND_TIMEOUT;
                    command.Parameters.AddWithValue("@catalog", (object)sqlServerDbName ?? DBNull.Value);

                    var tables = new List<string>();
                    // All names are read before any copy starts, because the same connection and
                    // command are reused for SELECT * and a connection allows only one open reader
                    // unless multiple active result sets are enabled.
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            tables.Add(reader["TABLE_NAME"].ToString());
                        }
                    }
                    // The parameter is cleared because the per-table SELECT text below has no
                    // @catalog placeholder.
                    command.Parameters.Clear();

                    foreach (var table in tables)
                    {
                        command.CommandText = String.Format("SELECT * FROM {0}", table);

                        using (SqlDataReader dr = command.ExecuteReader())
                        {
                            // KeepIdentity keeps the source identity values instead of generating
                            // new ones, and TableLock takes a bulk update lock on the destination
                            // table. With no column mappings, columns are matched by position.
                            using (SqlBulkCopy bulkCopyToInstallDb = new SqlBulkCopy(installDbConn, SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.TableLock))
                            {
                                bulkCopyToInstallDb.BulkCopyTimeout = Constants.COMMAND_TIMEOUT;
                                bulkCopyToInstallDb.DestinationTableName = table;
                                bulkCopyToInstallDb.WriteToServer(dr);
                            }
                        }
                    }

                    using (var hqInstallConn = new SqlConnection(installDbConn))
                    {
                        hqInstallConn.Open();
                        // This runs after the copy because both documents and paths must already
                        // be filled. It removes the first LEN(path)+1 characters of each filePath,
                        // where path comes from the paths table, whose subquery must yield a
                        // single value. Example: path 'C:\Parts' (8 chars) and filePath
                        // 'C:\Parts\a\b.prt' (16 chars) give RIGHT(filePath, 16-9) = 'a\b.prt'.
                        // The +1 drops the separator.
                        using (var installCommand = new SqlCommand("UPDATE documents SET filePath = RIGHT(filePath, LEN(filePath) - (select LEN(path) + 1 from paths)) from documents", hqInstallConn))
                        {
                            installCommand.CommandTimeout = Constants.COMMAND_TIMEOUT;
                            installCommand.ExecuteNonQuery();

                            // Same stripping for sourcefilepath. Rows holding the literal '#' are
                            // left unchanged, and LoadStandardPartsDbFromInstallDb skips the same
                            // rows when it adds a prefix back.
                            installCommand.CommandText = "UPDATE documents SET sourcefilepath = RIGHT(sourcefilepath, LEN(sourcefilepath) - (select LEN(path) + 1 from paths)) from documents where sourcefilepath not in ('#')";
                            installCommand.ExecuteNonQuery();
                        }
                    }
                }
            }

            using (var connection = new SQLiteConnection("Data Source=" + sqliteDbPath))
            {
                connection.Open();
                // sqlite_master lists schema objects. Only rows of type 'table' are kept, and each
                // name is used as the destination table name.
                using (var command = new SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table'", connection))
                {
                    var tables = new List<string>();
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            tables.Add(reader["name"].ToString());
                        }
                    }

                    foreach (var table in tables)
                    {
                        // The reader is closed at the end of each iteration before the command
                        // text changes, so one command can serve all tables.
                        command.CommandText = String.Format("SELECT * FROM {0}", table);

                        using (SQLiteDataReader dr = command.ExecuteReader())
                        {
                            using (SqlBulkCopy bulkCopyToInstallDb = new SqlBulkCopy(installDbConn, SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.TableLock))
                            {
                                bulkCopyToInstallDb.BulkCopyTimeout = Constants.COMMAND_TIMEOUT;
                                // The SQLite dbconfig table goes into dbconfig_sqlite so that it
                                // does not land in the dbconfig table already filled from SQL
                                // Server.
                                bulkCopyToInstallDb.DestinationTableName = table.Equals("dbconfig") ? "dbconfig_sqlite" : table;
                                bulkCopyToInstallDb.WriteToServer(dr);
                            }
                        }
                    }
                }
            }

            // Indexes are built only once both sources have been copied in.
            CreateInstallDbIndexes();
        }

        /// <summary>
        /// Replaces the contents of the working database from the install database opened by path.
        /// language selects which language rows are copied and becomes the stored default language.
        /// stdPartsFolder becomes the new path prefix. A null includeSCatalog or includeIdNomrs
        /// means no filter on that column. The method throws if the target already has documents
        /// and returns silently if Get_Connection does not yield a SqlConnection.
        /// </summary>
        public static void LoadStandardPartsDbFromInstallDb(int language, string stdPartsFolder, List<int> includeSCatalog, List<int> includeIdNomrs)
        {
            // Declared outside the try so that finally can dispose it. Disposing a SqlTransaction
            // that was not committed rolls it back, so a failure anywhere undoes the deletes and
            // copies together.
            SqlTransaction tx = null;
            try
            {
                using (SqlConnection installDbConn = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_PATH_CONN_STRING, SettingsUtils.GetInstallDbFullName())))
                {
                    installDbConn.Open();
                    // Commands run on this connection without calling Open, so the object returned
                    // must already be open. The using block below makes this method dispose it.
                    var tobj = SMAP6.Base.DB.Administrative.Get_Connection();
                    SqlConnection connection = tobj as SqlConnection;
                    if (connection == null)
                    {
                        return;
                    }

                    using (connection)
                    {
                        using (var command = new SqlCommand(String.Format("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = '{0}'", connection.Database), connection))
                        {
                            command.CommandTimeout = Constants.COMMAND_TIMEOUT;
                            command.CommandText = "SELECT COUNT(*) FROM dbo.Documents";

                            // Stops before anything is deleted if Documents holds even one row.
                            if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                            {
                                throw new TransformException(string.Format(Singleton<LRS>.Instance["dblStandardPartsDBNotEmpty", "#Target standard parts working database is not empty. Already contains standard parts."]));
                            }

                            // The table list comes from the target catalog. It drives both the
                            // deletes and the copies, so only tables that exist in the target are
                            // filled, and each one must also exist in the install database under
                            // the same name.
                            command.CommandText = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = @catalog";
                            command.Parameters.AddWithValue("@catalog", (object)connection.Database ?? DBNull.Value);

                            var tablesOrig = new List<string>();
                            using (var installReader = command.ExecuteReader())
                            {
                                while (installReader.Read())
                                {
                                    tablesOrig.Add(installReader["TABLE_NAME"].ToString());
                                }
                            }
                            command.Parameters.Clear();

                            // Once a local transaction is open on the connection, every command on
                            // it must carry that transaction. That is why the command gets tx here
                            // and each SqlBulkCopy gets it below.
                            tx = connection.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted);
                            command.Transaction = tx;

                            // Empties every listed table except dbconfig, which keeps its row and
                            // is updated later on.
                            foreach (var table in tablesOrig)
                            {
                                if (table.Equals("dbconfig", StringComparison.OrdinalIgnoreCase))
                                {
                                    continue;
                                }

                                command.CommandText = String.Format("DELETE FROM {0}", table);
                                command.ExecuteNonQuery();
                            }

                            using (var installDbCommand = new SqlCommand("", installDbConn))
                            {
                                installDbCommand.CommandTimeout = Constants.COMMAND_TIMEOUT;

                                foreach (var table in tablesOrig)
                                {
                                    // Set before the skip checks, so the progress handler always
                                    // reports the table just chosen.
                                    _tbl = table;
                                    // The default is the full table. The branches below replace
                                    // this text for tables that need filtering or an explicit
                                    // column list.
                                    installDbCommand.CommandText = String.Format("SELECT * FROM {0}", table);
                                    //skip loading dbconfig and paths - since during load we reuse the dbname and the path to
                                    if (table.Equals("dbconfig", StringComparison.OrdinalIgnoreCase) ||
                                        table.Equals("paths", StringComparison.OrdinalIgnoreCase))
                                    {
                                        // paths is emptied by the delete loop and is refilled near
                                        // the end. dbconfig keeps its old rows.
                                        continue;
                                    }
                                    else if ((table.Equals("bc", StringComparison.OrdinalIgnoreCase) || table.Equals("fw", StringComparison.OrdinalIgnoreCase))
                                        && (includeSCatalog != null && Enumerable.SequenceEqual(includeSCatalog, Constants.PipingCatalogItems)))
                                    {
                                        // Sequence comparison is order-sensitive: bc and fw are
                                        // skipped only when includeSCatalog holds exactly the
                                        // piping items in the same order. The cs_* tables are
                                        // skipped the same way for the machinery list below.
                                        continue;
                                    }
                                    else if ((table.Equals("cs_val", StringComparison.OrdinalIgnoreCase) || table.Equals("cs_def", StringComparison.OrdinalIgnoreCase) || table.Equals("cs_val_norm", StringComparison.OrdinalIgnoreCase) || table.Equals("cs_val_sec", StringComparison.OrdinalIgnoreCase))
                                        && (includeSCatalog != null && Enumerable.SequenceEqual(includeSCatalog, Constants.MachineryCatalogItems)))
                                    {
                                        continue;
                                    }


                                    if (table.Equals("bc", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        // bc rows are kept when their CatGUID appears as an aguid
                                        // of a matching category.
                                        CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "CatGUID IN( SELECT aguid");
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("fw", StringComparison.OrdinalIgnoreCase) || table.Equals("cs_val", StringComparison.OrdinalIgnoreCase)
                                        || table.Equals("cs_val_norm", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;                                        
                                        // fw, cs_val and cs_val_norm are filtered only by their
                                        // own id_norm column. includeSCatalog has no effect on
                                        // them.
                                        CheckAddByIdNormClause(includeIdNomrs, out whereClause);
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("cs_val_sec", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        // cs_val_sec is filtered through documents and then
                                        // categories. All subqueries run in the install database,
                                        // because installDbCommand executes on installDbConn.
                                        CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "aguid IN( SELECT aguid");
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} {1}", table, whereClause);

                                    }
                                    else if (table.Equals("catdefault", StringComparison.OrdinalIgnoreCase) || table.Equals("int_vals", StringComparison.OrdinalIgnoreCase)
                                        || table.Equals("links", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_doc IN( SELECT id_doc"); 
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("cats_prop", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_cat IN( SELECT id_cat");
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} {1}", table, whereClause);                                        
                                    }
                                    else if (table.Equals("categories", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormClause(includeSCatalog, includeIdNomrs, out whereClause);
                                        // Lists the columns explicitly. With no column mappings,
                                        // SqlBulkCopy matches by position, so this order must
                                        // match the column order of the destination categories
                                        // table.
                                        installDbCommand.CommandText = String.Format(@"SELECT id_cat,branch,specification,scatalog,id_norm,aguid,version,navigation,dxfcode FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("documents", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_cat IN( SELECT id_cat");
                                        // The positional matching applies here too: the
                                        // destination documents columns must follow this order.
                                        installDbCommand.CommandText = String.Format(@"SELECT id_doc,filepath,sourcefilepath,status,type,revision,version,id_cat,priority,ivariant,origdoc,parentdoc,lastrev,aguid,partfile,linkfn,filename FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("prop_vals", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_doc IN( SELECT id_doc");
                                        installDbCommand.CommandText = String.Format(@"SELECT id_doc,id_prop,numval,strval,prop_format FROM {0} {1}", table, whereClause);
                                    }
                                    else if (table.Equals("lngcat", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        // Passes true for replaceWhereByAndClause because the
                                        // query already has a WHERE on id_lang. Example: language
                                        // 7, includeIdNomrs [10], includeSCatalog null gives
                                        // "SELECT * FROM lngcat WHERE id_lang IN (2,7)  AND id_cat
                                        // IN( SELECT id_cat FROM categories WHERE id_norm IN
                                        // (10))".
                                        CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_cat IN( SELECT id_cat", true);
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} WHERE id_lang IN (2,{1}) {2}", table, language, whereClause);
                                    }
                                    else if (table.Equals("lngdoc", StringComparison.OrdinalIgnoreCase))
                                    {
                                        string whereClause;
                                        CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, includeIdNomrs, out whereClause, "id_doc IN( SELECT id_doc", true);
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} WHERE id_lang IN (2,{1}) {2}", table, language, whereClause);
                                    }
                                    else if (table.Equals("alanguage", StringComparison.OrdinalIgnoreCase) || table.Equals("lngprop", StringComparison.OrdinalIgnoreCase) || table.Equals("priority", StringComparison.OrdinalIgnoreCase))
                                    {
                                        // These three tables are filtered by language only:
                                        // id_lang 2 plus the requested language.
                                        installDbCommand.CommandText = String.Format(@"SELECT * FROM {0} WHERE id_lang IN (2,{1})", table, language);
                                    }
                                    //else do a full Entire Table-clause
                                    
                                    //to keep the min rollback space needed I don't transfer dbconfig and paths tables - they remain empty
                                    using (SqlDataReader reader = installDbCommand.ExecuteReader())
                                    using (SqlBulkCopy bulkCopy = new SqlBulkCopy(connection, SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.TableLock, tx))
                                    {
                                        bulkCopy.BulkCopyTimeout = Constants.COMMAND_TIMEOUT;
                                        // With streaming, rows are pulled from the reader as they
                                        // are written instead of being loaded into memory first.
                                        // NotifyAfter raises the progress handler once per
                                        // BATCH_SIZE rows.
                                        bulkCopy.EnableStreaming = true;
                                        bulkCopy.BatchSize = Constants.BATCH_SIZE;
                                        bulkCopy.NotifyAfter = Constants.BATCH_SIZE;
                                        bulkCopy.SqlRowsCopied += new SqlRowsCopiedEventHandler(BulkCopy_SqlRowsCopied);

                                        LoggerUtils.WriteInConsoleWithAppHeader(String.Format(Singleton<LRS>.Instance["dblBulkLoadProcessing", "#Loading '{0}' data table ..."], table));

                                        bulkCopy.DestinationTableName = table;
                                        bulkCopy.WriteToServer(reader);

                                        LoggerUtils.WriteInConsoleWithAppHeader(String.Format(Singleton<LRS>.Instance["dblBulkLoadDone", "#Loading '{0}' data table completed."], table));

                                        // Removing the handler works because delegates for the
                                        // same static method compare equal. Without it, handlers
                                        // would pile up only on this instance, which is disposed
                                        // anyway.
                                        bulkCopy.SqlRowsCopied -= new SqlRowsCopiedEventHandler(BulkCopy_SqlRowsCopied);
                                    }
                                }

                                LoggerUtils.WriteInConsoleWithAppHeader(Singleton<LRS>.Instance["dblFinalizingDBCfg", "#Finalizing ... updating database configuration."]);


                                command.CommandText = "SELECT COUNT(*) FROM dbo.DbConfig";

                                // dbconfig was not emptied, so an existing row only gets its
                                // default language changed. If the table is empty, a row is
                                // inserted without a column list, so dbconfig must have exactly
                                // these two columns in this order.
                                if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                                {
                                    command.CommandText = string.Format(@"UPDATE dbo.DbConfig SET deflang = {0}", language);
                                    command.ExecuteNonQuery();
                                }
                                else
                                {
                                    command.CommandText = string.Format(@"INSERT INTO dbo.DbConfig VALUES({0},{1})", 50001, language);
                                    command.ExecuteNonQuery();
                                }

                                command.CommandText = "SELECT COUNT(*) FROM dbo.Paths";

                                // Adds a trailing separator so that the plain concatenation below
                                // gives folder\file. For example "D:\Std" becomes "D:\Std\".
                                if (!stdPartsFolder.EndsWith(@"\"))
                                {
                                    stdPartsFolder += @"\";
                                }

                                // When paths is among the listed tables, the delete loop has
                                // emptied it, so exactly one row is inserted. That gives the
                                // scalar subqueries below a single value.
                                if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                                {
                                    command.CommandText = @"UPDATE dbo.paths SET path = @path";
                                    command.Parameters.AddWithValue("@path", stdPartsFolder);
                                    command.ExecuteNonQuery();
                                }
                                else
                                {
                                    command.CommandText = @"INSERT INTO dbo.Paths VALUES(@path,'-1',-1)";
                                    command.Parameters.AddWithValue("@path", stdPartsFolder);
                                    command.ExecuteNonQuery();
                                }
                                // Cleared so that @path is not still attached to the plain UPDATE
                                // statements that follow.
                                command.Parameters.Clear();

                                LoggerUtils.WriteInConsoleWithAppHeader(Singleton<LRS>.Instance["dblFinalizingFilePaths", "#Finalizing ... updating documents file paths."]);

                                // Reverses the stripping done during the install load. Example:
                                // path 'D:\Std\' and filePath 'a\b.prt' give 'D:\Std\a\b.prt'.
                                command.CommandText = @"UPDATE documents SET filePath = (select path from paths) + '' + filePath from documents";
                                command.ExecuteNonQuery();

                                LoggerUtils.WriteInConsoleWithAppHeader(Singleton<LRS>.Instance["dblFinalizingSrcFilePaths", "#Finalizing ... updating documenats source file paths."]);

                                // Source paths equal to '#' keep that value, matching the rows
                                // skipped when the prefix was removed.
                                command.CommandText = @"UPDATE documents SET sourcefilepath = (select path from paths) + '' + sourcefilepath from documents where sourcefilepath not in ('#')";
                                command.ExecuteNonQuery();
                            }

                            LoggerUtils.WriteInConsoleWithAppHeader(Singleton<LRS>.Instance["dblFinalizingCommitting", "#Finalizing... committing."]);
                            // Reached only when every delete, copy and update has succeeded. Any
                            // exception before this point leaves tx to be rolled back in finally.
                            tx.Commit();
                        }
                    }
                }
            }
            finally
            {
                // tx stays null on the early return or the not-empty exception, so nothing needs
                // disposing in those cases.
                if (tx != null)
                {
                    tx.Dispose();
                }
            }
        }

        /// <summary>
        /// Returns true only when both Documents and Categories have zero rows, checking Documents
        /// first and stopping at the first count above zero. If Get_Connection does not give a
        /// SqlConnection, the result is false, not true. The connection is disposed here.
        /// </summary>
        public static bool IsDbEmpty()
        {
            var tobj = SMAP6.Base.DB.Administrative.Get_Connection();
            SqlConnection connection = tobj as SqlConnection;
            if (connection == null)
            {
                return false;
            }

            using (connection)
            {
                using (var command = new SqlCommand(@"SELECT COUNT(*) FROM dbo.Documents", connection))
                {
                    if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                    {
                        return false;
                    }

                    command.CommandText = @"SELECT COUNT(*) FROM dbo.Categories";

                    if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Tests the integrated-security connection first so that a failure arrives as
        /// TransformException. It then applies the same two counts as the overload above on its own
        /// connection.
        /// </summary>
        public static bool IsDbEmpty(string stdHostName, string stdDbName)
        {
            DBUtils.TestSqlServerDbConnection(stdHostName, stdDbName);

            using (var connection = new SqlConnection("Data Source=" + stdHostName + ";Initial Catalog=" + stdDbName + ";Integrated Security=true"))
            {
                connection.Open();

                using (var command = new SqlCommand(@"SELECT COUNT(*) FROM dbo.Documents", connection))
                {
                    if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                    {
                        return false;
                    }

                    command.CommandText = @"SELECT COUNT(*) FROM dbo.Categories";

                    if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns an empty string when the list is null, which leaves the query unfiltered.
        /// Otherwise it returns " WHERE id_norm IN(1,2)" for [1,2]. A non-null list always adds the
        /// clause, even an empty one.
        /// </summary>
        private static void CheckAddByIdNormClause(List<int> includeIdNomrs, out string inClause)
        {
            inClause = "";
            StringBuilder whereClause = new StringBuilder();
            if (includeIdNomrs != null)
            {
                whereClause.Append(" WHERE id_norm IN(");
                whereClause.Append(String.Join(",", includeIdNomrs.ToArray()));
                whereClause.Append(")");
            }

            inClause = whereClause.ToString();
        }

        /// <summary>
        /// Builds the clause from either or both lists, joining them with AND. Example: scatalog
        /// [3,5] and id_norm [10] give " WHERE scatalog IN(3,5) AND  id_norm IN(10)". If both are
        /// null, the result is empty.
        /// </summary>
        private static void CheckAddBySCatalogIdNormClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause)
        {
            inClause = "";
            StringBuilder whereClause = new StringBuilder();
            if (includeSCatalog != null)
            {
                whereClause.Append(" WHERE scatalog IN(");
                whereClause.Append(String.Join(",", includeSCatalog.ToArray()));
                whereClause.Append(")");
            }
            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                    whereClause.Append(" AND ");
                else
                    whereClause.Append(" WHERE ");

                whereClause.Append(" id_norm IN(");
                whereClause.Append(String.Join(",", includeIdNomrs.ToArray()));
                whereClause.Append(")");
            }

            inClause = whereClause.ToString();
        }

        /// <summary>
        /// Wraps the conditions in a subquery on categories. columnsClauseToSelect must open
        /// exactly one parenthesis, because a single ")" is added at the end. Example: [3,5], null
        /// and "CatGUID IN( SELECT aguid" give " WHERE CatGUID IN( SELECT aguid FROM categories
        /// WHERE scatalog IN(3,5))". If both lists are null, the result is empty.
        /// </summary>
        private static void CheckAddBySCatalogIdNormUsingCategoriesClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause, string columnsClauseToSelect, bool replaceWhereByAndClause = false)
        {
            inClause = "";
            StringBuilder whereClause = new StringBuilder();            

            if (includeSCatalog != null || includeIdNomrs != null)
            {
                if (replaceWhereByAndClause)
                {
                    whereClause.Append(" AND ");    
                }
                else
                {
                    whereClause.Append(" WHERE ");    
                }

                whereClause.Append(columnsClauseToSelect);
                whereClause.Append(" FROM categories WHERE");
            }

            if (includeSCatalog != null)
            {
                whereClause.Append(" scatalog IN(");
                whereClause.Append(String.Join(",", includeSCatalog.ToArray()));
                whereClause.Append(")");
            }

            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                    whereClause.Append(" AND ");

                whereClause.Append(" id_norm IN (");
                whereClause.Append(String.Join(",", includeIdNomrs.ToArray()));
                whereClause.Append(")");
            }

            // The length is non-zero only when the prefix above was written, that is, when at
            // least one list is non-null. Only then is the closing parenthesis needed.
            if (whereClause.Length > 0)
            {
                whereClause.Append(")");    
            }
            
            inClause = whereClause.ToString();
        }

        /// <summary>
        /// Like the categories version, but goes through documents and then categories, so two
        /// parentheses are closed at the end. Example: [3], null and "id_doc IN( SELECT id_doc"
        /// give " WHERE id_doc IN( SELECT id_doc FROM documents WHERE id_cat IN (SELECT id_cat FROM
        /// categories WHERE scatalog IN(3)))".
        /// </summary>
        private static void CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause, string columnsClauseToSelect, bool replaceWhereByAndClause = false)
        {
            inClause = "";
            StringBuilder whereClause = new StringBuilder();

            if (includeSCatalog != null || includeIdNomrs != null)
            {
                if (replaceWhereByAndClause)
                {
                    whereClause.Append(" AND ");    
                }
                else
                {
                    whereClause.Append(" WHERE ");    
                }

                whereClause.Append(columnsClauseToSelect);
                whereClause.Append(" FROM documents WHERE id_cat IN (SELECT id_cat FROM categories WHERE");
            }

            if (includeSCatalog != null)
            {
                whereClause.Append(" scatalog IN(");
                whereClause.Append(String.Join(",", includeSCatalog.ToArray()));
                whereClause.Append(")");
            }

            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                    whereClause.Append(" AND ");

                whereClause.Append(" id_norm IN (");
                whereClause.Append(String.Join(",", includeIdNomrs.ToArray()));
                whereClause.Append(")");
            }

            if (whereClause.Length > 0)
            {
                whereClause.Append("))");    
            }
            
            inClause = whereClause.ToString();
        }

        /// <summary>
        /// RowsCopied counts rows for the current bulk copy operation only. The table name comes
        /// from the static _tbl, which the load loop sets before each copy.
        /// </summary>
        private static void BulkCopy_SqlRowsCopied(object sender, SqlRowsCopiedEventArgs e)
        {
            LoggerUtils.WriteInConsoleWithAppHeader(String.Format(Singleton<LRS>.Instance["dblBulkLoadProcessingWithRows", "#Loading '{0}' data table - processed rows: '{1}' ..."], _tbl, e.RowsCopied.ToString()));
        }

        /// <summary>
        /// db_id returns NULL for an unknown name, so ExecuteScalar yields DBNull, ToString gives
        /// "", TryParse fails and dbcnt stays 0, and nothing is detached. For an existing database,
        /// it is first set offline with immediate rollback, which ends other sessions and rolls
        /// back their open work, and is then detached.
        /// </summary>
        private static void DetachInstallDbIfExistsByName(SqlConnection connection, string dbName)
        {
            using (SqlCommand checkDbExistsCommand = new SqlCommand("SELECT db_id(@dbName)", connection))
            {
                checkDbExistsCommand.Parameters.AddWithValue("@dbName", (object)dbName ?? DBNull.Value);
                int dbcnt;
                int.TryParse(checkDbExistsCommand.ExecuteScalar().ToString(), out dbcnt);
                if (dbcnt > 0)
                {
                    // A database name cannot be a parameter in ALTER DATABASE, so it is
                    // bracket-quoted with any "]" doubled. The detach call below can take it as a
                    // parameter.
                    checkDbExistsCommand.CommandText = "ALTER DATABASE [" + dbName.Replace("]", "]]") + "] SET OFFLINE WITH ROLLBACK IMMEDIATE";
                    checkDbExistsCommand.ExecuteNonQuery();
                    checkDbExistsCommand.CommandText = "exec sp_detach_db @dbName";
                    checkDbExistsCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Each file is removed only if it exists, so a first run with an empty folder passes
        /// through without error.
        /// </summary>
        private static void DeleteInstallDbIfInPath(string folderName, string mdfFile, string ldfFile)
        {
            string mdfCombined = Path.Combine(folderName, mdfFile);
            if (File.Exists(mdfCombined))
            {
                File.Delete(mdfCombined);
            }

            string ldfCombined = Path.Combine(folderName, ldfFile);
            if (File.Exists(ldfCombined))
            {
                File.Delete(ldfCombined);
            }
        }

        /// <summary>
        /// Runs the index script on a by-name connection with the long command timeout. It is
        /// called only at the end of the install load, once all rows are in place.
        /// </summary>
        private static void CreateInstallDbIndexes()
        {
            using (SqlConnection connection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V17_00")))
            {
                if (connection == null) { throw new TransformException("localdb: connection == null"); }
                connection.Open();

                using (SqlCommand command = new SqlCommand(Properties.Resource.CREATE_INSTALL_DB_INDEXES, connection))
                {
                    command.CommandTimeout = Constants.COMMAND_TIMEOUT;

                    if (command == null) { throw new TransformException("localdb: command == null"); }
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
