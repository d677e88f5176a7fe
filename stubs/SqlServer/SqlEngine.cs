// Stands in for SQL Server's query engine for one session: runs the statements of a batch or sp_executesql call on the
// session's database (a SQLite file), answers the catalog views and system procedures the project calls, keeps the
// session's transaction and takes SqlBulkCopy's rows.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    /// <summary>Where a result column comes from (for identity flags and browse-mode key information).</summary>
    internal sealed class Origin
    {
        public bool Base;
        public bool Identity;
        public bool Key;
        public string Table;
        public string Column;
    }

    internal sealed class SqlEngine : IDisposable
    {
        private static long s_transactions;

        private readonly TdsSession _tds;
        private readonly Catalog _catalog;
        private readonly Dictionary<string, Origin[]> _origins = new Dictionary<string, Origin[]>();
        private SqliteConnection _conn;
        private Catalog.Database _db;
        private Catalog.Database _loginDb;
        private long _transaction;
        private bool _fmtOnly;
        private bool _browse;
        private string _bulkTable;
        private byte _doneToken = 0xFD;

        public bool SysViewsUsed;
        public long LastCount;

        public SqlEngine(TdsSession tds, Catalog catalog)
        {
            _tds = tds;
            _catalog = catalog;
        }

        public string DatabaseName => _db.Name;
        public bool InTransaction => _transaction != 0;

        // ---- session ----

        /// <summary>Opens the login's database: AttachDbFilename, Initial Catalog (a name or an .mdf path) or master.</summary>
        public void Login(string database, string attachFile)
        {
            Catalog.Database db;
            if (!string.IsNullOrEmpty(attachFile))
            {
                db = _catalog.Attach(string.IsNullOrEmpty(database) ? attachFile : database, attachFile);
            }
            else
            {
                db = Resolve(string.IsNullOrEmpty(database) ? "master" : database)
                    ?? throw new SqlError(4060, "Cannot open database \"" + database + "\" requested by the login. The login failed.", 11);
            }
            Use(db);
            _loginDb = db;
        }

        private Catalog.Database Resolve(string name)
        {
            Catalog.Database db = _catalog.Find(name);
            if (db == null && name.EndsWith(".mdf", StringComparison.OrdinalIgnoreCase) && File.Exists(Catalog.LocalPath(name)))
            {
                db = _catalog.Attach(name, name);
            }
            return db;
        }

        /// <summary>A pooled connection is handed out again: its transaction and database are reset.</summary>
        public void Reset()
        {
            if (InTransaction)
            {
                Run("ROLLBACK");
                _transaction = 0;
            }
            _fmtOnly = false;
            _browse = false;
            if (_db != _loginDb && _catalog.Find(_loginDb.Name) != null)
            {
                Use(_loginDb);
            }
        }

        private void Use(Catalog.Database db)
        {
            if (InTransaction)
            {
                throw new SqlError(3906, "Cannot change the database inside a transaction.");
            }
            if (db.Id != 1 && !File.Exists(db.FilePath))
            {
                throw new SqlError(5120, "Unable to open the physical file \"" + db.PhysicalName + "\".");
            }
            _conn?.Dispose();
            _conn = null;
            var conn = new SqliteConnection("Data Source=" + db.FilePath + ";Pooling=False;Default Timeout=60");
            conn.Open();
            conn.CreateFunction<object, object>("tsql_len", s => s is string str ? str.TrimEnd(' ').Length : s is DBNull || s == null ? (object)DBNull.Value : Convert.ToString(s).Length);
            conn.CreateFunction<object, object, object>("tsql_left", (s, n) => s is DBNull || n is DBNull ? DBNull.Value : (object)Left(Convert.ToString(s), Convert.ToInt32(n)));
            conn.CreateFunction<object, object, object>("tsql_right", (s, n) => s is DBNull || n is DBNull ? DBNull.Value : (object)Right(Convert.ToString(s), Convert.ToInt32(n)));
            conn.CreateFunction("getdate", () => TdsSession.FormatDateTime(DateTime.Now), false);
            conn.CreateFunction("getutcdate", () => TdsSession.FormatDateTime(DateTime.UtcNow), false);
            conn.CreateFunction("newid", () => Guid.NewGuid().ToString("D").ToUpperInvariant(), false);
            conn.CreateFunction<object, object>("db_id", n => (object)_catalog.Find(n is DBNull ? _db.Name : Convert.ToString(n))?.Id ?? DBNull.Value, false);
            conn.CreateFunction("db_id", () => _db.Id, false);
            conn.CreateFunction("db_name", () => _db.Name, false);
            conn.CreateFunction<string, string>("tsql_objname", TSql.ObjectName);
            conn.CreateFunction<string, string, long?>("charindex", (find, within) => find == null || within == null ? (long?)null : within.IndexOf(find, StringComparison.OrdinalIgnoreCase) + 1);
            _conn = conn;
            _db = db;
            // In these views object_id is the table's SQLite root page number, and sys_indexes
            // calls every index NONCLUSTERED. SQL Server takes its object ids and index types from
            // its own catalog.
            Run("PRAGMA foreign_keys=OFF;"
                + "CREATE TEMP TABLE sys_databases(name nvarchar COLLATE NOCASE, database_id int, state_desc nvarchar);"
                + "CREATE TEMP TABLE sys_database_files(db nvarchar COLLATE NOCASE, file_id int, name nvarchar, physical_name nvarchar, type int, type_desc nvarchar);"
                + "CREATE TEMP VIEW sys_tables AS SELECT name, rootpage AS object_id, 'U' AS type, 'USER_TABLE' AS type_desc FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%';"
                + "CREATE TEMP VIEW sys_objects AS SELECT name, rootpage AS object_id, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS type FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite_%';"
                + "CREATE TEMP VIEW sys_indexes AS SELECT t.rootpage AS object_id, i.name AS name, 'NONCLUSTERED' AS type_desc FROM main.sqlite_master i JOIN main.sqlite_master t ON t.type = 'table' AND t.name = i.tbl_name WHERE i.type = 'index';"
                + "CREATE TEMP VIEW sys_columns AS SELECT m.rootpage AS object_id, p.name AS name, p.cid + 1 AS column_id FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite_%';"
                + "CREATE TEMP VIEW information_schema_columns AS SELECT db_name() AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, "
                + "lower(CASE WHEN instr(p.type, '(') > 0 THEN substr(p.type, 1, instr(p.type, '(') - 1) ELSE p.type END) AS DATA_TYPE, CASE p.\"notnull\" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE "
                + "FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite_%';"
                + "CREATE TEMP VIEW information_schema_tables AS SELECT db_name() AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite_%';");
        }

        private static string Left(string s, int n) => s.Substring(0, Math.Max(0, Math.Min(n, s.Length)));
        private static string Right(string s, int n) => s.Substring(s.Length - Math.Max(0, Math.Min(n, s.Length)));

        public void Dispose()
        {
            _conn?.Dispose();
        }

        // ---- transactions ----

        public void Begin()
        {
            // Opening a transaction while one is already open gives error 8509 in this stub. SQL
            // Server instead nests BEGIN TRANSACTION and raises @@TRANCOUNT.
            if (InTransaction)
            {
                throw new SqlError(8509, "A transaction is already open on this session.");
            }
            Run("BEGIN");
            _transaction = Interlocked.Increment(ref s_transactions);
            _tds.WriteTransactionChange(8, _transaction);
        }

        public void Commit()
        {
            if (!InTransaction)
            {
                throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            }
            Run("COMMIT");
            _tds.WriteTransactionChange(9, _transaction);
            _transaction = 0;
        }

        public void Rollback()
        {
            if (!InTransaction)
            {
                throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            }
            Run("ROLLBACK");
            _tds.WriteTransactionChange(10, _transaction);
            _transaction = 0;
        }

        // ---- statements ----

        /// <summary>Runs a batch (or sp_executesql's statement); each statement ends with a DONE (DONEINPROC in RPC).</summary>
        public void Execute(string sql, IDictionary<string, object> parameters, bool rpc)
        {
            _doneToken = rpc ? (byte)0xFF : (byte)0xFD;
            var lowered = parameters.ToDictionary(p => p.Key.ToLowerInvariant(), p => p.Value);
            foreach (List<Tok> statement in TSql.Split(TSql.Lex(sql)))
            {
                Statement(statement, lowered);
            }
        }

        /// <summary>An RPC that names a procedure (CommandType.StoredProcedure).</summary>
        public void ExecuteProcedure(string name, List<KeyValuePair<string, object>> values)
        {
            _doneToken = 0xFF;
            Procedure(TSql.ObjectName(name), values.Select(v => v.Value).ToList());
        }

        private void Done(bool counted, long count, bool select = false)
        {
            _tds.WriteDone(_doneToken, 0x01 | (counted ? 0x10 : 0), counted ? count : 0, select);
        }

        private void Statement(List<Tok> s, Dictionary<string, object> parameters)
        {
            switch (s[0].Upper)
            {
                case "CREATE":
                    Create(s, parameters);
                    break;
                case "DROP":
                    if (s.Count > 2 && s[1].Is("DATABASE"))
                    {
                        if (s[2].Text.Equals(_db.Name, StringComparison.OrdinalIgnoreCase))
                        {
                            throw new SqlError(3702, "Cannot drop database \"" + s[2].Text + "\" because it is currently in use.");
                        }
                        _catalog.Detach(s[2].Text, true);
                        Done(false, 0);
                    }
                    else
                    {
                        List<Tok> t = TSql.Translate(s, this, parameters);
                        int on = s[1].Is("INDEX") ? TSql.Find(t, 2, "ON") : -1;
                        if (on > 0)
                        {
                            t = t.GetRange(0, on); // DROP INDEX ix ON t
                        }
                        else if (s[1].Is("INDEX") && t.Count > 4 && t[3].IsOp("."))
                        {
                            t = new List<Tok> { t[0], t[1], t[4] }; // DROP INDEX t.ix
                        }
                        Query(t, parameters);
                    }
                    break;
                case "ALTER":
                    // Here every ALTER DATABASE, and every ALTER that has CONSTRAINT or NOCHECK
                    // anywhere among its tokens, is answered with a bare DONE and changes nothing.
                    // SQL Server applies the option or the constraint.
                    if (s.Count > 1 && s[1].Is("DATABASE") || s.Any(k => k.Is("CONSTRAINT") || k.Is("NOCHECK")))
                    {
                        Done(false, 0); // SET OFFLINE / ONLINE, options, constraints: nothing to do here
                    }
                    else
                    {
                        Query(TSql.Translate(s, this, parameters), parameters);
                    }
                    break;
                case "EXEC":
                case "EXECUTE":
                    Exec(s, parameters);
                    break;
                // Only SET FMTONLY and SET NO_BROWSETABLE change anything in this stub. Every
                // other SET option, NOCOUNT among them, is accepted and ignored, while SQL Server
                // applies it.
                case "SET":
                    if (s.Count > 1 && s[1].Kind == TK.Param)
                    {
                        // Assigning a variable with SET fails with error 137 here. SQL Server
                        // assigns any variable declared earlier in the batch.
                        throw new SqlError(137, "Variables are not supported by this server: \"" + s[1].Text + "\".", 15);
                    }
                    if (s.Count > 2 && s[1].Is("FMTONLY"))
                    {
                        _fmtOnly = s[2].Is("ON");
                    }
                    else if (s.Count > 2 && s[1].Is("NO_BROWSETABLE"))
                    {
                        _browse = s[2].Is("ON");
                    }
                    break;
                case "IF":
                    If(s, parameters);
                    break;
                case "BEGIN":
                    if (s.Count > 1 && (s[1].Is("TRAN") || s[1].Is("TRANSACTION")))
                    {
                        Begin();
                        Done(false, 0);
                    }
                    else
                    {
                        foreach (List<Tok> inner in TSql.Split(s.GetRange(1, s.Count - 2)))
                        {
                            Statement(inner, parameters);
                        }
                    }
                    break;
                case "COMMIT":
                    Commit();
                    Done(false, 0);
                    break;
                case "ROLLBACK":
                    Rollback();
                    Done(false, 0);
                    break;
                case "USE":
                    Catalog.Database db = Resolve(s[1].Text) ?? throw new SqlError(911, "Database '" + s[1].Text + "' does not exist. Make sure that the name is entered correctly.");
                    string old = _db.Name;
                    Use(db);
                    _tds.WriteEnvChange(1, db.Name, old);
                    Done(false, 0);
                    break;
                case "TRUNCATE":
                    Query(TSql.Translate(TSql.Lex("DELETE FROM").Concat(s.Skip(2)).ToList(), this, parameters), parameters);
                    break;
                case "PRINT":
                    // PRINT is dropped and nothing is sent for it. SQL Server returns the printed
                    // text to the client as an informational message.
                    break;
                case "DECLARE":
                    // DECLARE always fails with error 137 in this stub. In SQL Server, DECLARE
                    // creates a local variable for the batch.
                    throw new SqlError(137, "Variables are not supported by this server.", 15);
                case "INSERT":
                    if (s.Count > 2 && s[1].Is("BULK"))
                    {
                        _bulkTable = TSql.ObjectName(TSql.Render(s.Skip(2).TakeWhile(k => !k.IsOp("("))));
                        Done(false, 0);
                        break;
                    }
                    goto default;
                default:
                    Query(TSql.Translate(s, this, parameters), parameters);
                    break;
            }
        }

        private void Create(List<Tok> s, Dictionary<string, object> parameters)
        {
            int kind = s.Count > 1 && s[1].Is("UNIQUE") ? 2 : 1;
            if (s.Count > kind && (s[kind].Is("CLUSTERED") || s[kind].Is("NONCLUSTERED")))
            {
                kind++;
            }
            switch (s.Count > kind ? s[kind].Upper : "")
            {
                case "DATABASE":
                    int file = s.FindIndex(k => k.Is("FILENAME"));
                    _catalog.Create(s[2].Text, file > 0 ? s[file + 2].Text : null);
                    Done(false, 0);
                    break;
                case "TABLE":
                    Query(TSql.CreateTable(TSql.Translate(s, this, parameters)), parameters);
                    break;
                case "INDEX":
                    Query(TSql.CreateIndex(TSql.Translate(s, this, parameters)), parameters);
                    break;
                case "VIEW":
                    Query(TSql.Translate(s, this, parameters), parameters);
                    break;
                // CREATE forms other than DATABASE, TABLE, INDEX and VIEW, such as PROCEDURE,
                // FUNCTION or TRIGGER, fail with error 156 here. SQL Server creates those objects.
                default:
                    throw new SqlError(156, "CREATE " + (s.Count > kind ? s[kind].Text : "") + " is not supported by this server.", 15);
            }
        }

        /// <summary>IF condition statement [ELSE statement]; a statement may be a BEGIN .. END block.</summary>
        private void If(List<Tok> s, Dictionary<string, object> parameters)
        {
            int body = -1, depth = 0;
            for (int i = 1; i < s.Count && body < 0; i++)
            {
                if (s[i].IsOp("(")) { depth++; }
                else if (s[i].IsOp(")")) { depth--; }
                else if (depth == 0 && new[] { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "SET", "BEGIN", "COMMIT", "ROLLBACK", "PRINT", "TRUNCATE" }.Contains(s[i].Upper))
                {
                    body = i;
                }
            }
            if (body < 0)
            {
                throw new SqlError(102, "Incorrect syntax near the end of the IF statement.", 15);
            }
            List<Tok> condition = TSql.Lex("SELECT CASE WHEN").Concat(s.GetRange(1, body - 1)).Concat(TSql.Lex("THEN 1 ELSE 0 END")).ToList();
            int elseAt = FindElse(s, body);
            bool yes = Scalar(TSql.Translate(condition, this, parameters), parameters) == 1;
            List<Tok> chosen = yes ? s.GetRange(body, (elseAt < 0 ? s.Count : elseAt) - body) : elseAt < 0 ? null : s.GetRange(elseAt + 1, s.Count - elseAt - 1);
            if (chosen != null)
            {
                foreach (List<Tok> inner in TSql.Split(chosen))
                {
                    Statement(inner, parameters);
                }
            }
        }

        private static int FindElse(List<Tok> s, int from)
        {
            int depth = 0, block = 0;
            for (int i = from; i < s.Count; i++)
            {
                if (s[i].IsOp("(")) { depth++; }
                else if (s[i].IsOp(")")) { depth--; }
                else if (s[i].Is("CASE") || (s[i].Is("BEGIN") && !(i + 1 < s.Count && (s[i + 1].Is("TRAN") || s[i + 1].Is("TRANSACTION"))))) { block++; }
                else if (s[i].Is("END")) { block--; }
                else if (depth == 0 && block == 0 && s[i].Is("ELSE")) { return i; }
            }
            return -1;
        }

        private void Exec(List<Tok> s, Dictionary<string, object> parameters)
        {
            int i = 1;
            string name = null;
            while (i < s.Count && (s[i].IsName || s[i].IsOp(".")))
            {
                if (s[i].IsName) { name = s[i].Text; }
                i++;
            }
            var values = new List<object>();
            var arg = new List<Tok>();
            for (; i <= s.Count; i++)
            {
                if (i == s.Count || s[i].IsOp(","))
                {
                    if (arg.Count > 2 && arg[0].Kind == TK.Param && arg[1].IsOp("="))
                    {
                        arg.RemoveRange(0, 2);
                    }
                    if (arg.Count > 0)
                    {
                        values.Add(arg[0].Kind == TK.Param ? (parameters.TryGetValue(arg[0].Text, out object v) ? v : null)
                            : arg[0].Kind == TK.Str || arg[0].Kind == TK.Quoted ? arg[0].Text
                            : arg[0].Is("NULL") ? null
                            : arg[0].Kind == TK.Num ? double.Parse(arg[0].Text, System.Globalization.CultureInfo.InvariantCulture) : (object)arg[0].Text);
                    }
                    arg.Clear();
                }
                else
                {
                    arg.Add(s[i]);
                }
            }
            Procedure(name, values);
        }

        private void Procedure(string name, List<object> values)
        {
            switch ((name ?? "").ToLowerInvariant())
            {
                case "sp_detach_db":
                    _catalog.Detach(Convert.ToString(values.FirstOrDefault()), false);
                    Done(false, 0);
                    break;
                case "sp_tablecollations_100":
                case "sp_tablecollations_90":
                case "sp_tablecollations":
                    TableCollations(TSql.ObjectName(Convert.ToString(values.FirstOrDefault())));
                    break;
                // Any procedure other than sp_detach_db and the sp_tablecollations variants fails
                // with error 2812 in this stub, including system procedures that SQL Server
                // provides.
                default:
                    throw new SqlError(2812, "Could not find stored procedure '" + name + "'.");
            }
        }

        /// <summary>What SqlBulkCopy asks of the destination table: one row per column with its collation.</summary>
        private void TableCollations(string table)
        {
            var columns = new List<Column>
            {
                new Column { Name = "colid", Kind = ColKind.Int },
                new Column { Name = "name", Kind = ColKind.NVarChar },
                new Column { Name = "tds_collation", Kind = ColKind.VarBinary },
                new Column { Name = "collation_name", Kind = ColKind.NVarChar },
            };
            _tds.WriteColumns(columns);
            long rows = 0;
            using (SqliteCommand cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT cid, name, type FROM pragma_table_info(@t)";
                cmd.Parameters.AddWithValue("@t", table);
                using (SqliteDataReader r = cmd.ExecuteReader())
                {
                    while (r.Read())
                    {
                        bool text = FromDeclared(r.GetString(2)) == ColKind.NVarChar;
                        // Every text column is reported with the same fixed collation, and every
                        // other column with none. SQL Server reports each column's own collation.
                        _tds.WriteRow(columns, new object[] { r.GetInt64(0) + 1, r.GetString(1), text ? new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 } : null, text ? "SQL_Latin1_General_CP1_CI_AS" : null });
                        rows++;
                    }
                }
            }
            Done(true, rows, true);
        }

        /// <summary>The rows of one bulk-load message go into the table named by the INSERT BULK before it.</summary>
        public void BulkInsert(List<string> names, IEnumerable<object[]> rows)
        {
            if (_bulkTable == null)
            {
                throw new SqlError(4804, "A bulk load must follow an INSERT BULK statement.");
            }
            bool own = !InTransaction;
            if (own)
            {
                Run("BEGIN");
            }
            try
            {
                long count = 0;
                using (SqliteCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO \"" + _bulkTable.Replace("\"", "\"\"") + "\" (" + string.Join(", ", names.Select(n => "\"" + n.Replace("\"", "\"\"") + "\""))
                        + ") VALUES (" + string.Join(", ", names.Select((n, i) => "@p" + i)) + ")";
                    for (int i = 0; i < names.Count; i++)
                    {
                        cmd.Parameters.Add(new SqliteParameter("@p" + i, DBNull.Value));
                    }
                    foreach (object[] row in rows)
                    {
                        for (int i = 0; i < row.Length; i++)
                        {
                            cmd.Parameters[i].Value = row[i] ?? DBNull.Value;
                        }
                        cmd.ExecuteNonQuery();
                        count++;
                    }
                }
                if (own)
                {
                    Run("COMMIT");
                }
                LastCount = count;
            }
            catch
            {
                if (own)
                {
                    Run("ROLLBACK");
                }
                throw;
            }
        }

        // ---- running SQLite ----

        private void Run(string sql)
        {
            using (SqliteCommand cmd = _conn.CreateCommand())
            {
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
            }
        }

        private SqliteCommand Command(List<Tok> t, Dictionary<string, object> parameters)
        {
            if (SysViewsUsed)
            {
                RefreshSysTables();
                SysViewsUsed = false;
            }
            SqliteCommand cmd = _conn.CreateCommand();
            cmd.CommandText = TSql.Render(t);
            foreach (Tok k in t.Where(k => k.Kind == TK.Param).GroupBy(k => k.Text).Select(g => g.First()))
            {
                if (!parameters.TryGetValue(k.Text, out object value))
                {
                    throw new SqlError(137, "Must declare the scalar variable \"" + k.Text + "\".", 15);
                }
                cmd.Parameters.AddWithValue(k.Text, value ?? DBNull.Value);
            }
            return cmd;
        }

        private long Scalar(List<Tok> t, Dictionary<string, object> parameters)
        {
            using (SqliteCommand cmd = Command(t, parameters))
            {
                return Convert.ToInt64(cmd.ExecuteScalar());
            }
        }

        private void RefreshSysTables()
        {
            Run("DELETE FROM sys_databases; DELETE FROM sys_database_files;");
            foreach (Catalog.Database db in _catalog.All())
            {
                using (SqliteCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO sys_databases VALUES (@n, @id, 'ONLINE'); INSERT INTO sys_database_files VALUES (@n, 1, @n, @p, 0, 'ROWS')";
                    cmd.Parameters.AddWithValue("@n", db.Name);
                    cmd.Parameters.AddWithValue("@id", db.Id);
                    cmd.Parameters.AddWithValue("@p", db.PhysicalName);
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>Runs one statement; a result set goes out as COLMETADATA and ROWs (only the metadata under FMTONLY).</summary>
        private void Query(List<Tok> t, Dictionary<string, object> parameters)
        {
            using (SqliteCommand cmd = Command(t, parameters))
            using (SqliteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.FieldCount == 0)
                {
                    LastCount = reader.RecordsAffected;
                    Done(reader.RecordsAffected >= 0, reader.RecordsAffected);
                    return;
                }

                bool hasRow = !_fmtOnly && reader.Read();
                if (!_origins.TryGetValue(cmd.CommandText, out Origin[] origins))
                {
                    origins = reader.GetSchemaTable().Rows.Cast<DataRow>().Select(r => new Origin
                    {
                        Base = !(r["IsAutoIncrement"] is DBNull),
                        Identity = r["IsAutoIncrement"] is bool b && b,
                        Key = r["IsKey"] is bool k && k,
                        Table = r["BaseTableName"] as string,
                        Column = r["BaseColumnName"] as string,
                    }).ToArray();
                    _origins[cmd.CommandText] = origins;
                }
                var columns = new List<Column>();
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    string declared = reader.GetDataTypeName(i);
                    string name = reader.GetName(i);
                    bool plain = origins[i].Base || !new[] { "INTEGER", "REAL", "TEXT", "BLOB" }.Contains(declared, StringComparer.OrdinalIgnoreCase);
                    ColKind kind = plain ? FromDeclared(declared) : hasRow ? FromValue(reader.GetValue(i)) : FromDeclared(declared == "BLOB" ? "TEXT" : declared);
                    if (!origins[i].Base && !System.Text.RegularExpressions.Regex.IsMatch(name, "^[A-Za-z_][A-Za-z0-9_ ]*$"))
                    {
                        name = ""; // an expression without a name, as SQL Server sends it
                    }
                    columns.Add(new Column { Name = name, Kind = kind, Identity = origins[i].Identity });
                }
                _tds.WriteColumns(columns);
                if (_browse)
                {
                    _tds.WriteBrowseInfo(columns, origins);
                }
                long rows = 0;
                if (hasRow)
                {
                    do
                    {
                        var values = new object[reader.FieldCount];
                        reader.GetValues(values);
                        _tds.WriteRow(columns, values);
                        rows++;
                    }
                    while (reader.Read());
                }
                Done(true, rows, true);
            }
        }

        private static ColKind FromDeclared(string declared)
        {
            string d = declared.ToLowerInvariant();
            if (d.Contains("uniqueidentifier")) { return ColKind.Guid; }
            if (d.Contains("bigint")) { return ColKind.BigInt; }
            if (d.Contains("smallint")) { return ColKind.SmallInt; }
            if (d.Contains("tinyint")) { return ColKind.TinyInt; }
            if (d.Contains("int")) { return ColKind.Int; }
            if (d == "bit") { return ColKind.Bit; }
            // decimal, numeric and money columns go out as float here, so their values arrive as
            // approximate doubles. SQL Server sends them as exact decimal or money types.
            if (d.Contains("float") || d.Contains("double") || d.Contains("decimal") || d.Contains("numeric") || d.Contains("money")) { return ColKind.Float; }
            if (d.Contains("real")) { return ColKind.Real; }
            if (d.Contains("date") || d.Contains("time")) { return ColKind.DateTime; }
            if (d.Contains("binary") || d.Contains("image") || d.Contains("blob")) { return ColKind.VarBinary; }
            return ColKind.NVarChar;
        }

        private static ColKind FromValue(object v)
        {
            switch (v)
            {
                case long l: return l >= int.MinValue && l <= int.MaxValue ? ColKind.Int : ColKind.BigInt;
                case double _: return ColKind.Float;
                case byte[] _: return ColKind.VarBinary;
                default: return ColKind.NVarChar;
            }
        }

        /// <summary>SQLite's errors in SQL Server's numbers, for the messages callers look for.</summary>
        public static SqlError MapError(SqliteException e)
        {
            string m = e.Message;
            int colon = m.IndexOf("': ", StringComparison.Ordinal);
            string detail = m.StartsWith("SQLite Error") && m.IndexOf('\'') > 0 ? m.Substring(m.IndexOf('\'') + 1).TrimEnd('.', '\'') : m;
            System.Text.RegularExpressions.Match match;
            if ((match = System.Text.RegularExpressions.Regex.Match(detail, "no such table: (?:main\\.)?(.+)")).Success)
            {
                return new SqlError(208, "Invalid object name '" + match.Groups[1].Value + "'.");
            }
            if ((match = System.Text.RegularExpressions.Regex.Match(detail, "no such column: (.+)")).Success)
            {
                return new SqlError(207, "Invalid column name '" + match.Groups[1].Value + "'.");
            }
            if ((match = System.Text.RegularExpressions.Regex.Match(detail, "(?:table|index) (\\S+) already exists")).Success)
            {
                return new SqlError(2714, "There is already an object named '" + match.Groups[1].Value.Trim('"') + "' in the database.");
            }
            if (detail.StartsWith("UNIQUE constraint failed"))
            {
                return new SqlError(2627, "Violation of UNIQUE KEY constraint. Cannot insert duplicate key. (" + detail + ")", 14);
            }
            if ((match = System.Text.RegularExpressions.Regex.Match(detail, "NOT NULL constraint failed: (\\w+)\\.(\\w+)")).Success)
            {
                return new SqlError(515, "Cannot insert the value NULL into column '" + match.Groups[2].Value + "', table '" + match.Groups[1].Value + "'; column does not allow nulls. INSERT fails.");
            }
            if (detail.Contains("syntax error"))
            {
                return new SqlError(102, "Incorrect syntax: " + detail, 15);
            }
            // An SQLite error that matches none of the patterns above comes back as number 50000
            // with SQLite's own text. In SQL Server, 50000 is the number given to messages raised
            // by user code with RAISERROR.
            return new SqlError(50000, detail);
        }
    }
}
