Imports System.Data.SqlClient
Imports AlleVia.Common

Namespace Base.DB
    ''' <summary>Document records (Documents, lngDoc, links) in the database.</summary>
    Partial Public NotInheritable Class DBDoc
        ''' <summary>
        ''' Raised by RemoveDoc once the rows are deleted. The events are Shared, so handlers
        ''' subscribe on the class, not on an instance.
        ''' </summary>
        Public Shared Event DocumentRemoved(ByVal id_doc As Integer)
        ''' <summary>
        ''' Raised only through onDocUpdated. WriteDoc does not raise it.
        ''' </summary>
        Public Shared Event DocumentUpdated(ByVal D As I_SMAPDocument)
        ''' <summary>
        ''' Raised only through onDocAdded. The caller decides when a document counts as added.
        ''' </summary>
        Public Shared Event DocumentAdded(ByVal D As I_SMAPDocument)

        ''' <summary>RemoveDoc also removes the piping and profile rows of the document's GUID.</summary>
        Public Shared _DeleteUGSrecord As Boolean = True

        ''' <summary>
        ''' The private constructor prevents instances, and every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>Column of Documents (or lngDoc for the part name) that holds an attribute.</summary>
        Friend Shared Function Column(ByVal a As DOCATTRIB) As String
            ' Each returned column carries a two-character alias. LoadDoc strips it with
            ' Substring(2) to index a row of SELECT_DOC, so any new case must name a column that
            ' SELECT_DOC returns under that name. For an attribute not listed here, the method
            ' throws ArgumentException.
            Select Case a
                Case DOCATTRIB.ID_Doc : Return "d.id_doc"
                Case DOCATTRIB.ID_KATEG : Return "d.id_cat"
                Case DOCATTRIB.FILEPATH : Return "d.filepath"
                Case DOCATTRIB.DOCPATH : Return "d.partfile"
                Case DOCATTRIB.SourceFilepath : Return "d.sourcefilepath"
                Case DOCATTRIB.LinkFN : Return "d.linkfn"
                Case DOCATTRIB.GUID : Return "d.aguid"
                Case DOCATTRIB.VERS : Return "d.version"
                Case DOCATTRIB.DOCC_REVISION : Return "d.revision"
                Case DOCATTRIB.DOCC_STATUS : Return "d.status"
                Case DOCATTRIB.DOCC_PARTNAME : Return "l.partname"
                Case DOCATTRIB.DOCC_PRIORITY : Return "d.priority"
                Case DOCATTRIB.DOCC_FORMAT : Return "d.type"
                Case Else : Throw New ArgumentException(a.ToString)
            End Select
        End Function

        Private Const SELECT_DOC As String = "SELECT d.*, l.partname FROM Documents d LEFT JOIN lngDoc l ON l.id_doc = d.id_doc AND l.id_lang = @lang"

#Region "read"
        ''' <summary>
        ''' Gives -1 when the query yields Nothing, meaning no record has this file path.
        ''' </summary>
        Public Shared Function Get_DocID_By_FilePath(ByVal path As String) As Integer
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim o As Object = Administrative.Scalar(conn, "SELECT id_doc FROM Documents WHERE filepath = @p", "@p", path)
                Return If(o Is Nothing, -1, CInt(o))
            End Using
        End Function

        ''' <summary>
        ''' Returns the ids of every version of the GUID, newest first, or an empty array when there
        ''' is none.
        ''' </summary>
        Public Shared Function Get_DocIDs_By_GUID(ByVal guid As String) As Integer()
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return Administrative.Fill(conn, "SELECT id_doc FROM Documents WHERE aguid = @g ORDER BY version DESC", "@g", guid).
                    Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray
            End Using
        End Function

        ''' <summary>
        ''' Gives -1 when no record has this GUID and version.
        ''' </summary>
        Public Shared Function Get_DocID_By_GUIDVer(ByVal guid As String, ByVal version As Integer) As Integer
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim o As Object = Administrative.Scalar(conn, "SELECT id_doc FROM Documents WHERE aguid = @g AND version = @v", "@g", guid, "@v", version)
                Return If(o Is Nothing, -1, CInt(o))
            End Using
        End Function

        ''' <summary>
        ''' Converts the version with ToInteger, the same integer form that is stored in
        ''' Documents.version.
        ''' </summary>
        Public Shared Function Get_DocID_By_GUIDVer(ByVal guid As String, ByVal version As SmapVersion) As Integer
            Return Get_DocID_By_GUIDVer(guid, version.ToInteger)
        End Function

        ''' <summary>
        ''' Splits a GUIDVer into its GUID and integer version.
        ''' </summary>
        Public Shared Function Get_DocID_By_GUIDVer(ByVal gv As GUIDVer) As Integer
            Return Get_DocID_By_GUIDVer(gv.GUID, gv.Version.ToInteger)
        End Function

        ''' <summary>Reads the attributes of a document record into doc; False when there is none.</summary>
        Public Shared Function GetDoc(ByVal id_doc As Integer, ByVal doc As I_DocDisplay, ByVal attribs As DOCATTRIB()) As Boolean
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Both the language and the id are passed as parameters. The result is False when
                ' no row matches.
                Return LoadDoc(Administrative.Fill(conn, SELECT_DOC & " WHERE d.id_doc = @id", "@lang", CInt(Core.DbLanguage), "@id", id_doc), doc, attribs)
            End Using
        End Function

        Public Shared Function GetDoc(ByVal path As String, ByVal doc As I_DocDisplay, ByVal attribs As DOCATTRIB()) As Boolean
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return LoadDoc(Administrative.Fill(conn, SELECT_DOC & " WHERE d.filepath = @p", "@lang", CInt(Core.DbLanguage), "@p", path), doc, attribs)
            End Using
        End Function

        Private Shared Function LoadDoc(ByVal dt As DataTable, ByVal doc As I_DocDisplay, ByVal attribs As DOCATTRIB()) As Boolean
            ' An empty result leaves doc untouched. When several rows match, as the file-path
            ' lookup allows, only the first is used.
            If dt.Rows.Count = 0 Then Return False
            Dim r As DataRow = dt.Rows(0)
            ' The id is always set, whatever attribs asks for, and is skipped in the loop below so
            ' it is not set twice.
            doc.Val(DOCATTRIB.ID_Doc) = CInt(r("id_doc"))
            ' the variant (position in the part's SMAP stream) is a member of the database document only
            If r("ivariant") IsNot DBNull.Value Then CObj(doc).VariantID = CInt(r("ivariant"))
            ' Distinct reads each attribute once, and a DBNull value keeps the document's current
            ' value. For example, DOCC_PARTNAME gives "l.partname", and "partname" is the column
            ' that is read.
            For Each a As DOCATTRIB In attribs.Distinct
                Dim v As Object = r(Column(a).Substring(2))
                If v IsNot DBNull.Value AndAlso a <> DOCATTRIB.ID_Doc Then doc.Val(a) = v
            Next
            Return True
        End Function

        ''' <summary>Ids, versions, status and catalog of the records of the document's GUID, newest first; Nothing when none.</summary>
        Public Shared Function std_GUIDVerID(ByVal doc As I_DocDisplay) As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' The categories LEFT JOIN keeps documents whose category row is missing.
                Dim dt As DataTable = Administrative.Fill(conn, "SELECT d.id_doc, d.version AS Version, d.status, c.scatalog AS sCatalog FROM Documents d LEFT JOIN Categories c ON c.id_cat = d.id_cat WHERE d.aguid = @g ORDER BY d.version DESC, d.id_doc",
                                                         "@g", doc.GUIDVer.GUID)
                For Each r As DataRow In dt.Rows
                    ' A missing catalog is set to 0, so callers always get a number in sCatalog.
                    If r("sCatalog") Is DBNull.Value Then r("sCatalog") = 0
                Next
                ' Returns Nothing rather than an empty table when the GUID has no records.
                Return If(dt.Rows.Count = 0, Nothing, dt)
            End Using
        End Function

        ''' <summary>Ids and versions of the records with this part name and file name (without extension).</summary>
        Public Shared Function std_PartNameVerID(ByVal partname As String, ByVal filenameWE As String) As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' The part name is matched in every language, since no @lang is given. DISTINCT
                ' keeps a document once when several of its languages carry the same name.
                Dim dt As DataTable = Administrative.Fill(conn, "SELECT DISTINCT d.id_doc, d.version, d.filename FROM Documents d, lngDoc l WHERE l.id_doc = d.id_doc AND l.partname = @n ORDER BY d.version DESC", "@n", partname)
                ' dt.Select() gives an array of the rows, so rows can be marked deleted during the
                ' loop. AcceptChanges then drops them from the table.
                For Each r As DataRow In dt.Select()
                    ' The file-name check runs in memory and ignores case, so "Valve.par" matches
                    ' filenameWE "valve".
                    If Not FileServer.GetFileNameWithoutExtension(DBProp.Str(r("filename"))).Equals(filenameWE, StringComparison.OrdinalIgnoreCase) Then r.Delete()
                Next
                dt.AcceptChanges()
                Return dt
            End Using
        End Function

        ''' <summary>File path of a document whose file name without extension is filenameWE, "#" when none.</summary>
        Public Shared Function GetDocByFilename(ByVal filenameWE As String) As String
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' LIKE only narrows the rows, and the exact check follows. For filenameWE "a", the
                ' row "a.b.c" passes LIKE, but its name without extension is "a.b", so it is
                ' rejected. The first exact match is returned.
                For Each r As DataRow In Administrative.Fill(conn, "SELECT filepath, filename FROM Documents WHERE filename LIKE @f", "@f", filenameWE & ".%").Rows
                    If FileServer.GetFileNameWithoutExtension(DBProp.Str(r("filename"))).Equals(filenameWE, StringComparison.OrdinalIgnoreCase) Then Return CStr(r("filepath"))
                Next
            End Using
            Return "#"
        End Function

        ''' <summary>Records of documents with this file name (id_doc, filepath, partname).</summary>
        Public Shared Function im_IsParentIN(ByVal filename As String) As DataSet
            ' The DataSet holds one table, which has no rows when nothing matches.
            Dim ds As New DataSet
            Using conn As SqlConnection = Administrative.Get_Connection()
                ds.Tables.Add(Administrative.Fill(conn, "SELECT d.id_doc, d.filepath, l.partname FROM Documents d LEFT JOIN lngDoc l ON l.id_doc = d.id_doc AND l.id_lang = @lang WHERE d.filename = @f",
                                                  "@lang", CInt(Core.DbLanguage), "@f", filename))
            End Using
            Return ds
        End Function

        ''' <summary>Part names of the document in every language, handed to its AddLang.</summary>
        Public Shared Sub LoadDocML(ByVal doc As I_SMAPDocument)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' AddLang is called once per stored language, with id_lang cast to Language.
                For Each r As DataRow In Administrative.Fill(conn, "SELECT id_lang, partname FROM lngDoc WHERE id_doc = @d", "@d", doc.ID).Rows
                    CObj(doc).AddLang(DBProp.Str(r("partname")), CType(CInt(r("id_lang")), Language))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Documents of the given GUIDs (and of the given category GUIDs, when any), one row each:
        ''' file path, part name, priority, status, source path, GUID, version, category GUID.
        ''' </summary>
        Public Shared Function GetDocs(ByVal guids() As String, ByVal cats() As String, ByVal sortBy As String) As String(,)
            ' Any other sortBy, including Nothing, sorts by file path. The ORDER BY text is taken
            ' only from this fixed set.
            Dim order As String
            Select Case sortBy
                Case "PartName" : order = "l.partname"
                Case "Priority" : order = "d.priority"
                Case "Status" : order = "d.status"
                Case "SourceFilePath" : order = "d.sourcefilepath"
                Case Else : order = "d.filepath"
            End Select
            Dim rows As New List(Of DataRow)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Every document is read, and the GUID and category filters are applied in memory
                ' below.
                Dim dt As DataTable = Administrative.Fill(conn, "SELECT d.filepath, l.partname, d.priority, d.status, d.sourcefilepath, d.aguid, d.version, c.aguid AS cguid FROM Documents d LEFT JOIN lngDoc l ON l.id_doc = d.id_doc AND l.id_lang = @lang LEFT JOIN Categories c ON c.id_cat = d.id_cat ORDER BY " & order,
                                                         "@lang", CInt(Core.DbLanguage))
                For Each r As DataRow In dt.Rows
                    ' A Nothing or empty guids or cats array means no filtering on that key.
                    If guids IsNot Nothing AndAlso guids.Length > 0 AndAlso Not guids.Contains(DBProp.Str(r("aguid"))) Then Continue For
                    If cats IsNot Nothing AndAlso cats.Length > 0 AndAlso Not cats.Contains(DBProp.Str(r("cguid"))) Then Continue For
                    rows.Add(r)
                Next
            End Using
            If rows.Count = 0 Then Return Nothing
            ' The result has one row per document and eight columns in the SELECT's order, with
            ' DBNull turned into strings by DBProp.Str. When nothing matches, the method returns
            ' Nothing instead of an empty array.
            Dim res(rows.Count - 1, 7) As String
            For i As Integer = 0 To rows.Count - 1
                For j As Integer = 0 To 7
                    res(i, j) = DBProp.Str(rows(i)(j))
                Next
            Next
            Return res
        End Function
#End Region

#Region "write"
        ''' <summary>Writes the document record (a new one when the document has no id yet) and its part name.</summary>
        Public Shared Sub WriteDoc(ByVal doc As I_DocDisplay)
            ' An id <= 0 marks a document that has never been written.
            Dim id As Integer = CInt(doc.Val(DOCATTRIB.ID_Doc))
            Dim path As String = DBProp.Str(doc.Val(DOCATTRIB.FILEPATH))
            ' One parameter array serves both the UPDATE and the INSERT, and only the UPDATE uses
            ' @id. The stored file name is derived from the path.
            Dim args As Object() = {"@fp", path, "@sp", doc.Val(DOCATTRIB.SourceFilepath), "@st", CInt(doc.Val(DOCATTRIB.DOCC_STATUS)),
                "@ty", doc.Val(DOCATTRIB.DOCC_FORMAT), "@rev", doc.Val(DOCATTRIB.DOCC_REVISION), "@ver", doc.GUIDVer.Version.ToInteger,
                "@cat", doc.Val(DOCATTRIB.ID_KATEG), "@pri", doc.Val(DOCATTRIB.DOCC_PRIORITY), "@g", doc.GUIDVer.GUID,
                "@pf", doc.Val(DOCATTRIB.DOCPATH), "@ln", doc.Val(DOCATTRIB.LinkFN), "@fn", FileServer.GetFileName(path), "@iv", CObj(doc).VariantID, "@id", id}
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' OrElse skips the UPDATE for a new document. When the UPDATE touches no row,
                ' because that id no longer exists, the INSERT runs and the document gets a new
                ' id.
                If id <= 0 OrElse Administrative.Execute(conn, "UPDATE Documents SET filepath = @fp, sourcefilepath = @sp, status = @st, type = @ty, revision = @rev, version = @ver, id_cat = @cat, priority = @pri, aguid = @g, partfile = @pf, linkfn = @ln, filename = @fn, ivariant = @iv WHERE id_doc = @id", args) = 0 Then
                    ' origdoc, parentdoc and lastrev start at -1.
                    Administrative.Execute(conn, "INSERT INTO Documents (filepath, sourcefilepath, status, type, revision, version, id_cat, priority, ivariant, origdoc, parentdoc, lastrev, aguid, partfile, linkfn, filename) " &
                                           "VALUES (@fp, @sp, @st, @ty, @rev, @ver, @cat, @pri, @iv, -1, -1, -1, @g, @pf, @ln, @fn)", args)
                    ' Reads back the highest id_doc with this file path. That is the row just
                    ' inserted when ids rise with each insert. The id is then stored in the
                    ' document.
                    id = CInt(Administrative.Scalar(conn, "SELECT MAX(id_doc) FROM Documents WHERE filepath = @fp", "@fp", path))
                    doc.Val(DOCATTRIB.ID_Doc) = id
                End If
                ' Only the current language's part name is replaced, and other languages keep
                ' their names.
                Administrative.Execute(conn, "DELETE FROM lngDoc WHERE id_doc = @id AND id_lang = @l", "@id", id, "@l", CInt(Core.DbLanguage))
                Administrative.Execute(conn, "INSERT INTO lngDoc (id_doc, id_lang, partname) VALUES (@id, @l, @n)", "@id", id, "@l", CInt(Core.DbLanguage), "@n", doc.Val(DOCATTRIB.DOCC_PARTNAME))
            End Using
        End Sub

        ''' <summary>
        ''' Changes only the status column and raises no event.
        ''' </summary>
        Public Shared Sub UpdateStatus(ByVal id_doc As Integer, ByVal status As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                Administrative.Execute(conn, "UPDATE Documents SET status = @s WHERE id_doc = @d", "@s", status, "@d", id_doc)
            End Using
        End Sub

        ''' <summary>
        ''' Stores the version in its integer form and raises no event.
        ''' </summary>
        Public Shared Sub SetDocVersion(ByVal id_doc As Integer, ByVal version As SmapVersion)
            Using conn As SqlConnection = Administrative.Get_Connection()
                Administrative.Execute(conn, "UPDATE Documents SET version = @v WHERE id_doc = @d", "@v", version.ToInteger, "@d", id_doc)
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the record with its names and values; with killLinks also its links both ways
        ''' (else they stay for UpdateLink to hand them on).
        ''' </summary>
        Public Shared Sub RemoveDoc(ByVal id_doc As Integer, ByVal killLinks As Boolean)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' GUID-keyed rows are deleted only when this record is the last one with its GUID.
                ' The count is taken before the record itself is deleted, so other versions keep
                ' those rows.
                If _DeleteUGSrecord Then
                    Dim guid As String = DBProp.Str(Administrative.Scalar(conn, "SELECT aguid FROM Documents WHERE id_doc = @d", "@d", id_doc))
                    If guid <> "" AndAlso CInt(Administrative.Scalar(conn, "SELECT COUNT(*) FROM Documents WHERE aguid = @g", "@g", guid)) = 1 Then
                        For Each t As String In {"bc", "fw", "cs_val", "cs_val_norm", "cs_val_sec"}
                            Administrative.Execute(conn, "DELETE FROM " & t & " WHERE aguid = @g", "@g", guid)
                        Next
                    End If
                End If
                ' Rows keyed by id_doc are deleted before the Documents row they belong to.
                For Each t As String In {"prop_vals", "int_vals", "lngDoc", "Changes", "catdefault"}
                    Administrative.Execute(conn, "DELETE FROM " & t & " WHERE id_doc = @d", "@d", id_doc)
                Next
                ' Without killLinks, links keep pointing at id_doc, so UpdateLink can move them to
                ' a replacement record.
                If killLinks Then Administrative.Execute(conn, "DELETE FROM links WHERE id_doc = @d OR id_link = @d", "@d", id_doc)
                Administrative.Execute(conn, "DELETE FROM Documents WHERE id_doc = @d", "@d", id_doc)
            End Using
            ' Raised after the connection has closed and every delete has run.
            RaiseEvent DocumentRemoved(id_doc)
        End Sub

        Public Shared Sub onDocAdded(ByVal doc As I_SMAPDocument)
            RaiseEvent DocumentAdded(doc)
        End Sub

        Public Shared Sub onDocUpdated(ByVal doc As I_SMAPDocument)
            RaiseEvent DocumentUpdated(doc)
        End Sub
#End Region

#Region "links"
        ''' <summary>
        ''' No duplicate check is made, so adding the same link twice stores two rows.
        ''' </summary>
        Public Shared Sub AddLink(ByVal id_doc As Integer, ByVal id_link As Integer, Optional ByVal type As LinkType = LinkType.NormalLink)
            Using conn As SqlConnection = Administrative.Get_Connection()
                Administrative.Execute(conn, "INSERT INTO links (id_doc, id_link, linktype) VALUES (@d, @l, @t)", "@d", id_doc, "@l", id_link, "@t", CInt(type))
            End Using
        End Sub

        ''' <summary>Removes the links the document holds.</summary>
        Public Shared Sub RemoveLinks(ByVal id_doc As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Only outgoing links are removed; links from other documents to this one remain.
                Administrative.Execute(conn, "DELETE FROM links WHERE id_doc = @d", "@d", id_doc)
            End Using
        End Sub

        ''' <summary>Links of and to the record oldID go to newID.</summary>
        Public Shared Sub UpdateLink(ByVal oldID As Integer, ByVal newID As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Runs as two statements, so a self-link from oldID to oldID becomes newID to
                ' newID once both have run.
                Administrative.Execute(conn, "UPDATE links SET id_doc = @n WHERE id_doc = @o", "@n", newID, "@o", oldID)
                Administrative.Execute(conn, "UPDATE links SET id_link = @n WHERE id_link = @o", "@n", newID, "@o", oldID)
            End Using
        End Sub

        ''' <summary>The documents doc links to, into its Links (AMMP links into InterPLinks); DA holds the documents read so far.</summary>
        Public Shared Sub GetLinkedFiles(ByVal doc As I_LinkHolder, ByVal DA As I_SMAPDocArray)
            ' AMMPLink rows go to InterPLinks and all others to Links. The join drops links whose
            ' target record no longer exists.
            For Each r As DataRow In LinkRows("SELECT l.id_link AS id, l.linktype, d.id_cat FROM links l, Documents d WHERE d.id_doc = l.id_link AND l.id_doc = @d", CType(doc, I_Document).ID).Rows
                Dim target As I_LinkArray = If(CInt(r("linktype")) = LinkType.AMMPLink, doc.InterPLinks, doc.Links)
                target.Add(CType(LinkedDoc(r, DA), I_Document))
            Next
        End Sub

        ''' <summary>The documents that link to doc, into its References (AMMP links into InterPReferences).</summary>
        Public Shared Sub GetReferecedFiles(ByVal doc As I_ReferenceHolder, ByVal DA As I_SMAPDocArray)
            ' The reverse direction: rows where this document is the link target. Each row's id is
            ' the referring document.
            For Each r As DataRow In LinkRows("SELECT l.id_doc AS id, l.linktype, d.id_cat FROM links l, Documents d WHERE d.id_doc = l.id_doc AND l.id_link = @d", doc.ID).Rows
                Dim target As I_SmapLinkArray = If(CInt(r("linktype")) = LinkType.AMMPLink, doc.InterPReferences, doc.References)
                CType(target, I_LinkArray).Add(CType(LinkedDoc(r, DA), I_Document))
            Next
        End Sub

        ''' <summary>
        ''' Each call opens its own connection and closes it before the caller reads the linked
        ''' documents.
        ''' </summary>
        Private Shared Function LinkRows(ByVal sql As String, ByVal id_doc As Integer) As DataTable
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return Administrative.Fill(conn, sql, "@d", id_doc)
            End Using
        End Function

        ''' <summary>The document of a link row: the one DA holds, else read and added to DA.</summary>
        Private Shared Function LinkedDoc(ByVal r As DataRow, ByVal DA As I_SMAPDocArray) As I_SMAPDocument
            ' DA works as a cache. A document already in it is reused, so several links share one
            ' object and each document is read only once.
            Dim id As Integer = CInt(r("id"))
            If CType(DA, I_DocArray).Contains(id) Then Return DA.GetISmapDoc(id)
            ' A missing category gives -1 to getNew.
            Dim d As I_SMAPDocument = DA.getNew(If(r("id_cat") Is DBNull.Value, -1, CInt(r("id_cat"))))
            ' The document is read before it is added, so DA never holds an unread entry from this
            ' path.
            d.DB_Read(id)
            CType(DA, I_DocArray).Add(CType(d, I_Document))
            Return d
        End Function
#End Region
    End Class
End Namespace
