/*
 * Holds the fixed names, SQL command templates, connection-string patterns and limits for an
 * installable SQL Server database and its catalog tables, with SQLite counterparts for listing
 * tables. Most members are compile-time constants. The connection strings are static fields, built
 * once when the class is first initialized from the local server name returned by
 * Access.GetLocalDbConnVersion. Placeholders such as {0}, {1} and {2} are meant to be filled with
 * string.Format before a command or connection string is used.
 */
namespace InstallDBCommon
{
    /// <summary>
    /// Constants class
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// The database name; the _NAME members below are the logical data and log names, and the
        /// .mdf and .ldf members are the physical file names.
        /// </summary>
        public const string INSTALL_DB_NAME = "QuickDB_V17_00";

        // QuickDB DB Table Constants
        public const string INSTALL_DB_MDF_NAME = "QuickDB_V17_00_Data";
        public const string INSTALL_DB_MDF = "QuickDB_V17_00.mdf";
        public const string INSTALL_DB_LDF_NAME = "QuickDB_V17_00_Log";
        public const string INSTALL_DB_LDF = "QuickDB_V17_00.ldf";

        // Std Parts DB Constants
        public const string STD_PARTS_CURRENT_VERSION = "17.00";

        // DB Remote Catalog Table Name Constants
        public const string STANDARD_PARTS_DB_LOADER_ERR_LOG_NAME = "StandardPartsDBLoaderErrLog.txt";
        public const string DBCONFIG_TBL_NAME = "dbconfig";
        public const string PATHS_TBL_NAME = "paths";
        public const string ALANGUAGE_TBL_NAME = "alanguage";
        public const string LNGCAT_TBL_NAME = "lngcat";
        public const string LNGDOC_TBL_NAME = "lngdoc";
        public const string LNGPROP_TBL_NAME = "lngprop";
        public const string PRIORITY_TBL_NAME = "priority";
        public const string CATEGORIES_TABLE_NAME = "categories";
        public const string DOCUMENTS_TABLE_NAME = "documents";
        public const string PROP_VALS_TABLE_NAME = "prop_vals";
        public const string BC_TABLE_NAME = "bc";
        public const string FW_TABLE_NAME = "fw";
        public const string CAT_DEFAULT_TABLE_NAME = "catdefault";
        public const string INT_VALS_TABLE_NAME = "int_vals";
        public const string LINKS_TABLE_NAME = "links";
        public const string CS_VAL_TABLE_NAME = "cs_val";
        public const string CS_VAL_SEC_TABLE_NAME = "cs_val_sec";
        public const string CS_VAL_NORM_TABLE_NAME = "cs_val_norm";
        public const string CS_DEF_TABLE_NAME = "cs_def";
        public const string CATS_PROP_TABLE_NAME = "cats_prop";
        public const string DBCONFIG_SQLITE_TBL_NAME = "dbconfig_sqlite";

        // Commands and Query constansts
        public const string SQL_SERVER_CATALOG_TABLE_NAME = "TABLE_NAME";
        /// <summary>
        /// Each table-listing query returns its names in a different column: "TABLE_NAME" for SQL
        /// Server and "name" for SQLite.
        /// </summary>
        public const string SQLITE_CATALOG_TABLE_NAME = "name";
        /// <summary>
        /// {0} takes the table name; in the two templates below, {1} is appended verbatim, so it
        /// must be an empty string or a complete clause such as a WHERE filter. Those two templates
        /// have identical text.
        /// </summary>
        public const string SELECT_ALL_FROM_TABLE = "SELECT * FROM {0}";
        public const string SELECT_ALL_FROM_TABLE_WITH_ID_NORM_FILTER = "SELECT * FROM {0} {1}";
        public const string SELECT_ALL_FROM_TABLE_WITH_AGUID_ID_NORM_FILTER = "SELECT * FROM {0} {1}";

        /// <summary>
        /// Rows for id_lang 2 are always included alongside the chosen language; for example, {1} =
        /// 5 gives "WHERE id_lang IN (2,5)".
        /// </summary>
        public const string INSTALL_DB_SELECT_ALL_FROM_TABLE_WHERE_LANGUAGE = "SELECT * FROM {0} WHERE id_lang IN (2,{1})";
        public const string INSTALL_DB_SELECT_ALL_FROM_TABLE_WHERE_LANGUAGE_WITH_ID_NORM_FILTER = "SELECT * FROM {0} WHERE id_lang IN (2,{1}) {2}";
        /// <summary>
        /// Unlike SELECT *, these three templates fix the column list and its order.
        /// </summary>
        public const string INSTALL_DB_SELECT_ALL_FROM_CATEGORIES_WITH_ID_NORM_FILTER = "SELECT id_cat,branch,specification,scatalog,id_norm,aguid,version,navigation,dxfcode FROM {0} {1}";
        public const string INSTALL_DB_SELECT_ALL_FROM_DOCUMENTS_WITH_ID_NORM_FILTER = "SELECT id_doc,filepath,sourcefilepath,status,type,revision,version,id_cat,priority,ivariant,origdoc,parentdoc,lastrev,aguid,partfile,linkfn,filename FROM {0} {1}";
        public const string INSTALL_DB_SELECT_ALL_FROM_PROP_VALS_WITH_ID_NORM_FILTER = "SELECT id_doc,id_prop,numval,strval,prop_format FROM {0} {1}";

        public const string SQLSERVER_GET_ALL_DB_TABLES = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = '{0}'";
        /// <summary>
        /// Strips the stored path plus one following character from filePath. For example, path
        /// "C:\Parts" (8 chars) and filePath "C:\Parts\a.prt" (14 chars) give RIGHT(filePath, 14 -
        /// 9) = "a.prt". The subquery must yield a single row from paths.
        /// </summary>
        public const string INSTALL_DB_UPDATE_DOC_FILEPATH = "UPDATE documents SET filePath = RIGHT(filePath, LEN(filePath) - (select LEN(path) + 1 from paths)) from documents";
        /// <summary>
        /// Same stripping as above, but rows whose sourcefilepath is "#" are skipped.
        /// </summary>
        public const string INSTALL_DB_UPDATE_DOC_SRCFILEPATH = "UPDATE documents SET sourcefilepath = RIGHT(sourcefilepath, LEN(sourcefilepath) - (select LEN(path) + 1 from paths)) from documents where sourcefilepath not in ('#')";

        /// <summary>
        /// Prepends the stored path directly; the '' inserts nothing between the path and filePath.
        /// </summary>
        public const string STD_PARTS_DB_UPDATE_DOC_FILEPATH = "UPDATE documents SET filePath = (select path from paths) + '' + filePath from documents";
        /// <summary>
        /// Same as filePath, but rows whose sourcefilepath is "#" are left untouched, as at install.
        /// </summary>
        public const string STD_PARTS_DB_UPDATE_DOC_SRCFILEPATH = "UPDATE documents SET sourcefilepath = (select path from paths) + '' + sourcefilepath from documents where sourcefilepath not in ('#')";

        public const string SQLITE_GET_ALL_DB_TABLES = "SELECT name FROM sqlite_master WHERE type='table'";

        /// <summary>
        /// DbConfig and Paths each have COUNT, UPDATE and INSERT templates; DbConfig inserts two
        /// values, version and language.
        /// </summary>
        public const string SQLSERVER_GET_COUNT_FROM_DBCONFIG = "SELECT COUNT(*) FROM dbo.DbConfig";
        public const string SQLSERVER_UPDATE_DBCONFIG_LANGUAGE = "UPDATE dbo.DbConfig SET deflang = {0}";
        public const string SQLSERVER_INSERT_DBCONFIG_VERSION_LANGUAGE = "INSERT INTO dbo.DbConfig VALUES({0},{1})";
        public const string SQLSERVER_GET_COUNT_FROM_PATHS = "SELECT COUNT(*) FROM dbo.Paths";
        /// <summary>
        /// {0} is placed unquoted, so the caller must supply a quoted SQL string literal, whereas
        /// the INSERT below adds the quotes itself.
        /// </summary>
        public const string SQLSERVER_UPDATE_PATHS = "UPDATE dbo.paths SET path = {0}";
        public const string SQLSERVER_INSERT_PATHS_PATH = "INSERT INTO dbo.Paths VALUES('{0}','-1',-1)";
        public const string SQLSERVER_GET_COUNT_FROM_DOCUMENTS = "SELECT COUNT(*) FROM dbo.Documents";
        public const string SQLSERVER_GET_COUNT_FROM_CATEGORIES = "SELECT COUNT(*) FROM dbo.Categories";
        /// <summary>
        /// Removes every row of table {0} without dropping the table.
        /// </summary>
        public const string SQLSERVER_DELETE_FROM = "DELETE FROM {0}";
        /// <summary>
        /// Day/month/year with a 24-hour hour that has no leading zero, e.g. "05/03/2024 9:07".
        /// </summary>
        public const string ERR_LOG_DATETIME_FORMAT = "dd/MM/yyyy H:mm";

        /// <summary>
        /// Readonly applies only to the array reference; any code can still change the elements.
        /// </summary>
        public static readonly int[] MachineryCatalogItems = { 1, 2, 3, 4 };
        public static readonly int[] PipingCatalogItems = { 9 };

        /// <summary>
        /// Evaluated during type initialization; if the call throws, the first use of these static
        /// fields fails with TypeInitializationException. The const members are unaffected because
        /// they are inlined.
        /// </summary>
        public static string LOCAL_DB_VERSION = SMAP6.Base.DB.Executive.Access.GetLocalDbConnVersion();
        /// <summary>
        /// Uses Windows integrated authentication; this variant names no database, while the next
        /// two pick one by name ({0}) or attach an .mdf file by path ({0}).
        /// </summary>
        public static string INSTALL_DB_MASTER_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";Integrated Security=true";
        public static string INSTALL_DB_CATALOG_BY_NAME_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";Initial Catalog={0};Integrated Security=true";
        public static string INSTALL_DB_CATALOG_BY_PATH_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";AttachDbFilename={0};Integrated Security=true;Connect Timeout=500;";

        // Command Timeout in Seconds
        public const int COMMAND_TIMEOUT = 500;
        /// <summary>
        /// The 500-second command timeout above matches the Connect Timeout in the attach-by-path
        /// connection string.
        /// </summary>
        public const int BATCH_SIZE = 10000;
    }
}
