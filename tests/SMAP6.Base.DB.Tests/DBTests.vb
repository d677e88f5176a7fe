Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Base.DB

''' <summary>
''' IClassFixture gives every test of this class the same SqlServerFixture, so one server and one
''' settings database are shared, while the constructor below runs before each test.
''' </summary>
Public Class DBTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly m_Server As SqlServerFixture

    Public Sub New(ByVal server As SqlServerFixture)
        m_Server = server
        ' The test of an unreachable server ends with this same call in its Finally block, which
        ' puts every later test back on the settings the fixture wrote.
        Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        ' The settings database is created only by the first test that finds it missing; later
        ' tests reuse it, so records of other tests can be present, and each test uses its own
        ' paths and GUIDs.
        If Not DBCreator.IsDBExist(Settings.DBServer, Administrative.DB_PREFIX, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd) Then
            DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, Nothing, Settings.eTargetPlatform.Classic, False)
        End If
    End Sub

    ''' <summary>
    ''' The query's success is asserted here, so bad SQL fails the test at once instead of handing
    ''' back an empty table.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String) As DataTable
        Dim dt As DataTable = Nothing
        Assert.True(Administrative.RunSQLQuery(sql, dt))
        Return dt
    End Function

    ''' <summary>
    ''' Twin fills only the first numeric slot: Twin(5, "M8x40", 40) is property 5 with string
    ''' "M8x40" and number 40.
    ''' </summary>
    Private Shared Function Twin(ByVal id_prop As Integer, ByVal s As String, ByVal n As Double) As PropValTwin
        Dim p As New PropValTwin With {.Id_prop = id_prop, .strVal = s}
        p.numVal(0) = n
        Return p
    End Function

    <Fact>
    Public Sub ConnectDB_CreatesTheDatabaseOnceAndReusesIt()
        ' "Create" plus six hex characters of a new GUID gives a name that no earlier run has
        ' used.
        Dim name As String = "Create" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Assert.False(DBCreator.IsDBExist(m_Server.Server, Administrative.DB_PREFIX, name, "sa", "smap"))
        DBCreator.ConnectDB(m_Server.Server, name, "sa", "smap", Nothing, Settings.eTargetPlatform.Classic, False)
        Assert.True(DBCreator.IsDBExist(m_Server.Server, Administrative.DB_PREFIX, name, "sa", "smap"))
        ' Existence is checked per prefix: the same name under the "xse219_" prefix isn't found.
        Assert.False(DBCreator.IsDBExist(m_Server.Server, "xse219_", name, "sa", "smap"))
        ' ConnectDB made it the database in use; a record written now stays through a second ConnectDB
        DBDoc.WriteDoc(New TestDoc("C:\parts\kept.par", "{KEPT}", 1, "kept"))
        DBCreator.ConnectDB(m_Server.Server, name, "sa", "smap", Nothing, Settings.eTargetPlatform.Classic, False)
        Assert.True(DBDoc.Get_DocID_By_FilePath("C:\parts\kept.par") > 0)
        ' After two ConnectDB calls DBconfig still holds one row, so the second connect reused the
        ' database and didn't seed it again.
        Assert.Equal(1, CInt(Query("SELECT COUNT(*) FROM dbo.DBconfig").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub DBDoc_WritesReadsUpdatesAndDeletesADocument()
        Dim doc As New TestDoc("C:\parts\bolt_m8.par", "{B0L7}", 3, "Bolt M8") With {.VariantID = 2}
        DBDoc.WriteDoc(doc)
        ' TestDoc starts with ID_Doc = -1, and WriteDoc stores the new id back into the document,
        ' which is read here.
        Dim id As Integer = CInt(doc.Val(DOCATTRIB.ID_Doc))
        Assert.True(id > 0)
        DBProp.WriteVal(id, Twin(5, "M8x40", 40))
        DBProp.WriteVal(id, Twin(9, "Steel", 0))

        Dim back As New TestDoc("", "", 0, "")
        Assert.True(DBDoc.GetDoc(id, back, Core.DocAll))
        Assert.Equal("C:\parts\bolt_m8.par", back.Val(DOCATTRIB.FILEPATH))
        Assert.Equal("Bolt M8", back.Val(DOCATTRIB.DOCC_PARTNAME))
        Assert.Equal("{B0L7}", back.GUIDVer.GUID)
        Assert.Equal(3, back.GUIDVer.Version.ToInteger)
        Assert.Equal(2, back.VariantID)
        Assert.Equal(id, DBDoc.Get_DocID_By_GUIDVer(New GUIDVer("{B0L7}", 3)))
        ' Lookup needs GUID and version to match: version 3 is stored, so version 4 gives -1.
        Assert.Equal(-1, DBDoc.Get_DocID_By_GUIDVer("{B0L7}", 4))

        DBProp.UpdateVal(id, Twin(5, "M8x50", 50))
        ' Ordering by id_prop puts property 5 in row 0; the update replaced 40 by 50 in place, so
        ' there are still two rows.
        Dim vals As DataTable = Query("SELECT id_prop, strval, numval FROM prop_vals WHERE id_doc = " & id & " ORDER BY id_prop")
        Assert.Equal(2, vals.Rows.Count)
        Assert.Equal("M8x50", vals.Rows(0)("strval"))
        Assert.Equal(50.0, CDbl(vals.Rows(0)("numval")))

        Dim removed As Integer = 0
        ' The handler is kept in a variable so the same delegate can be removed again; it records
        ' the id the event passes.
        Dim h As DBDoc.DocumentRemovedEventHandler = Sub(i) removed = i
        AddHandler DBDoc.DocumentRemoved, h
        DBDoc.RemoveDoc(id, True)
        RemoveHandler DBDoc.DocumentRemoved, h
        Assert.Equal(id, removed)
        Assert.Equal(-1, DBDoc.Get_DocID_By_FilePath("C:\parts\bolt_m8.par"))
        Assert.False(DBDoc.GetDoc(id, back, Core.DocAll))
        ' After this removal the document's prop_vals rows are gone as well.
        Assert.Equal(0, Query("SELECT * FROM prop_vals WHERE id_doc = " & id).Rows.Count)
    End Sub

    <Fact>
    Public Sub DBCat_ListsItsDocumentsAndIsRemovedOnceEmpty()
        Dim cat As New TestCat With {.Branch = "Screws", .Specification = "ISO 4017", .GUIDCat = "{CAT1}", .Version = 2, .Catalog = 1}
        DBCat.WriteCat(cat)
        Assert.True(cat.ID > 0)
        Assert.Equal(cat.ID, DBCat.GetCatID_byGUIDver("{CAT1}", 2))
        Dim a As New TestDoc("C:\parts\s1.par", "{S1}", 1, "Screw 1", cat.ID), b As New TestDoc("C:\parts\s2.par", "{S2}", 1, "Screw 2", cat.ID)
        DBDoc.WriteDoc(a)
        DBDoc.WriteDoc(b)

        ' The rows come back as a string grid, ordered so s1 comes first, with the file path in
        ' column 0 and the part name in column 1.
        Dim docs As String(,) = DBDoc.GetDocs(Nothing, {"{CAT1}"}, "FilePath")
        Assert.Equal(2, docs.GetLength(0))
        Assert.Equal("C:\parts\s1.par", docs(0, 0))
        Assert.Equal("Screw 2", docs(1, 1))

        ' The category still has two documents, so the first RemoveEmptyCats keeps it; once both
        ' are removed, the second call drops it and the lookup gives -1.
        DBCat.RemoveEmptyCats()
        Assert.Equal(cat.ID, DBCat.GetCatID_byGUIDver("{CAT1}", 2))
        DBDoc.RemoveDoc(CInt(a.Val(DOCATTRIB.ID_Doc)), True)
        DBDoc.RemoveDoc(CInt(b.Val(DOCATTRIB.ID_Doc)), True)
        DBCat.RemoveEmptyCats()
        Assert.Equal(-1, DBCat.GetCatID_byGUIDver("{CAT1}", 2))
    End Sub

    <Fact>
    Public Sub Get_Connection_FailsWhenTheServerIsUnreachable()
        ' FreePort returns a port whose listener was already stopped, so nothing answers there and
        ' Get_Connection must throw.
        Administrative.DBInfo.SetNewDBInfo("127.0.0.1," & SqlServerFixture.FreePort, Settings.DBName, Executive.DBType.SqlServer, "sa", "smap")
        Try
            Assert.Throws(Of DBCannotConnectException)(Function() Administrative.Get_Connection())
        Finally
            ' Restoring in Finally keeps a failed assertion from leaving later tests pointed at
            ' the dead port.
            Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LocalDbNames_ResolveToTheServerOfTheSettings()
        ' Local database names resolve to the fixture's server, while a plain host name such as
        ' "dbhost" passes through unchanged.
        Assert.Equal(m_Server.Server, Executive.Access.GetLocalDbConnVersion())
        Assert.Equal(m_Server.Server, Administrative.GetNormalizedLocalInstanceString(Administrative.GetPrefferedLocalSqlInstance()))
        Assert.Equal("dbhost", Administrative.GetNormalizedLocalInstanceString("dbhost"))
        ' A localdb name counts as local only without credentials; with "sa"/"smap" it doesn't.
        Assert.True(Administrative.IsLocalServer("(localdb)\MSSQLLocalDB", "", ""))
        Assert.False(Administrative.IsLocalServer("(localdb)\MSSQLLocalDB", "sa", "smap"))
    End Sub
    <Fact>
    Public Sub ProcessFilter_FindsTheDocumentsOfAPropertyTermAndADocumentTerm()
        Dim ids As New List(Of Integer)
        ' Three nuts: n1 is Steel with priority 1, n2 fails the property term (Brass), and n3
        ' fails the priority clause (2), so only the first id may match.
        For Each spec In {({"C:\flt\n1.par", "Steel", "1"}), ({"C:\flt\n2.par", "Brass", "1"}), ({"C:\flt\n3.par", "Steel", "2"})}
            Dim d As New TestDoc(spec(0), "{FLT" & ids.Count & "}", 1, "Nut")
            d.Val(DOCATTRIB.DOCC_PRIORITY) = CInt(spec(2))
            DBDoc.WriteDoc(d)
            ids.Add(CInt(d.Val(DOCATTRIB.ID_Doc)))
            DBProp.WriteVal(ids.Last, Twin(9, spec(1), 0))
        Next
        Dim f As New DBFilter
        f.Add(New FilterTerm From {New FilterClause(9, AlleVia.Common.Streams.PROP_CLASS.STANDARD, Comparation.Equal, "Steel")})
        ' Both document clauses apply; the path pattern also keeps documents written by other
        ' tests out of the result.
        f.DocTerm = New DocDNFTerm From {New DocClause(DOCATTRIB.DOCC_PRIORITY, Comparation.Equal, 1), New DocClause(DOCATTRIB.FILEPATH, Comparation.like, "C:\flt\%")}
        ' ProcessFilter returns the name of a temp table holding the matching id_doc rows; the
        ' test requires a non-empty name.
        Dim table As String = DBDoc.ProcessFilter(f)
        Assert.NotEqual("", table)
        Assert.Equal({ids(0)}, Query("SELECT id_doc FROM " & table).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray)
        Administrative.DropTempTable(table)
        ' Once the table is dropped, querying it fails, and the failure is written exactly once to
        ' the log manager set in SharedLogBase.lm, which stays set after this test.
        Dim log As New MemoryLogMan
        SharedLogBase.lm = log
        Assert.False(Administrative.RunSQLQuery("SELECT id_doc FROM " & table, Nothing))
        Assert.Equal(1, log.Count)
    End Sub

    <Fact>
    Public Sub Gener_Get_MaxName_GivesTheHighestNameOfTheTemplate()
        ' No matching name gives "#". Among the written names only GEN07 and GEN12 fit two
        ' characters after "GEN", so GENX and OTHER99 are skipped and GEN12.par is the highest.
        Assert.Equal("#", DBDoc.Gener_Get_MaxName("GEN??", "GEN00"))
        For Each n In {"GEN07.par", "GEN12.par", "GENX.par", "OTHER99.par"}
            DBDoc.WriteDoc(New TestDoc("C:\gen\" & n, "{" & n & "}", 1, n))
        Next
        Assert.Equal("GEN12.par", DBDoc.Gener_Get_MaxName("GEN??", "GEN00"))
    End Sub
    <Fact>
    Public Sub MigrateDB_CopiesTheRowsOfAnOlderDatabase()
        ' The old database is built with plain SQL as "xse219_" plus the name, with one Documents
        ' row; MigrateDB must copy that row into the database of the current prefix, where it
        ' keeps id 1, and on failure err carries the message.
        Dim name As String = "Mig" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Using conn As New SqlClient.SqlConnection("Data Source=" & m_Server.Server & ";Initial Catalog=master;User ID=sa;Password=smap")
            conn.Open()
            For Each stmt As String In {"CREATE DATABASE xse219_" & name, "USE xse219_" & name,
                             "CREATE TABLE Documents (id_doc INT IDENTITY(1,1) PRIMARY KEY, filepath NVARCHAR(400), aguid NVARCHAR(40), version INT)",
                             "INSERT INTO Documents (filepath, aguid, version) VALUES ('C:\old\a.par', '{OLD}', 7)"}
                Using cmd As New SqlClient.SqlCommand(stmt, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim err As String = Nothing
        Assert.True(DBCreator.MigrateDB(m_Server.Server, "sa", "smap", name, name, "xse219_", err), err)
        Assert.True(DBCreator.IsDBExist(m_Server.Server, Administrative.DB_PREFIX, name, "sa", "smap"))
        Assert.Equal(1, DBDoc.Get_DocID_By_GUIDVer("{OLD}", 7))
        Assert.Equal(1, DBDoc.Get_DocID_By_FilePath("C:\old\a.par"))
    End Sub
End Class
