Imports System.Reflection
Imports SMAP6.SmartInstaller
Imports C1.Win.C1FlexGrid

''' <summary>
''' SmartInstallerDB, the install dialog and Updater on a delivery and an installed database of
''' the SQL Server stand-in. Here every licence is refused, so Updater.Update stops at its licence
''' check; the install behind the check is called directly.
''' </summary>
Public Class SmartInstallerTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh installed database and
    ''' delivery, removed again in Dispose.
    ''' </summary>
    Private ReadOnly m_Delivery As Delivery

    Public Sub New(ByVal server As SqlServerFixture)
        m_Delivery = New Delivery(server.Server)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Delivery.Delete()
    End Sub

    Private Function NewDB() As SmartInstallerDB
        ' The one delivery file plus the same server, database name and login are used by every
        ' SmartInstallerDB these tests open.
        Return New SmartInstallerDB(New List(Of String) From {m_Delivery.MdfPath}, SMAP6.Base.Settings.DBServer, "xse220_" & SMAP6.Base.Settings.DBName, "sa", "smap")
    End Function

    <Fact>
    Public Sub SmartInstallerDB_ReadsTheCategoriesAndDocumentsOfBothSides()
        Dim oDB As SmartInstallerDB = NewDB()
        Try
            Assert.Equal(Delivery.V2.ToInteger, oDB.DeliveredVersion.ToInteger)
            ' The delivery lists four documents, one of them withdrawn by change 100; the expected
            ' count is three.
            Assert.Equal(3, oDB.AllDocsCount)
            Dim bolts As SmartInstallerDB.Category = oDB.Categories("Fasteners\Bolts")
            Dim pins As SmartInstallerDB.Category = oDB.Categories("Pins")
            ' Bolts was installed at 1.0 and is delivered at 2.0 with Old Bolt withdrawn, so all
            ' four flags hold; Pins is delivered only.
            Assert.True(bolts.Delivered And bolts.Installed And bolts.ForUpdate And bolts.HasInvalidPart)
            Assert.True(pins.Delivered)
            Assert.False(pins.Installed Or pins.HasInvalidPart)

            ' Documents stay empty until LoadDocs runs and are keyed by part GUID, the same
            ' MD5-based GUID the part files got.
            bolts.LoadDocs(False)
            Dim m8 As SmartInstallerDB.Document = bolts.Documents(Delivery.GuidOf("Bolt M8"))
            Assert.True(m8.Delivered And m8.Installed And Not m8.Invalid)
            Assert.Equal("bolts.par", m8.Multiparname)
            Assert.Equal(Delivery.V1.ToInteger, m8.VersionInstalled)
            ' Changes are keyed by change id; id 1 is the ChangeList row "Dimensions".
            Assert.Equal("Dimensions", CType(m8.Changes(1), SmartInstallerDB.Change).Description)
            Dim m10 As SmartInstallerDB.Document = bolts.Documents(Delivery.GuidOf("Bolt M10"))
            Assert.True(m10.Delivered And Not m10.Installed)
            Dim old As SmartInstallerDB.Document = bolts.Documents(Delivery.GuidOf("Old Bolt"))
            ' Old Bolt was installed from the 1.0 file and is withdrawn by change 100, so it is
            ' flagged as invalid and as to be removed.
            Assert.True(old.Installed And old.Invalid And old.Remove)
        Finally
            oDB.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SmartInstallerDB_TakesInstalledPartsWithAZeroOrNoVersion()
        ' The installed rows are changed directly: Bolt M8 gets version 0 and Old Bolt a NULL
        ' version.
        Using conn As SqlClient.SqlConnection = SMAP6.Base.DB.Administrative.Get_Connection()
            Delivery.Exec(conn, "UPDATE Documents SET version = 0 WHERE aguid = @p0", Delivery.GuidOf("Bolt M8"))
            Delivery.Exec(conn, "UPDATE Documents SET version = NULL WHERE aguid = @p0", Delivery.GuidOf("Old Bolt"))
        End Using
        Dim oDB As SmartInstallerDB = NewDB()
        Try
            Dim bolts As SmartInstallerDB.Category = oDB.Categories("Fasteners\Bolts")
            bolts.LoadDocs(False)
            Assert.Equal(0, CType(bolts.Documents(Delivery.GuidOf("Bolt M8")), SmartInstallerDB.Document).VersionInstalled)
            ' A part with a NULL version still counts as installed.
            Assert.True(CType(bolts.Documents(Delivery.GuidOf("Old Bolt")), SmartInstallerDB.Document).Installed)
        Finally
            oDB.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A category whose every part is withdrawn is left out, whichever delivery holds it, and a
    ''' category that two deliveries hold is listed once.
    ''' </summary>
    <Fact>
    Public Sub SmartInstallerDB_JoinsSeveralDeliveries()
        ' A second delivery is made: an empty database whose only row is its version.
        Dim empty As String = IO.Path.Combine(m_Delivery.Folder, "Empty.mdf")
        Using conn As New SqlClient.SqlConnection("Data Source=" & SMAP6.Base.Settings.DBServer & ";Initial Catalog=" & m_Delivery.MdfPath & ";User ID=sa;Password=smap")
            conn.Open()
            ' The added category's only document is withdrawn by change 100 and has file id 0,
            ' which has no Filenames row.
            Delivery.Exec(conn, "INSERT INTO Categories (id_cat, branch, aGUID, scatalog) VALUES (3, 'Withdrawn', '{6A1F0C2E-0000-4000-8000-000000000003}', 1)")
            Delivery.Exec(conn, "INSERT INTO Documents (id_doc, id_cat, aGUID, version, id_file, id_part) VALUES (5, 3, @p0, 1, 0, 5)", Delivery.GuidOf("Gone"))
            Delivery.Exec(conn, "INSERT INTO Changes (id_doc, id_change, Version) VALUES (5, 100, 1)")
            ' NewDatabase leaves conn on the new database, so the version row goes there.
            Delivery.NewDatabase(conn, empty)
            Delivery.Exec(conn, "INSERT INTO DBconfig (Version) VALUES (@p0)", Delivery.V2.ToInteger)
        End Using
        ' Two runs: the same delivery listed twice, and the delivery with the empty one; both must
        ' list Bolts and Pins exactly once and leave out the withdrawn category.
        For Each deliveries As String() In {({m_Delivery.MdfPath, m_Delivery.MdfPath}), ({m_Delivery.MdfPath, empty})}
            Dim oDB As New SmartInstallerDB(deliveries.ToList, SMAP6.Base.Settings.DBServer, "xse220_" & SMAP6.Base.Settings.DBName, "sa", "smap")
            Try
                Assert.Equal({"Fasteners\Bolts", "Pins"}, oDB.Categories.Keys.Cast(Of String).OrderBy(Function(s) s).ToArray)
            Finally
                oDB.Dispose()
            End Try
        Next
    End Sub

    ''' <summary>The dialog as the calling tool shows it, on the test's databases.</summary>
    Private Function NewForm() As frmMain
        Dim frm As New frmMain(False, "")
        ' The connection properties and delivery paths are all set before Show.
        frm.DBServer = SMAP6.Base.Settings.DBServer
        frm.DBName = "xse220_" & SMAP6.Base.Settings.DBName
        frm.DBUser = "sa"
        frm.DBPwd = "smap"
        frm.DeliveryDBPaths = New List(Of String) From {m_Delivery.MdfPath}
        ' Show, not ShowDialog, returns at once, so the test drives the controls itself.
        frm.Show()
        Return frm
    End Function

    Private Shared Function Node(ByVal frm As frmMain, ByVal ParamArray path As String()) As Windows.Forms.TreeNode
        ' The walk starts at the first root node; First throws when no child has the given text.
        Dim n As Windows.Forms.TreeNode = frm.tvwCats.Nodes(0)
        For Each p As String In path
            n = n.Nodes.Cast(Of Windows.Forms.TreeNode).First(Function(c) c.Text = p)
        Next
        Return n
    End Function

    <Fact>
    Public Sub Install_OfOneCategoryAddsItsPartsAndRemovesTheWithdrawnOne()
        Using frm As frmMain = NewForm()
            Assert.Equal(New AlleVia.Common.SmapVersion(Delivery.V2.ToInteger).ToString, frm.lblVer.Text)
            frm.tvwCats.SelectedNode = Node(frm, "Fasteners", "Bolts")
            ' Row 0 of the grid is its header, so data rows run from 1 to Rows.Count - 1; the
            ' order is not fixed, hence the sort.
            Assert.Equal({"Bolt M10", "Bolt M8", "Old Bolt"}, Enumerable.Range(1, frm.flxDocs.Rows.Count - 1).Select(Function(r) CStr(frm.flxDocs(r, frm.flxDocs.Cols("Partname").Index))).OrderBy(Function(s) s).ToArray)
            ' The selected category is marked for update and add before installing.
            frm.UpdateAndAddToolStripMenuItem.PerformClick()
            frm.btnInstall.PerformClick()
            Assert.Equal(Windows.Forms.DialogResult.OK, frm.DialogResult)
        End Using
        Dim parts As Dictionary(Of String, Integer) = Delivery.Installed()
        ' Old Bolt is removed, Bolt M10 added and Bolt M8 raised to 2.0.
        Assert.Equal({"Bolt M10", "Bolt M8"}, parts.Keys.OrderBy(Function(s) s).ToArray)
        Assert.Equal(Delivery.V2.ToInteger, parts("Bolt M8"))
    End Sub

    <Fact>
    Public Sub Install_TakesADeliveryNamedWithSlashesWhileTheStandardFolderHasABackslash()
        SMAP6.Base.Settings.StandardFolder = m_Delivery.Folder & "\Standard"
        ' Every 500 ms any modal form is closed.
        Using frm As frmMain = NewForm(), t As New Windows.Forms.Timer With {.Interval = 500, .Enabled = True}
            ' closes the message a refused file shows
            AddHandler t.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.Modal).ToList.ForEach(Sub(f) f.Close())
            frm.UpdateAndAddToolStripMenuItem.PerformClick()
            frm.btnInstall.PerformClick()
        End Using
        ' With the backslash folder, all three delivered parts are installed and Old Bolt is gone.
        Assert.Equal({"Bolt M10", "Bolt M8", "Pin 6"}, Delivery.Installed().Keys.OrderBy(Function(s) s).ToArray)
    End Sub

    <Fact>
    Public Sub Install_TakesThePartTicksOverTheCategoryAction()
        Using frm As frmMain = NewForm()
            frm.tvwCats.SelectedNode = Node(frm, "Pins")
            ' Only Pins is marked for update and add; Bolts is then selected but given no action.
            frm.UpdateAndAddToolStripMenuItem.PerformClick()
            frm.tvwCats.SelectedNode = Node(frm, "Fasteners", "Bolts")
            Dim grid As C1FlexGrid = frm.flxDocs
            Dim m8 As Integer = grid.FindRow("Bolt M8", 1, grid.Cols("Partname").Index, True)
            ' Starting an edit on the checkbox cell ticks it, as the check on the next line
            ' confirms.
            Assert.True(grid.StartEditing(m8, grid.Cols("Remove").Index))
            Assert.Equal(CheckEnum.Checked, grid.GetCellCheck(m8, grid.Cols("Remove").Index))
            frm.btnInstall.PerformClick()
        End Using
        ' Only Pin 6 remains; no installed bolt is left.
        Assert.Equal({"Pin 6"}, Delivery.Installed().Keys.ToArray)
    End Sub

    <Fact>
    Public Sub Find_SelectsTheFirstPartFoundAndFindNextTheOther()
        Using frm As frmMain = NewForm()
            ' The query is lower case, yet both bolt names are expected as hits.
            frm.findManager.Controls.Find("txtQuery", True)(0).Text = "bolt m"
            Dim btnFind As Windows.Forms.Button = frm.findManager.Controls.Find("btnFind", True)(0)
            Dim grid As C1FlexGrid = frm.flxDocs
            Dim found As New List(Of String)
            ' The first click finds one part and the second the next; both lie in Bolts, and their
            ' order is not fixed, so the names are compared sorted.
            For i As Integer = 1 To 2
                btnFind.PerformClick()
                Assert.Equal("Bolts", frm.tvwCats.SelectedNode.Text)
                found.Add(CStr(grid(grid.Row, grid.Cols("Partname").Index)))
            Next
            Assert.Equal({"Bolt M10", "Bolt M8"}, found.OrderBy(Function(s) s).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub Cancel_ClosesWithoutChange()
        Using frm As frmMain = NewForm()
            frm.UpdateAndAddToolStripMenuItem.PerformClick()
            frm.btnCancel.PerformClick()
            Assert.False(frm.Visible)
        End Using
        ' Cancel leaves the installed parts as they were before the dialog opened.
        Assert.Equal({"Bolt M8", "Old Bolt"}, Delivery.Installed().Keys.OrderBy(Function(s) s).ToArray)
    End Sub

    Private Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        ' GetMethod returns Nothing for an unknown name, and Invoke wraps an exception from the
        ' method in a TargetInvocationException.
        Return GetType(Updater).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    <Fact>
    Public Sub AddAndUpdateAll_WithoutLicenceChangesNothing()
        Dim upd As New Updater(New List(Of String) From {m_Delivery.MdfPath})
        ' Without a licence AddAndUpdateAll returns False and the installed parts stay as they
        ' were.
        Assert.False(upd.AddAndUpdateAll())
        Assert.Equal({"Bolt M8", "Old Bolt"}, Delivery.Installed().Keys.OrderBy(Function(s) s).ToArray)
    End Sub

    <Fact>
    Public Sub Install_BehindTheLicenceCheckAddsAndUpdatesEveryDeliveredCategory()
        Dim upd As New Updater(New List(Of String) From {m_Delivery.MdfPath}, "xse220_" & SMAP6.Base.Settings.DBName)
        ' The delivery's content check must pass before the install is called.
        Assert.True(CBool(CallPrivate(upd, "CheckDDBContent")))
        Dim oDB As SmartInstallerDB = NewDB()
        Try
            ' as Update sets them for AddAndUpdateAll
            For Each cat As SmartInstallerDB.Category In oDB.Categories.Values
                cat.SetByUser = True
                cat.InstallationType = SmartInstallerDB.CatToInstal.UpdateAdd
            Next
            Assert.True(CBool(CallPrivate(upd, "Instalation", oDB)))
        Finally
            oDB.Dispose()
        End Try
        Dim parts As Dictionary(Of String, Integer) = Delivery.Installed()
        Assert.Equal({"Bolt M10", "Bolt M8", "Pin 6"}, parts.Keys.OrderBy(Function(s) s).ToArray)
        Assert.Equal(Delivery.V2.ToInteger, parts("Bolt M8"))
    End Sub
End Class
