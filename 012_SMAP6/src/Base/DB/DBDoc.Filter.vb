Imports System.Data.SqlClient

Namespace Base.DB
    ''' <summary>Searches (DBFilter), paged lists and the highest generated names.</summary>
    Partial Public NotInheritable Class DBDoc
        Private Const FROM_DOC As String = " FROM Documents d LEFT JOIN lngDoc l ON l.id_doc = d.id_doc AND l.id_lang = @lang"

        Private Shared Function Op(ByVal c As Comparation) As String
            Select Case c
                Case Comparation.NotEqual : Return " <> "
                Case Comparation.Less : Return " < "
                Case Comparation.LessOrEqual : Return " <= "
                Case Comparation.Greater : Return " > "
                Case Comparation.GreaterOrEqual : Return " >= "
                Case Comparation.like : Return " LIKE "
                Case Else : Return " = "
            End Select
        End Function

        ''' <summary>Adds a parameter and gives its name.</summary>
        Private Shared Function Param(ByVal args As List(Of Object), ByVal value As Object) As String
            Dim name As String = "@a" & (args.Count \ 2)
            args.Add(name)
            args.Add(value)
            Return name
        End Function

        ''' <summary>All document clauses must hold.</summary>
        Private Shared Function DocTermSql(ByVal term As DocDNFTerm, ByVal args As List(Of Object)) As String
            If term Is Nothing OrElse term.Count = 0 Then Return "1 = 1"
            Return "(" & String.Join(" AND ", term.Select(Function(c) Column(c.Attrib) & Op(c.Comp) & Param(args, c.Value))) & ")"
        End Function

        ''' <summary>All property clauses of the term must hold.</summary>
        Private Shared Function TermSql(ByVal term As FilterTerm, ByVal args As List(Of Object)) As String
            If term.Count = 0 Then Return "1 = 1"
            Return "(" & String.Join(" AND ", term.Select(Function(c) "EXISTS (SELECT 1 FROM prop_vals v WHERE v.id_doc = d.id_doc AND v.id_prop = " & Param(args, c.ID_Prop) &
                " AND " & If(TypeOf c.Value Is String, "v.strval", "v.numval") & Op(c.Comp) & Param(args, c.Value) & ")")) & ")"
        End Function

        ''' <summary>WHERE condition of a filter: one of its terms and its document term.</summary>
        Private Shared Function FilterSql(ByVal f As DBFilter, ByVal args As List(Of Object)) As String
            Dim s As String = DocTermSql(If(f Is Nothing, Nothing, f.DocTerm), args)
            If f IsNot Nothing AndAlso f.Terms.Count > 0 Then s &= " AND (" & String.Join(" OR ", f.Terms.Select(Function(t) TermSql(t, args))) & ")"
            Return s
        End Function

        Private Shared Function NewArgs() As List(Of Object)
            Return New List(Of Object) From {"@lang", CInt(Core.DbLanguage)}
        End Function

        ''' <summary>Writes the ids of the documents the filter finds into a new work table and gives its name; "" when that fails.</summary>
        Public Shared Function ProcessFilter(ByVal f As DBFilter) As String
            Dim table As String = "tmp_f" & Guid.NewGuid.ToString("N")
            Dim args As List(Of Object) = NewArgs()
            Try
                Using conn As SqlConnection = Administrative.Get_Connection()
                    Administrative.Execute(conn, "CREATE TABLE " & table & " (id_doc INT)")
                    Administrative.Execute(conn, "INSERT INTO " & table & " (id_doc) SELECT d.id_doc" & FROM_DOC & " WHERE " & FilterSql(f, args), args.ToArray)
                End Using
                Return table
            Catch ex As Exception
                SharedLogBase.Log(ex)
                Return ""
            End Try
        End Function

        ''' <summary>Reads the documents the filter finds into DA.</summary>
        Public Shared Sub ProcessFilter(ByVal f As DBFilter, ByVal DA As I_SMAPDocArray)
            Dim args As List(Of Object) = NewArgs()
            Using conn As SqlConnection = Administrative.Get_Connection()
                AddDocs(Administrative.Fill(conn, "SELECT d.id_doc, d.id_cat" & FROM_DOC & " WHERE " & FilterSql(f, args) & " ORDER BY d.id_doc", args.ToArray), DA)
            End Using
        End Sub

        Private Shared Sub AddDocs(ByVal dt As DataTable, ByVal DA As I_SMAPDocArray)
            For Each r As DataRow In dt.Rows
                Dim d As I_SMAPDocument = DA.getNew(If(r("id_cat") Is DBNull.Value, -1, CInt(r("id_cat"))))
                d.DB_Read(CInt(r("id_doc")))
                CType(DA, I_DocArray).Add(CType(d, I_Document))
            Next
        End Sub

        ''' <summary>A document the term names exists (the bookmark is shown).</summary>
        Public Shared Function bmkShow(ByVal term As DocDNFTerm) As Boolean
            Dim args As List(Of Object) = NewArgs()
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return CInt(Administrative.Scalar(conn, "SELECT COUNT(*)" & FROM_DOC & " WHERE " & DocTermSql(term, args), args.ToArray)) > 0
            End Using
        End Function

        ''' <summary>
        ''' Sorts the found documents (filter table) in ascending order of the pager's sort key into
        ''' a new work table (rn from 1), sets the pager's Count and gives the table's name; "" when
        ''' that fails.
        ''' </summary>
        Public Shared Function Loadpager(ByVal pager As I_Pager, ByVal filterTable As String) As String
            Dim table As String = "tmp_s" & Guid.NewGuid.ToString("N")
            Dim args As List(Of Object) = NewArgs()
            Dim join As String = "", order As String = "d.id_doc"
            If pager.PagerType = I_Pager.PagerSortType.ByProperty AndAlso pager.SortByID_Prop IsNot Nothing Then
                join = " LEFT JOIN prop_vals v ON v.id_doc = d.id_doc AND v.id_prop = " & Param(args, pager.SortByID_Prop.ID_Prop)
                order = "v.numval, v.strval, d.id_doc"
            ElseIf pager.PagerType = I_Pager.PagerSortType.ByDocAttrib AndAlso pager.SortBYDOC <> -1 Then
                order = Column(pager.SortBYDOC) & ", d.id_doc"
            End If
            Try
                Using conn As SqlConnection = Administrative.Get_Connection()
                    Administrative.Execute(conn, "CREATE TABLE " & table & " (rn INT IDENTITY(1,1) PRIMARY KEY, id_doc INT)")
                    Administrative.Execute(conn, "INSERT INTO " & table & " (id_doc) SELECT d.id_doc" & FROM_DOC & join & " WHERE d.id_doc IN (SELECT id_doc FROM " & filterTable & ") ORDER BY " & order, args.ToArray)
                    pager.Count = CInt(Administrative.Scalar(conn, "SELECT COUNT(*) FROM " & table))
                End Using
                Return table
            Catch ex As Exception
                SharedLogBase.Log(ex)
                Return ""
            End Try
        End Function

        ''' <summary>Reads the documents start + 1 .. start + count of the sorted table into the pager's Data (backwards for a descending pager).</summary>
        Public Shared Sub pg_LoadPage(ByVal pager As I_Pager, ByVal table As String, ByVal start As Integer, ByVal count As Integer)
            Using conn As SqlConnection = Administrative.Get_Connection()
                AddDocs(Administrative.Fill(conn, "SELECT s.id_doc, d.id_cat FROM " & table & " s, Documents d WHERE d.id_doc = s.id_doc AND s.rn > @s AND s.rn <= @e ORDER BY s.rn" & If(pager.SortOrderASC, "", " DESC"),
                                            "@s", start, "@e", start + count), pager.Data)
            End Using
        End Sub

        ''' <summary>Highest file name (with extension) of the template's form ("?" any character), "#" when none.</summary>
        Public Shared Function Gener_Get_MaxName(ByVal template As String, ByVal initValue As String) As String
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim o As Object = Administrative.Scalar(conn, "SELECT MAX(filename) FROM Documents WHERE filename LIKE @p", "@p", template.Replace("?"c, "_"c) & ".%")
                Return If(o Is Nothing, "#", CStr(o))
            End Using
        End Function

        ''' <summary>Highest value of the template's form of the property (by GUID, else by name), "#" when none.</summary>
        Public Shared Function Gener_Get_MaxName_byProp(ByVal template As String, ByVal GUIDprop As String, ByVal propertyName As String) As String
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim o As Object = Administrative.Scalar(conn, "SELECT MAX(v.strval) FROM prop_vals v, Properties p WHERE p.id_prop = v.id_prop AND " &
                                                        If(String.IsNullOrEmpty(GUIDprop), "p.name = @k", "p.aguid = @k") & " AND v.strval LIKE @p",
                                                        "@k", If(String.IsNullOrEmpty(GUIDprop), propertyName, GUIDprop), "@p", template.Replace("?"c, "_"c))
                Return If(o Is Nothing, "#", CStr(o))
            End Using
        End Function
    End Class
End Namespace
