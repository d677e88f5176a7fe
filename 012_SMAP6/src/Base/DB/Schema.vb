Namespace Base.DB
    ''' <summary>
    ''' The tables of a parts database, as DBCreator.ConnectDB creates them. Column orders of
    ''' Categories, Documents and prop_vals are those the install database is copied in.
    ''' </summary>
    Friend Module Schema
        ''' <summary>
        ''' Version number of this table layout; DBconfig has a version column for such a number.
        ''' </summary>
        Friend Const DB_VERSION As Integer = 50001

        ''' <summary>
        ''' Each entry is a table name, one space, then the column list in parentheses, which is the
        ''' form a CREATE TABLE statement takes after its keywords. TableName depends on that single
        ''' space after the name. Only Categories, Documents and cs_def number their ids themselves
        ''' (IDENTITY). Properties.id_prop is assigned by DBProp.Synchronize, and cats_prop,
        ''' prop_vals and the lng tables are linked to their owners only by matching ids, with no
        ''' keys or constraints declared.
        ''' </summary>
        Friend ReadOnly Tables As String() = {
            "DBconfig (version INT, deflang INT)",
            "Paths (path NVARCHAR(260), alias NVARCHAR(50), id_path INT)",
            "alanguage (id_lang INT, name NVARCHAR(100))",
            "Priority (id INT, id_lang INT, priority NVARCHAR(100))",
            "Categories (id_cat INT IDENTITY(1,1) PRIMARY KEY, branch NVARCHAR(255), specification NVARCHAR(255), scatalog INT, id_norm INT, aguid NVARCHAR(40), version INT, navigation NVARCHAR(255), dxfcode NVARCHAR(50))",
            "lngCat (id_cat INT, id_lang INT, branch NVARCHAR(255), specification NVARCHAR(255))",
            "Properties (id_prop INT PRIMARY KEY, name NVARCHAR(255), smaptype INT, unitclass INT, aguid NVARCHAR(40))",
            "lngProp (id_prop INT, id_lang INT, propname NVARCHAR(255))",
            "cats_prop (id_cat INT, id_prop INT, flags INT, smaptype INT, unitclass INT, unit INT, customunit NVARCHAR(50), variable NVARCHAR(255), label NVARCHAR(255))",
            "Documents (id_doc INT IDENTITY(1,1) PRIMARY KEY, filepath NVARCHAR(400), sourcefilepath NVARCHAR(400), status INT, type NVARCHAR(50), revision INT, version INT, id_cat INT, priority INT, ivariant INT, origdoc INT, parentdoc INT, lastrev INT, aguid NVARCHAR(40), partfile NVARCHAR(400), linkfn NVARCHAR(400), filename NVARCHAR(260), id_file INT, id_part INT)",
            "lngDoc (id_doc INT, id_lang INT, partname NVARCHAR(255))",
            "prop_vals (id_doc INT, id_prop INT, numval FLOAT, strval NVARCHAR(2000), prop_format INT)",
            "int_vals (id_doc INT, id_prop INT, numval FLOAT)",
            "catdefault (id_cat INT, id_doc INT, id_prop INT, numval FLOAT, strval NVARCHAR(2000), prop_format INT)",
            "links (id_doc INT, id_link INT, linktype INT)",
            "ChangeList (ID_change INT, Description NVARCHAR(1000), Priority INT)",
            "Changes (id_doc INT, id_change INT, Version INT)",
            "PartNames (id_part INT, partname NVARCHAR(255))",
            "Filenames (id_file INT, filename NVARCHAR(260))",
            "bc (aguid NVARCHAR(40), type NVARCHAR(50), io NVARCHAR(50), cd NVARCHAR(50), sn NVARCHAR(255), os FLOAT, ns FLOAT, z FLOAT, ref NVARCHAR(50), p_cg FLOAT, p_ce FLOAT, p_ph FLOAT, pod FLOAT, pos FLOAT, d FLOAT, ref_rd NVARCHAR(50), dn FLOAT, p_len FLOAT, id_norm INT, CatGUID NVARCHAR(40), description NVARCHAR(255))",
            "fw (aguid NVARCHAR(40), norma NVARCHAR(255), parttype NVARCHAR(255), id_norm INT)",
            "cs_def (id_cs INT IDENTITY(1,1) PRIMARY KEY, name NVARCHAR(255))",
            "cs_val (aguid NVARCHAR(40), id_cs INT, numval FLOAT, strdisplay NVARCHAR(255), unit INT, unitclass INT, valformat INT, ns NVARCHAR(50), wt NVARCHAR(50), cd NVARCHAR(50), et NVARCHAR(50), sn NVARCHAR(255), strval NVARCHAR(255), id_norm INT)",
            "cs_val_norm (aguid NVARCHAR(40), id_norm INT, pipclass NVARCHAR(255))",
            "cs_val_sec (aguid NVARCHAR(40), description NVARCHAR(255))"}

        ''' <summary>Name of the table a definition creates.</summary>
        Friend Function TableName(ByVal def As String) As String
            ' Returns the text before the first space, e.g. "lngDoc" from "lngDoc (id_doc INT,
            ' ...)". A definition without a space makes IndexOf return -1 and Substring throw
            ' ArgumentOutOfRangeException.
            Return def.Substring(0, def.IndexOf(" "c))
        End Function
    End Module
End Namespace
