Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Controls
Imports SMAP6.Document
Imports SMAP6.Utilities
Imports SMAP6.Utilities.SMARTINSTALLER

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Delivery files registered into the installed database on the SQL Server stand-in, and the
''' category tree of that database. Part files are made through the CAD stand-in.
''' </summary>
Public Class RegisterTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    ''' <summary>
    ''' Each test gets its own temporary folder, named by a fresh GUID, so the standard folder, gen
    ''' folder, install log and delivery file of one test never meet another's; Dispose deletes the
    ''' whole tree.
    ''' </summary>
    Private ReadOnly m_Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "smap6ctl_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The shared log manager is saved before the constructor replaces it with a MemoryLogMan, so
    ''' Dispose can restore it and later tests log where they did before.
    ''' </summary>
    Private ReadOnly m_OldLm As LogMan = SharedLogBase.lm

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test runs against its own database and
    ''' empty standard folder on the fixture's server.
    ''' </summary>
    Public Sub New(ByVal server As SqlServerFixture)
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        IO.Directory.CreateDirectory(m_Folder)
        ' Registration reads the default characteristics from merklng.xml next to the program (here the test host)
        Dim merkLng As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "merklng.xml")
        ' The file is copied only when absent, so a merklng.xml already placed next to the host is
        ' kept as it is.
        If Not IO.File.Exists(merkLng) Then IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "merklng.xml"), merkLng)
        ' The name is "Ctl" plus the first eight hex digits of a new GUID, so each test instance
        ' uses a different database.
        Settings.DBName = "Ctl" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Settings.StandardFolder = IO.Path.Combine(m_Folder, "Standard")
        Settings.GenFolder = IO.Path.Combine(m_Folder, "Gen")
        IO.Directory.CreateDirectory(Settings.StandardFolder)
        SharedLogBase.lm = New MemoryLogMan
        ' ConnectDB takes the database name chosen above, so Settings.DBName has to be set before
        ' this call.
        DBCreator.ConnectDB(server.Server, Settings.DBName, "sa", "smap", Cache.StdProperties, Settings.eTargetPlatform.Classic, False)
        DBCache.UseDB = False
        DBCache.UseDB = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SharedLogBase.lm = m_OldLm
        Try
            ' Only IO errors are swallowed, so a file that is still held open does not fail the
            ' test; other exceptions still surface.
            IO.Directory.Delete(m_Folder, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    ''' <summary>A part file of the CAD stand-in; with a multi-part stream of the parts when names are given.</summary>
    Private Function NewPartFile(ByVal name As String, ByVal branch As String, ParamArray parts As String()) As String
        Dim path As String = IO.Path.Combine(Settings.StandardFolder, name)
        ' Each call starts its own application instance and quits it after saving, so no instance
        ' outlives the call.
        Dim app As Object = CreateObject("SolidEdge.Application")
        Dim doc As Object = app.Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(path)
        doc.Close(False)
        app.Quit()
        ' With no part names, the file keeps no SMAPINFO stream. The "plain" file of the first
        ' test is made this way, and the branch argument is then not used.
        If parts.Length = 0 Then Return path
        Dim si As New SMAPInfo(STREAM_TYPE.MULTISTREAM)
        si.stream.SH.PartVersion = New SmapVersion(1, 0)
        ' The category GUID is new for every file, so two files on the same branch still get
        ' different category GUIDs.
        si.stream.SH.guidCat = "{" & Guid.NewGuid.ToString.ToUpper & "}"
        si.ms.LH(Language.English).strCatPath = branch
        ' One PropItem is reused for all parts. Each pass sets iPart and the value, then stores it
        ' with SetItem.
        Dim size As PropItem = si.pm.NewItem(0, Language.English)
        size.strName = "Size"
        For i As Integer = 0 To parts.Length - 1
            size.iPart = i
            ' The size value is the last space-separated word of the part name, so "Bolt M10"
            ' gives "M10".
            size.setVal(parts(i).Split(" "c).Last, 0)
            si.pm.SetItem(size)
            si.ms.SD(i).nPriority = 1
            ' The part GUID comes from the name through GuidOf, so Multi can name the same parts
            ' without reading the file.
            si.ms.SD(i).guidPart = GuidOf(parts(i))
            si.ms.LD(Language.English, i).strPartName = parts(i)
            ' Spaces become underscores, so "Bolt M10" gets the file name "Bolt_M10.par".
            si.ms.LD(Language.English, i).strPartFileName = parts(i).Replace(" ", "_") & ".par"
        Next
        si.Write(path)
        Return path
    End Function

    ''' <summary>
    ''' The MD5 hash of the UTF-8 name is 16 bytes, exactly one Guid, written uppercase in braces.
    ''' The same name therefore gives the same GUID on every call.
    ''' </summary>
    Private Shared Function GuidOf(ByVal part As String) As String
        Return "{" & New Guid(Security.Cryptography.MD5.Create.ComputeHash(Text.Encoding.UTF8.GetBytes(part))).ToString.ToUpper & "}"
    End Function

    ''' <summary>
    ''' Builds the entry Register_SMART takes for one file: its path, plus the derived GUIDs of the
    ''' parts to register, each used as both key and value.
    ''' </summary>
    Private Shared Function Multi(ByVal path As String, ParamArray parts As String()) As Multipar
        Dim mp As New Multipar With {.Name = path}
        For Each p As String In parts
            mp.GUIDs.Add(GuidOf(p), GuidOf(p))
        Next
        Return mp
    End Function

    Private Shared Function PartsInDB() As List(Of String)
        Dim dt As DataTable = Nothing
        ' Joins the language rows to their documents and returns the distinct part names sorted,
        ' so the tests can compare ordered arrays; if the query fails, the log text becomes the
        ' assertion message.
        Assert.True(Administrative.RunSQLQuery("SELECT DISTINCT l.partname FROM lngDoc l JOIN Documents d ON d.id_doc = l.id_doc ORDER BY l.partname", dt), SharedLogBase.lm.ToString)
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
    End Function

    <Fact>
    Public Sub Register_SMART_RegistersTheFilesAndReportsOneWithoutStream()
        Dim bolts As String = NewPartFile("bolts.par", "Fasteners\Bolts", "Bolt M8", "Bolt M10")
        Dim plain As String = NewPartFile("plain.par", Nothing)
        Dim nuts As String = NewPartFile("nuts.par", "Fasteners\Nuts", "Nut M8")
        Dim log As String = IO.Path.Combine(m_Folder, "install.log")
        ' "Nothing" here is only a part name. The plain file has no stream, so its GUID matches
        ' nothing in the file.
        Dim files As New Collection From {Multi(bolts, "Bolt M8", "Bolt M10"), Multi(plain, "Nothing"), Multi(nuts, "Nut M8")}

        Using frm As New frmProgress("Install", True, log)
            frm.Register_SMART(files, True, IO.Path.Combine(m_Folder, "delivery.mdf"))
            ' The overall result is False because one file has no stream. PartsInDB below shows
            ' that the other two files were still registered.
            Assert.False(frm.SmartInstallerResultOK)
        End Using

        ' The names are sorted as text, so "Bolt M10" comes before "Bolt M8" because '1' sorts
        ' below '8'.
        Assert.Equal({"Bolt M10", "Bolt M8", "Nut M8"}, PartsInDB())
        Dim report As String = IO.File.ReadAllText(log)
        Assert.True(report.Contains(plain & ": not registered, the file holds no SMAPINFO stream."), report)
        Assert.True(report.Contains(bolts & ": 2 parts registered in Fasteners\Bolts"), report)
        Assert.True(report.Contains(nuts & ": 1 parts registered in Fasteners\Nuts"), report)
    End Sub

    <Fact>
    Public Sub Register_SMART_TakesOnlyTheListedPartsOfAFile()
        Dim bolts As String = NewPartFile("bolts.par", "Fasteners\Bolts", "Bolt M8", "Bolt M10")
        Dim log As String = IO.Path.Combine(m_Folder, "install.log")
        Using frm As New frmProgress("Install", True, log)
            ' Only Bolt M10 is listed, although the file also carries Bolt M8.
            frm.Register_SMART(New Collection From {Multi(bolts, "Bolt M10")}, True, "")
            Assert.True(frm.SmartInstallerResultOK, IO.File.ReadAllText(log) & SharedLogBase.lm.ToString)
        End Using
        ' Bolt M8 stays out of the database because its GUID was not in the list.
        Assert.Equal({"Bolt M10"}, PartsInDB())
    End Sub

    <Fact>
    Public Sub CatViewer_ShowsTheCategoriesAndSelectsOneByPath()
        Dim bolts As String = NewPartFile("bolts.par", "Fasteners\Bolts", "Bolt M8")
        Dim pins As String = NewPartFile("pins.par", "Pins", "Pin 6")
        Using frm As New frmProgress("Install", False, "")
            frm.Register_SMART(New Collection From {Multi(bolts, "Bolt M8"), Multi(pins, "Pin 6")}, False, "")
        End Using
        Dim cats As New CatDict
        ' The categories are read back from the database after registration.
        cats.DB_Load()
        Dim rep As New TableReportCat
        rep.DataSource = cats

        Using viewer As New CatViewer
            Dim ended As CatNode = Nothing
            ' The handler records the node the event reports, so the test can check it against
            ' SelectNode's return.
            AddHandler viewer.EndCategorySelected, Sub(n) ended = n
            viewer.DataSource = rep
            ' Only root nodes are compared: Bolts is a child of Fasteners, so the roots are
            ' Fasteners and Pins. They are sorted because their order is not checked.
            Assert.Equal({"Fasteners", "Pins"}, viewer.Nodes.Cast(Of System.Windows.Forms.TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray)

            ' The path is given in a different case; the test expects a case-insensitive match
            ' that returns the node with its stored spelling.
            Dim node As CatNode = viewer.SelectNode("fasteners\BOLTS", False)
            Assert.NotNull(node)
            Assert.Equal("Fasteners\Bolts", node.FullPath)
            ' The node ID is the category ID for the branch at version 1.0, the PartVersion
            ' NewPartFile writes.
            Assert.Equal(DBCat.GetCatID_bybranchver("Fasteners\Bolts", New SmapVersion(1, 0).ToInteger), node.ID)
            Assert.Same(node, viewer.SelectedNode)
            Assert.Same(node, ended)
            Assert.Null(viewer.SelectNode("Fasteners\Screws", False))
            ' An unknown path returns Nothing with False, but with True it returns a node whose ID
            ' is -1.
            Assert.Equal(-1, viewer.SelectNode("Fasteners\Screws", True).ID)
        End Using
    End Sub
End Class
