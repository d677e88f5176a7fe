Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Document
Imports SMAP6.GUIDS

' Settings, the CAD client and the property caches are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A standard-part family in the database (SQL Server stand-in).</summary>
Public Class CategoryTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    ' the project's paths are Windows paths (MONO_IOMAP maps them)
    Private ReadOnly root As String = (IO.Path.GetTempPath() & "smap6-cat-" & Guid.NewGuid.ToString("N")).Replace("/"c, "\"c)
    Private ReadOnly mother As String
    ''' <summary>
    ''' VB runs field initializers before the constructor body, so merklng.xml is in place before
    ''' connecting; copied tells Dispose whether to remove it again.
    ''' </summary>
    Private ReadOnly copied As Boolean = Parts.DeployMerkLng()

    Public Sub New(ByVal server As SqlServerFixture)
        ' Each test instance gets a random database name, "Cat" plus eight hex digits.
        Settings.DBName = "Cat" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The database type is set to SqlServer before ConnectDB uses it.
        Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, Nothing, Settings.eTargetPlatform.Classic, False)
        DBCache.UseDB = True
        Settings.StandardFolder = root & "\std"
        Settings.GenFolder = root & "\gen"
        Settings.WorkingFolder = root & "\work"
        ' The mother file lies under the standard folder. ReadSmapInfo refuses a file outside it,
        ' as FileWithoutStreamOrOutsideTheStandardFolderIsRefused shows.
        IO.Directory.CreateDirectory(Settings.StandardFolder & "\Nuts")
        mother = Settings.StandardFolder & "\Nuts\nuts.par"
        Parts.NewNutFile(mother)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If copied Then Parts.RemoveMerkLng()
        Try
            IO.Directory.Delete(root, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the family from the mother file and writes it to the database. A second call reuses
    ''' the same category and document records.
    ''' </summary>
    Private Function Import() As Category
        Dim cat As New Category
        Dim abort As Boolean
        Assert.True(cat.ReadSmapInfo(mother, abort))
        Assert.False(abort)
        cat.Synchronize()
        Return cat
    End Function

    ''' <summary>
    ''' Searches the properties linearly by name and returns Nothing when none matches.
    ''' </summary>
    Private Shared Function ValueOf(ByVal d As DBDocument, ByVal name As String) As String
        For Each pv As PropValTwin In d.Properties
            If pv.Name = name Then Return pv.strVal
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ImportsAFamilyIntoItsCategory()
        Dim cat As Category = Import()
        Assert.True(cat.ID > 0)
        Assert.Equal(2, cat.Count)
        For Each e As DictionaryEntry In cat
            Dim d As StdDocument = CType(e.Value, StdDocument)
            Assert.True(d.ID > 0)
            Assert.True(d.IsInDB)
            Assert.Same(d, cat(d.ID)) 're-keyed under the id the database gave it
        Next
        ' The category can be found again by its GUID and version.
        Assert.Equal(cat.ID, DBCat.GetCatID_byGUIDver(cat.GUIDCat, cat.Version))
    End Sub

    <Fact>
    Public Sub ImportingAgainKeepsTheRecords()
        Dim first As Category = Import()
        Dim ids As New List(Of Integer)
        For Each e As DictionaryEntry In first
            ids.Add(CType(e.Value, StdDocument).ID)
        Next
        Dim second As Category = Import()
        Assert.Equal(first.ID, second.ID)
        For Each e As DictionaryEntry In second
            ' Every document of the second import has an ID from the first import, so no duplicate
            ' rows were created.
            Assert.Contains(CType(e.Value, StdDocument).ID, ids)
        Next
        Dim back As New Category
        ' Loading by ID confirms that two documents, not four, belong to the category.
        back.DB_Load(first.ID)
        Assert.Equal(2, back.Count)
    End Sub

    <Fact>
    Public Sub FileWithoutStreamOrOutsideTheStandardFolderIsRefused()
        Dim plain As String = Settings.StandardFolder & "\Nuts\plain.par"
        Parts.NewPartFile(plain)
        Dim abort As Boolean
        ' A file with no stream throws, while a file outside the standard folder returns False and
        ' sets abort.
        Assert.Throws(Of NoSmapStreamException)(Function() New Category().ReadSmapInfo(plain, abort))

        ' root\nuts.par lies outside root\std, the standard folder.
        Dim outside As String = root & "\nuts.par"
        Parts.NewNutFile(outside)
        Assert.False(New Category().ReadSmapInfo(outside, abort))
        Assert.True(abort)
    End Sub

    <Fact>
    Public Sub RegistersAPartWithItsFileProperties()
        ' A plain part outside the standard folder can still be registered as a document with its
        ' file properties.
        Dim path As String = root & "\bracket.par"
        Parts.NewPartFile(path)
        Dim pm As New PropMan
        pm.Std(FILE_ID.strTitle) = "Bracket"
        pm.WriteFile(path, True)

        Dim d As New DBDocument(path)
        d.Synchronize()
        Assert.True(d.ID > 0)
        Assert.True(d.IsInDB)
        Assert.Equal("Bracket", New StdDocument(d.ID).Properties(FILE_ID.strTitle).StrVal)

        pm.Std(FILE_ID.strTitle) = "Bracket, long"
        pm.WriteFile(path, True)
        Dim again As New DBDocument(path)
        ' Synchronizing the same path again updates the existing record under the same ID instead
        ' of adding one.
        again.Synchronize()
        Assert.Equal(d.ID, again.ID)
        Assert.Equal("Bracket, long", New StdDocument(d.ID).Properties(FILE_ID.strTitle).StrVal)

        ' After deletion the document reports that it is no longer in the database.
        Assert.True(again.DB_Delete())
        Assert.False(again.IsInDB)
    End Sub

    <Fact>
    Public Sub ReadsTheFamilyBackWithItsValues()
        Dim cat As Category = Import()
        Dim back As New Category
        back.DB_Load(cat.ID)
        ' Branch and specification come from NutInfo's category path and catalogue specification.
        Assert.Equal("Fasteners\Nuts", back.Branch)
        Assert.Equal("ISO 4032", back.Specification)
        Assert.Equal(2, back.Count)
        Dim names As New List(Of String)
        For Each e As DictionaryEntry In back
            ' Each document is re-read by its ID, so its name and values come from the database.
            Dim d As New StdDocument(CType(e.Value, StdDocument).ID)
            names.Add(d.PartName & "=" & ValueOf(d, "Size"))
            Assert.Equal(cat.ID, d.ID_Cat)
        Next
        names.Sort()
        ' After sorting, M10 comes before M12; each Size value is the last word of its part name.
        Assert.Equal({"Hexagon nut M10=M10", "Hexagon nut M12=M12"}, names.ToArray)
    End Sub

    <Fact>
    Public Sub GeneratesAVariantFromItsMotherFile()
        Dim cat As Category = Import()
        Dim id As Integer = -1
        For Each e As DictionaryEntry In cat
            ' VariantID 1 is the second part NutInfo writes (i = 1), the M12 nut, so id stays -1
            ' only if no such variant exists.
            If CType(e.Value, StdDocument).VariantID = 1 Then id = CType(e.Value, StdDocument).ID
        Next
        Dim d As New StdDocument(id)
        d.Generate(New MemoryLogMan, False)

        Assert.True(IO.File.Exists(d.FilePath), d.FilePath)
        Dim si As New SMAPInfo
        si.Read(d.FilePath)
        ' The generated file carries a single stream for its one variant, not the mother's
        ' multi-part stream.
        Assert.Equal(STREAM_TYPE.SINGLESTREAM, si.nStreamType)
        Assert.Equal("Hexagon nut M12", si.ss.LD(Language.English).strPartName)
        ' Property 0 of part 0 is Size, whose value in the variant is M12.
        Assert.Equal("M12", si.pm.GetItem(0, 0, Language.English).strVal())
        Dim pm As New PropMan
        pm.ReadFile(d.FilePath)
        ' "1.0" comes from the PartVersion 1.0 that NutInfo writes.
        Assert.Equal("1.0", pm.Custom(Singleton(Of LRS).Instance("strVersion", "#<strVersion>")))
        Dim back As New StdDocument(id)
        ' Generating stores the generated status and the file path in the database, as a fresh
        ' read shows.
        Assert.Equal(STATUS.docstat_generated, back.StatusID)
        Assert.Equal(d.FilePath, back.FilePath)
    End Sub

    <Fact>
    Public Sub PartNameFollowsTheLanguage()
        Dim cat As Category = Import()
        Dim d As New StdDocument(CType(cat.Cast(Of DictionaryEntry).First.Value, StdDocument).ID)
        Dim name As String = d.PartName
        d.Lang = Core.DbLanguage 'before any name is added the row's name stays
        Assert.Equal(name, d.PartName)
        ' The second language is German unless the database language already is German, in which
        ' case it is French.
        Dim other As Language = If(Core.DbLanguage = Language.German, Language.French, Language.German)
        d.AddLang(name, Core.DbLanguage)
        d.AddLang("Sechskantmutter", other)
        d.Lang = other
        Assert.Equal("Sechskantmutter", d.PartName)
        d.Lang = Core.DbLanguage
        Assert.Equal(name, d.PartName)
    End Sub

    <Fact>
    Public Sub ReadsReferencesThatRunInACircle()
        Dim ids As Integer() = Import().Cast(Of DictionaryEntry).Select(Function(e) CType(e.Value, StdDocument).ID).ToArray
        ' The two links point at each other, so reading all references has to stop at the cycle.
        DBDoc.AddLink(ids(0), ids(1))
        DBDoc.AddLink(ids(1), ids(0))
        Dim d As New StdDocument(ids(0))
        Assert.True(d.DB_ReadAllReferences())
        ' The cycle yields the other document exactly once.
        Assert.Equal(ids(1), CType(d.References, DBLinkArray).Cast(Of DBDocument).Single.ID)
    End Sub

    <Fact>
    Public Sub ListsTheFamilyWithTheColumnsAsked()
        Dim cat As Category = Import()
        cat.UseViewIndex = True
        Dim T As New DataTable
        cat.Fill(T, New PropertyIDList, New DocAttribList From {DOCATTRIB.DOCC_PARTNAME, DOCATTRIB.DOCC_FILEPATH}, True, False, True, -1)
        ' With UseViewIndex set, the rows get a view_index column numbered 0 and 1.
        Assert.Equal({0, 1}, T.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("view_index"))).ToArray)
        ' Document attribute columns are named "DOC_" plus the enum name of the attribute.
        Assert.Equal({"Hexagon nut M10", "Hexagon nut M12"}, T.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DOC_" & DOCATTRIB.DOCC_PARTNAME.ToString))).OrderBy(Function(s) s).ToArray)
    End Sub

    <Fact>
    Public Sub CategoryReportListsTheCategory()
        Dim cat As Category = Import()
        Dim cats As New CatDict
        cats.DB_Load()
        Dim rep As New TableReportCat
        rep.DataSource = cats
        ' The database is new for each test, so the only category is the one just imported.
        Assert.Equal(1, rep.Data.Rows.Count)
        Assert.Equal("Fasteners\Nuts", rep.Data.Rows(0)("Branch"))
        Assert.Equal(cat.GUIDCat, rep.Data.Rows(0)("aGUID"))
    End Sub

    <Fact>
    Public Sub GuidDatabaseKeepsAssignedGuids()
        Using dg As New DataGuide(GUID_AUTHORITY.DB, New MSSQLGuidDBClient(Settings.DBServer, "", Settings.DBServerUser, Settings.DBServerPwd))
            Dim si As SMAPInfo = Parts.NutInfo()
            Dim log As New MemoryLogMan
            Assert.False(dg.AssignGUIDs(si, log)) 'new GUIDs are reported
            Assert.Equal(5, log.Count)
            Dim guidCat As String = si.stream.SH.guidCat, guidChar As String = si.pm.guidProp(0), guidPart As String = si.ms.SD(0).guidPart
            Assert.False(Streams.Guids.IsEmptyGuid(guidCat))
            Assert.False(Streams.Guids.IsEmptyGuid(guidChar))
            Assert.False(Streams.Guids.IsEmptyGuid(guidPart))

            ' A second NutInfo with the same names gets the category and characteristic GUIDs
            ' assigned the first time, so the database keeps them by name.
            Dim again As SMAPInfo = Parts.NutInfo()
            dg.AssignGUIDs(again, New MemoryLogMan)
            Assert.Equal(guidCat, again.stream.SH.guidCat)
            Assert.Equal(guidChar, again.pm.guidProp(0))
            ' Assigning again on an info that already has its GUIDs returns True and leaves the
            ' part GUID unchanged.
            Assert.True(dg.AssignGUIDs(si, New MemoryLogMan))
            Assert.Equal(guidPart, si.ms.SD(0).guidPart)

            Dim custom As String = Streams.Guids.EMPTY_GUID, custom2 As String = Streams.Guids.EMPTY_GUID
            dg.AssignCustomGUID("Finish", custom)
            dg.AssignCustomGUID("Finish", custom2)
            ' The same custom property name gets the same GUID on both calls.
            Assert.Equal(custom, custom2)
        End Using
    End Sub
End Class
