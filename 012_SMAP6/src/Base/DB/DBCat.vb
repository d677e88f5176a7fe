Imports System.Data.SqlClient
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base.DB
    ''' <summary>Categories (Categories, lngCat, cats_prop, catdefault) in the database.</summary>
    Public NotInheritable Class DBCat
        ''' <summary>
        ''' Raised only through onCategoryAdded, which other code calls when a category is added.
        ''' </summary>
        Public Shared Event CategoryAdded(ByVal cat As I_Category)
        ''' <summary>Category.Synchronize raises CategoryAdded only while this is set.</summary>
        Public Shared RaiseEvents As Boolean = True

        Private Sub New()
        End Sub

        Public Shared Sub onCategoryAdded(ByVal cat As I_Category)
            RaiseEvent CategoryAdded(cat)
        End Sub

        ''' <summary>
        ''' Scalar returns Nothing for no row and for NULL, so every id lookup below yields -1 when
        ''' nothing is found.
        ''' </summary>
        Private Shared Function Id(ByVal o As Object) As Integer
            Return If(o Is Nothing, -1, CInt(o))
        End Function

        ''' <summary>
        ''' When several rows share branch and version, ExecuteScalar takes the first column of the
        ''' first row.
        ''' </summary>
        Public Shared Function GetCatID_bybranchver(ByVal branch As String, ByVal version As Integer) As Integer
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return Id(Administrative.Scalar(conn, "SELECT id_cat FROM Categories WHERE branch = @b AND version = @v", "@b", branch, "@v", version))
            End Using
        End Function

        Public Shared Function GetCatID_byGUIDver(ByVal guid As String, ByVal version As Integer) As Integer
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return Id(Administrative.Scalar(conn, "SELECT id_cat FROM Categories WHERE aguid = @g AND version = @v", "@g", guid, "@v", version))
            End Using
        End Function

        ''' <summary>Writes the category record (a new one when no record has its id or GUID and version) and its names.</summary>
        Public Shared Sub WriteCat(ByVal cat As I_Category)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' The arguments are name/value pairs for Administrative.Command, and @id is
                ' deliberately last so that the next lines can replace it after the GUID lookup.
                Dim args As Object() = {"@b", cat.Branch, "@s", cat.Specification, "@c", cat.Catalog, "@n", cat.Norma, "@g", cat.GUIDCat,
                    "@v", cat.Version, "@nav", cat.Navigation, "@id", cat.ID}
                ' A category without an id is matched by GUID and version first, so writing it
                ' again updates its record instead of adding a second one; when nothing matches,
                ' the id becomes -1.
                If cat.ID <= 0 Then cat.ID = Id(Administrative.Scalar(conn, "SELECT id_cat FROM Categories WHERE aguid = @g AND version = @v", "@g", cat.GUIDCat, "@v", cat.Version))
                ' cat.ID may have changed above, while args still holds the old value, so the last
                ' slot is refreshed.
                args(args.Length - 1) = cat.ID
                ' With an id of 0 or less, OrElse skips the UPDATE and goes straight to INSERT;
                ' with a positive id, an UPDATE that touches no row (the id is gone) also falls
                ' through to INSERT.
                If cat.ID <= 0 OrElse Administrative.Execute(conn, "UPDATE Categories SET branch = @b, specification = @s, scatalog = @c, id_norm = @n, aguid = @g, version = @v, navigation = @nav WHERE id_cat = @id", args) = 0 Then
                    Administrative.Execute(conn, "INSERT INTO Categories (branch, specification, scatalog, id_norm, aguid, version, navigation) VALUES (@b, @s, @c, @n, @g, @v, @nav)", args)
                    ' The new id is read back as the largest id_cat in the table.
                    cat.ID = CInt(Administrative.Scalar(conn, "SELECT MAX(id_cat) FROM Categories"))
                End If
                ' Delete then insert keeps one lngCat row per category for the current DbLanguage;
                ' names in other languages are left as they are.
                Administrative.Execute(conn, "DELETE FROM lngCat WHERE id_cat = @id AND id_lang = @l", "@id", cat.ID, "@l", CInt(Core.DbLanguage))
                Administrative.Execute(conn, "INSERT INTO lngCat (id_cat, id_lang, branch, specification) VALUES (@id, @l, @b, @s)", "@id", cat.ID, "@l", CInt(Core.DbLanguage), "@b", cat.Branch, "@s", cat.Specification)
            End Using
        End Sub

        ''' <summary>Reads the category record into cat; False when there is none.</summary>
        Public Shared Function LoadCat(ByVal id_cat As Integer, ByVal cat As I_Category) As Boolean
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim dt As DataTable = Administrative.Fill(conn, "SELECT * FROM Categories WHERE id_cat = @c", "@c", id_cat)
                If dt.Rows.Count = 0 Then Return False
                Dim r As DataRow = dt.Rows(0)
                cat.ID = id_cat
                cat.Branch = DBProp.Str(r("branch"))
                cat.Specification = DBProp.Str(r("specification"))
                ' NULL catalog, norm and version columns become 0; text columns go through
                ' DBProp.Str.
                cat.Catalog = If(r("scatalog") Is DBNull.Value, 0, CInt(r("scatalog")))
                cat.Norma = If(r("id_norm") Is DBNull.Value, 0, CInt(r("id_norm")))
                ' GUIDVer is built from the same aguid and version columns that fill GUIDCat and
                ' Version below.
                cat.GUIDVer = New GUIDVer(DBProp.Str(r("aguid")), If(r("version") Is DBNull.Value, 0, CInt(r("version"))))
                cat.GUIDCat = DBProp.Str(r("aguid"))
                cat.Version = If(r("version") Is DBNull.Value, 0, CInt(r("version")))
                cat.Navigation = DBProp.Str(r("navigation"))
                Return True
            End Using
        End Function

        ''' <summary>Names of the category in every language, handed to its AddLang.</summary>
        Public Shared Sub GetML(ByVal cat As I_Category)
            Using conn As SqlConnection = Administrative.Get_Connection()
                For Each r As DataRow In Administrative.Fill(conn, "SELECT id_lang, branch, specification FROM lngCat WHERE id_cat = @c", "@c", cat.ID).Rows
                    ' AddLang is called late bound through CObj, so the object must offer a
                    ' matching AddLang at run time or the call throws.
                    CObj(cat).AddLang(DBProp.Str(r("branch")), DBProp.Str(r("specification")), CType(CInt(r("id_lang")), Language))
                Next
            End Using
        End Sub

        ''' <summary>The characteristics of the category.</summary>
        Public Shared Sub LoadCatsProp(ByVal id_cat As Integer, ByVal props As I_SMAPPropArray)
            ' The list is cleared first so it holds only this category's characteristics.
            props.Clear()
            DBProp.ReadCatsProp(props, id_cat)
        End Sub

        ''' <summary>Ids of the properties the given categories (ids or I_Category) have.</summary>
        Public Shared Function getAllCatProps(ByVal cats As IEnumerable) As PropertyIDList
            Dim res As New PropertyIDList
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' One query per category runs on the same connection; an element that is not an
                ' I_Category must convert with CInt.
                For Each c As Object In cats
                    Dim id_cat As Integer = If(TypeOf c Is I_Category, CType(c, I_Category).ID, CInt(c))
                    For Each r As DataRow In Administrative.Fill(conn, "SELECT id_prop FROM cats_prop WHERE id_cat = @c", "@c", id_cat).Rows
                        ' Each property id is added once, in order of first appearance, even when
                        ' several categories share it.
                        If Not res.Contains(CInt(r(0))) Then res.Add(CInt(r(0)))
                    Next
                Next
            End Using
            Return res
        End Function

        ''' <summary>The documents of the category, with the given attributes, into cat; False when it has none.</summary>
        Public Shared Function LoadCatDoc(ByVal id_cat As Integer, ByVal cat As I_SMAPDocArray, ByVal attribs As DOCATTRIB()) As Boolean
            Dim ids As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' The id list is read and the connection closed before the loop, so DBDoc.GetDoc
                ' runs without this connection held open.
                ids = Administrative.Fill(conn, "SELECT id_doc FROM Documents WHERE id_cat = @c ORDER BY id_doc", "@c", id_cat)
            End Using
            For Each r As DataRow In ids.Rows
                ' Each new document comes from cat.getNew and must also implement I_DocDisplay and
                ' I_Document, or the CType casts throw.
                Dim d As I_SMAPDocument = cat.getNew(id_cat)
                DBDoc.GetDoc(CInt(r(0)), CType(d, I_DocDisplay), attribs)
                CType(cat, I_DocArray).Add(CType(d, I_Document))
            Next
            ' Documents were added in id_doc order; an empty category returns False with cat
            ' unchanged.
            Return ids.Rows.Count > 0
        End Function

        ''' <summary>The property values of the category's documents (loaded before) into their property lists.</summary>
        Public Shared Function LoadCatDocProps(ByVal id_cat As Integer, ByVal cat As I_DocArray) As Boolean
            Dim dt As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' A single join fetches the values of every document in the category at once,
                ' rather than one query per document.
                dt = Administrative.Fill(conn, "SELECT v.id_doc, v.id_prop, v.numval, v.strval, v.prop_format FROM prop_vals v, Documents d WHERE d.id_doc = v.id_doc AND d.id_cat = @c", "@c", id_cat)
            End Using
            For Each r As DataRow In dt.Rows
                Dim id_doc As Integer = CInt(r("id_doc"))
                ' Values of documents that cat does not hold are skipped, so LoadCatDoc must run
                ' first. A NULL numval becomes 0 and a NULL format becomes VAL_FORMAT 0.
                If Not cat.Contains(id_doc) Then Continue For
                cat.Item(id_doc).Properties.Add(id_doc, CInt(r("id_prop")), If(r("numval") Is DBNull.Value, 0, CDbl(r("numval"))), DBProp.Str(r("strval")),
                                                If(r("prop_format") Is DBNull.Value, CType(0, VAL_FORMAT), CType(CInt(r("prop_format")), VAL_FORMAT)))
            Next
            Return True
        End Function

        ''' <summary>The coordinate systems the category's documents use, into cat.CSData.</summary>
        Public Shared Sub LoadCatCS(ByVal cat As I_Category)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' DISTINCT with the aguid join lists each coordinate system once, however many
                ' documents use it; a later row with the same id overwrites the name.
                For Each r As DataRow In Administrative.Fill(conn, "SELECT DISTINCT c.id_cs, c.name FROM cs_def c, cs_val v, Documents d WHERE v.id_cs = c.id_cs AND v.aguid = d.aguid AND d.id_cat = @c", "@c", cat.ID).Rows
                    cat.CSData(CInt(r(0))) = DBProp.Str(r(1))
                Next
            End Using
        End Sub

        ''' <summary>The category's default values: the values of its documents (loaded before) that catdefault names.</summary>
        Public Shared Sub LoadCatDefaults(ByVal id_cat As Integer, ByVal defaults As ValueList, ByVal cat As I_DocArray)
            Dim dt As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                dt = Administrative.Fill(conn, "SELECT id_doc, id_prop FROM catdefault WHERE id_cat = @c", "@c", id_cat)
            End Using
            For Each r As DataRow In dt.Rows
                ' Rows for documents not loaded into cat, or for properties without a value, are
                ' skipped, so the documents and their properties must be loaded first.
                If Not cat.Contains(CInt(r(0))) Then Continue For
                Dim v As I_Value = cat.Item(CInt(r(0))).Properties.GetValue(CInt(r(1)))
                If v Is Nothing Then Continue For
                ' The value object from the document's own property list is both flagged and
                ' added, so the defaults list and the document share it.
                v.Default = True
                defaults.Add(v)
            Next
        End Sub

        ''' <summary>Stores a default value of the category; False when it can't (no stored document yet).</summary>
        Public Shared Function AddCatDefault(ByVal val As I_Value, ByVal id_cat As Integer) As Boolean
            ' Without a stored document and category (ids above 0), there is nothing the row could
            ' refer to, so False is returned without touching the database.
            If val.ID_Doc <= 0 OrElse id_cat <= 0 Then Return False
            Try
                Using conn As SqlConnection = Administrative.Get_Connection()
                    Administrative.Execute(conn, "INSERT INTO catdefault (id_cat, id_doc, id_prop, numval, strval, prop_format) VALUES (@c, @d, @p, @n, @s, @f)",
                                           "@c", id_cat, "@d", val.ID_Doc, "@p", val.ID_Prop, "@n", val.NumVal, "@s", val.StrVal, "@f", CInt(val.ValFormat))
                End Using
                Return True
            Catch ex As SqlException
                Return False
            End Try
        End Function

        Public Shared Sub DeleteCatDefault(ByVal id_doc As Integer, ByVal id_cat As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Removes every default of that document in the category, whatever the property.
                Administrative.Execute(conn, "DELETE FROM catdefault WHERE id_cat = @c AND id_doc = @d", "@c", id_cat, "@d", id_doc)
            End Using
        End Sub

        ''' <summary>False when the property is stored with another unit class than uc.</summary>
        Public Shared Function TestUnitclass(ByVal id_cat As Integer, ByVal id_prop As Integer, ByVal uc As UNIT_CLASS) As Boolean
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim o As Object = Administrative.Scalar(conn, "SELECT unitclass FROM cats_prop WHERE id_cat = @c AND id_prop = @p", "@c", id_cat, "@p", id_prop)
                ' A property that the category does not have yet has no row, so any unit class
                ' passes.
                Return o Is Nothing OrElse CInt(o) = CInt(uc)
            End Using
        End Function

        ''' <summary>Removes the characteristics of the category.</summary>
        Public Shared Sub RemoveCatProps(ByVal id_cat As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                Administrative.Execute(conn, "DELETE FROM cats_prop WHERE id_cat = @c", "@c", id_cat)
            End Using
        End Sub

        ''' <summary>Removes the categories that hold no document, with their names, characteristics and defaults.</summary>
        Public Shared Sub RemoveEmptyCats()
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' The dependent tables are cleaned before Categories. The subquery excludes NULL
                ' ids because NOT IN against a list containing NULL matches no row and would
                ' delete nothing.
                For Each t As String In {"lngCat", "cats_prop", "catdefault", "Categories"}
                    Administrative.Execute(conn, "DELETE FROM " & t & " WHERE id_cat NOT IN (SELECT id_cat FROM Documents WHERE id_cat IS NOT NULL)")
                Next
            End Using
        End Sub
    End Class
End Namespace
