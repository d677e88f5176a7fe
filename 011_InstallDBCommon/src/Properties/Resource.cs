/*
 * Holds the SQL Server scripts that create the installation database. The first is a CREATE
 * DATABASE template filled in with string.Format; the second creates the tables and the third
 * their indexes. The index script refers to tables made by the table script, so it can only run
 * after it. Each script is a single batch of semicolon-separated statements, with no GO
 * separators.
 */
namespace InstallDBCommon.Properties
{
  /// <summary>
  /// The scripts that build the installation database (QuickDB): the tables of a standard parts
  /// database in the column order the loader copies them, and dbconfig_sqlite for the application database's dbconfig.
  /// </summary>
  internal class Resource
  {
    /// <summary>{0} folder, {1} database, {2} data file name, {3} data file, {4} log file name, {5} log file.</summary>
    internal const string CREATE_INSTALL_DB = @"CREATE DATABASE [{1}] ON PRIMARY (NAME = N'{2}', FILENAME = N'{0}\{3}') LOG ON (NAME = N'{4}', FILENAME = N'{0}\{5}')";

    /// <summary>
    /// Most tables are plain heaps with no key. Only categories, documents, properties and cs_def
    /// have a primary key, and categories, documents and cs_def number it with IDENTITY. An insert
    /// that supplies id_cat, id_doc or id_cs itself fails unless IDENTITY_INSERT is on for that
    /// table. dbconfig and dbconfig_sqlite have the same two columns.
    /// </summary>
    internal const string CREATE_INSTALL_DB_TABLES = @"
CREATE TABLE dbo.dbconfig (version INT, deflang INT);
CREATE TABLE dbo.dbconfig_sqlite (version INT, deflang INT);
CREATE TABLE dbo.paths (path NVARCHAR(260), alias NVARCHAR(50), id_path INT);
CREATE TABLE dbo.alanguage (id_lang INT, name NVARCHAR(100));
CREATE TABLE dbo.priority (id INT, id_lang INT, priority NVARCHAR(100));
CREATE TABLE dbo.categories (id_cat INT IDENTITY(1,1) PRIMARY KEY, branch NVARCHAR(255), specification NVARCHAR(255), scatalog INT, id_norm INT, aguid NVARCHAR(40), version INT, navigation NVARCHAR(255), dxfcode NVARCHAR(50));
CREATE TABLE dbo.lngcat (id_cat INT, id_lang INT, branch NVARCHAR(255), specification NVARCHAR(255));
CREATE TABLE dbo.properties (id_prop INT PRIMARY KEY, name NVARCHAR(255), smaptype INT, unitclass INT, aguid NVARCHAR(40));
CREATE TABLE dbo.lngprop (id_prop INT, id_lang INT, propname NVARCHAR(255));
CREATE TABLE dbo.cats_prop (id_cat INT, id_prop INT, pos INT, smaptype INT, unitclass INT);
CREATE TABLE dbo.documents (id_doc INT IDENTITY(1,1) PRIMARY KEY, filepath NVARCHAR(400), sourcefilepath NVARCHAR(400), status INT, type NVARCHAR(50), revision INT, version INT, id_cat INT, priority INT, ivariant INT, origdoc INT, parentdoc INT, lastrev INT, aguid NVARCHAR(40), partfile NVARCHAR(400), linkfn NVARCHAR(400), filename NVARCHAR(260), id_file INT, id_part INT);
CREATE TABLE dbo.lngdoc (id_doc INT, id_lang INT, partname NVARCHAR(255));
CREATE TABLE dbo.prop_vals (id_doc INT, id_prop INT, numval FLOAT, strval NVARCHAR(2000), prop_format INT);
CREATE TABLE dbo.int_vals (id_doc INT, id_prop INT, numval FLOAT);
CREATE TABLE dbo.catdefault (id_cat INT, id_doc INT, id_prop INT, numval FLOAT, strval NVARCHAR(2000), prop_format INT);
CREATE TABLE dbo.links (id_doc INT, id_link INT, linktype INT);
CREATE TABLE dbo.changelist (ID_change INT, Description NVARCHAR(1000), Priority INT);
CREATE TABLE dbo.changes (id_doc INT, id_change INT, Version INT);
CREATE TABLE dbo.partnames (id_part INT, partname NVARCHAR(255));
CREATE TABLE dbo.filenames (id_file INT, filename NVARCHAR(260));
CREATE TABLE dbo.bc (aguid NVARCHAR(40), type NVARCHAR(50), io NVARCHAR(50), cd NVARCHAR(50), sn NVARCHAR(255), os FLOAT, ns FLOAT, z FLOAT, ref NVARCHAR(50), p_cg FLOAT, p_ce FLOAT, p_ph FLOAT, pod FLOAT, pos FLOAT, d FLOAT, ref_rd NVARCHAR(50), dn FLOAT, p_len FLOAT, id_norm INT, CatGUID NVARCHAR(40), description NVARCHAR(255));
CREATE TABLE dbo.fw (aguid NVARCHAR(40), norma NVARCHAR(255), parttype NVARCHAR(255), id_norm INT);
CREATE TABLE dbo.cs_def (id_cs INT IDENTITY(1,1) PRIMARY KEY, name NVARCHAR(255));
CREATE TABLE dbo.cs_val (aguid NVARCHAR(40), id_cs INT, numval FLOAT, strdisplay NVARCHAR(255), unit INT, unitclass INT, valformat INT, ns NVARCHAR(50), wt NVARCHAR(50), cd NVARCHAR(50), et NVARCHAR(50), sn NVARCHAR(255), strval NVARCHAR(255), id_norm INT);
CREATE TABLE dbo.cs_val_norm (aguid NVARCHAR(40), id_norm INT, pipclass NVARCHAR(255));
CREATE TABLE dbo.cs_val_sec (aguid NVARCHAR(40), description NVARCHAR(255));";

    /// <summary>
    /// INCLUDE columns let lookups be answered from the index alone. For example,
    /// IX_documents_id_cat gives a category's id_doc and aguid without reading the table.
    /// IX_categories_scatalog is keyed on scatalog first, so it serves filters on scatalog alone or
    /// on both columns, but not on id_norm alone.
    /// </summary>
    internal const string CREATE_INSTALL_DB_INDEXES = @"
CREATE NONCLUSTERED INDEX IX_categories_scatalog ON dbo.categories (scatalog, id_norm) INCLUDE (id_cat, aguid);
CREATE NONCLUSTERED INDEX IX_documents_id_cat ON dbo.documents (id_cat) INCLUDE (id_doc, aguid);
CREATE NONCLUSTERED INDEX IX_prop_vals_id_doc ON dbo.prop_vals (id_doc);
CREATE NONCLUSTERED INDEX IX_lngdoc_id_doc ON dbo.lngdoc (id_doc, id_lang);";
  }
}
