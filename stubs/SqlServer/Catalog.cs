// Stands in for SQL Server's list of databases (sys.databases, attach/detach): each database is one SQLite file,
// under the data folder by default or at the path given by CREATE DATABASE ... FILENAME or AttachDbFilename.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SqlServerStandIn
{
    internal sealed class Catalog
    {
        internal sealed class Database
        {
            public int Id;
            public string Name;
            public string PhysicalName; // as the client gave it
            public string FilePath => LocalPath(PhysicalName);
        }

        private readonly object _lock = new object();
        private readonly List<Database> _databases = new List<Database>();
        private readonly string _listFile;

        public string DataFolder { get; }

        public Catalog(string dataFolder)
        {
            DataFolder = dataFolder;
            Directory.CreateDirectory(dataFolder);
            _listFile = Path.Combine(dataFolder, "databases.txt");
            // Only master is listed. SQL Server also lists tempdb, model and msdb, with ids 2 to
            // 4. Those ids stay free here, because Add never gives an id below 5: with master
            // alone, max(4, 1) + 1 = 5.
            _databases.Add(new Database { Id = 1, Name = "master", PhysicalName = Path.Combine(dataFolder, "master.sqlite") });
            if (File.Exists(_listFile))
            {
                foreach (string line in File.ReadAllLines(_listFile))
                {
                    string[] parts = line.Split('\t');
                    if (parts.Length == 3)
                    {
                        _databases.Add(new Database { Id = int.Parse(parts[0]), Name = parts[1], PhysicalName = parts[2] });
                    }
                }
            }
        }

        /// <summary>Windows paths that the client sends (backslashes) are read as paths on this machine.</summary>
        public static string LocalPath(string physicalName) => Path.DirectorySeparatorChar == '/' ? physicalName.Replace('\\', '/') : physicalName;

        public List<Database> All()
        {
            lock (_lock) { return _databases.ToList(); }
        }

        public Database Find(string name)
        {
            lock (_lock) { return _databases.FirstOrDefault(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>CREATE DATABASE: the file goes to <paramref name="fileName"/> or to the data folder.</summary>
        public Database Create(string name, string fileName)
        {
            lock (_lock)
            {
                if (Find(name) != null)
                {
                    throw new SqlError(1801, "Database '" + name + "' already exists. Choose a different database name.");
                }
                string physical = fileName ?? Path.Combine(DataFolder, string.Concat(name.Select(c => Path.GetInvalidFileNameChars().Contains(c) ? '_' : c)) + ".sqlite");
                if (File.Exists(LocalPath(physical)))
                {
                    throw new SqlError(5170, "Cannot create file '" + physical + "' because it already exists. Change the file path or the file name, and retry the operation.");
                }
                string dir = Path.GetDirectoryName(LocalPath(physical));
                if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
                {
                    throw new SqlError(5133, "Directory lookup for the file \"" + physical + "\" failed.");
                }
                var db = Add(name, physical);
                using (var c = new Microsoft.Data.Sqlite.SqliteConnection("Data Source=" + db.FilePath + ";Pooling=False"))
                {
                    c.Open();
                    var cmd = c.CreateCommand();
                    cmd.CommandText = "PRAGMA journal_mode=WAL";
                    cmd.ExecuteNonQuery();
                }
                return db;
            }
        }

        /// <summary>AttachDbFilename, or a database named by its .mdf path: the file must exist.</summary>
        public Database Attach(string name, string physical)
        {
            lock (_lock)
            {
                Database db = Find(name);
                if (db != null)
                {
                    if (string.Equals(db.FilePath, LocalPath(physical), StringComparison.OrdinalIgnoreCase))
                    {
                        return db;
                    }
                    throw new SqlError(1801, "Database '" + name + "' already exists. Choose a different database name.");
                }
                if (!File.Exists(LocalPath(physical)))
                {
                    throw new SqlError(5120, "Unable to open the physical file \"" + physical + "\". Operating system error 2: \"2(The system cannot find the file specified.)\".");
                }
                return Add(name, physical);
            }
        }

        /// <summary>sp_detach_db: the name is dropped, the file stays.</summary>
        public void Detach(string name, bool deleteFile)
        {
            lock (_lock)
            {
                Database db = Find(name);
                // Detaching master is refused with the same does-not-exist error as an unknown
                // name. SQL Server refuses a system database with a message of its own.
                if (db == null || db.Id == 1)
                {
                    throw new SqlError(15010, "The database '" + name + "' does not exist. Supply a valid database name.");
                }
                _databases.Remove(db);
                Save();
                if (deleteFile)
                {
                    foreach (string suffix in new[] { "", "-wal", "-shm" })
                    {
                        File.Delete(db.FilePath + suffix);
                    }
                }
            }
        }

        private Database Add(string name, string physical)
        {
            var db = new Database { Id = Math.Max(4, _databases.Max(d => d.Id)) + 1, Name = name, PhysicalName = physical };
            _databases.Add(db);
            Save();
            return db;
        }

        private void Save()
        {
            File.WriteAllLines(_listFile, _databases.Where(d => d.Id != 1).Select(d => d.Id + "\t" + d.Name + "\t" + d.PhysicalName));
        }
    }

    /// <summary>An error the server reports to the client as an ERROR token (SqlException there).</summary>
    internal sealed class SqlError : Exception
    {
        public int Number { get; }
        public byte Class { get; }

        public SqlError(int number, string message, byte cls = 16) : base(message)
        {
            Number = number;
            Class = cls;
        }
    }
}
