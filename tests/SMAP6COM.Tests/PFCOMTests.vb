Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.COM
Imports SMAP6.Document
Imports SMAP6.PartFinderLib

''' <summary>PFCOM's jobs as an outside program calls them, on the installation's database and files.</summary>
Public Class PFCOMTests
    Implements IClassFixture(Of Installation), IDisposable

    ''' <summary>
    ''' The Installation fixture is built once for the class, so all tests share its database,
    ''' family and folders.
    ''' </summary>
    Private ReadOnly inst As Installation
    Private ReadOnly pf As PFCOM

    Public Sub New(ByVal inst As Installation)
        Me.inst = inst
        ' A new PFCOM is created for every test, and LoadSettings returns 0 when it reads the
        ' installation's settings.
        pf = New PFCOM
        Assert.Equal(0, pf.LoadSettings(inst.SMAPFolder))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pf.Dispose()
    End Sub

    <Fact>
    Public Sub LoadsAndSavesTheSettings()
        Assert.Equal(Settings.DBName, pf.DBName)
        Assert.Equal(inst.Root & "\std", pf.StandardFolder)
        Assert.Equal(inst.Root & "\work", pf.WorkingFolder)
        ' The parent-parts subfolder is a fixed path below the standard folder.
        Assert.Equal(inst.Root & "\std\3D-Standard_Parts_V17.00\Parent_Parts", pf.ParentPartsSubfolder)

        pf.Prefix = "_"
        pf.UseIdenticalParts = True
        ' SaveSettings returns 0 and creates the parent-parts and previews subfolders.
        Assert.Equal(0, pf.SaveSettings())
        Assert.True(IO.Directory.Exists(pf.ParentPartsSubfolder))
        Assert.True(IO.Directory.Exists(pf.PreviewsSubfolder))

        ' A second instance reads the saved values back, so they were written to the SMAP folder.
        Dim again As New PFCOM
        Assert.Equal(0, again.LoadSettings(inst.SMAPFolder))
        Assert.Equal("_", again.Prefix)
        Assert.True(again.UseIdenticalParts)
    End Sub

    <Fact>
    Public Sub SaveSettingsReportsAGenFolderThatCanNotBeMade()
        IO.File.WriteAllText(inst.Root & "\file", "")
        pf.GenFolder = inst.Root & "\file\gen"
        ' A file named "file" blocks the folder file\gen, and SaveSettings then returns 8 * 1024 *
        ' 1024, which is 8388608, instead of 0.
        Assert.Equal(8 * 1024 * 1024, pf.SaveSettings())
    End Sub

    <Fact>
    Public Sub QueriesDocumentsOfTheDatabase()
        ' Fixed positions of the array are checked: ID at 0, GUID at 1, part name at 4, branch at
        ' 7, specification at 9.
        Dim info As String() = pf.GetDocByID(inst.M12)
        Assert.Equal(CStr(inst.M12), info(0))
        Assert.Equal(inst.Family(inst.M12).GUIDVer.GUID, info(1))
        Assert.Equal("Hexagon nut M12", info(4))
        Assert.Equal("Fasteners\Nuts", info(7))
        Assert.Equal("ISO 4032", info(9))
        ' An unknown ID gives an empty array, not Nothing.
        Assert.Empty(pf.GetDocByID(99999))

        Dim rows As String(,) = pf.GetDocByGUID({info(1)}, Nothing, PFCOM.DocSortBy.PartName)
        Assert.Equal(1, rows.GetLength(0))
        ' Each row is one document; column 1 holds the part name.
        Assert.Equal("Hexagon nut M12", rows(0, 1))

        Dim props As String(,) = pf.GetDocPropsByID(inst.M12)
        Dim values As New List(Of String)
        ' The first index picks the attribute and the second the property, so the loop runs over
        ' the second dimension.
        For i As Integer = 0 To props.GetUpperBound(1)
            values.Add(props(PFCOM.PropAttrIndex.Name, i) & "=" & props(PFCOM.PropAttrIndex.StrValue, i))
        Next
        Assert.Contains("Size=M12", values)
    End Sub

    <Fact>
    Public Sub GeneratesAVariantAndFindsItsOrigin()
        Dim path As String = pf.GeneratePart(inst.M10, False)
        Assert.True(IO.File.Exists(path), path)
        Assert.Equal(path, pf.GeneratePart(inst.M10, False)) 'generated once; the file is handed again

        ' A generated variant, its multi-part mother and a plain part give three different
        ' results.
        Assert.Equal(PFCOM.SP_RESULT.GENERATED_PART, pf.IsStandardPart(path))
        Assert.Equal(PFCOM.SP_RESULT.MULTI_PART, pf.IsStandardPart(inst.Mother))
        Dim plain As String = inst.Root & "\plain.par"
        Parts.NewPartFile(plain)
        Assert.Equal(PFCOM.SP_RESULT.NOT_STANDARD, pf.IsStandardPart(plain))

        ' The origin array follows GetDocByID's layout: ID at 0, part name at 4.
        Dim origin As String() = pf.FindOriginDoc(path)
        Assert.Equal(CStr(inst.M10), origin(0))
        Assert.Equal("Hexagon nut M10", origin(4))
        Assert.Empty(pf.FindOriginDoc(plain))
    End Sub

    <Fact>
    Public Sub AssignsGuids()
        Dim en As Integer() = {CInt(Language.English)}
        ' an empty GUID gets a new one (reported with False), a given one is kept
        Dim guidChar As String = Streams.Guids.EMPTY_GUID
        ' The GUID is passed by reference and filled in place when it is empty.
        pf.AssignCharGUID({"Thread"}, en, PROP_CLASS.SMAP, UNIT_CLASS.TEXT, guidChar)
        Assert.False(Streams.Guids.IsEmptyGuid(guidChar))
        Dim kept As String = guidChar
        Assert.True(pf.AssignCharGUID({"Thread"}, en, PROP_CLASS.SMAP, UNIT_CLASS.TEXT, kept))
        Assert.Equal(guidChar, kept)

        Dim guidCat As String = Streams.Guids.EMPTY_GUID
        pf.AssignCatGUID({"Fasteners\Screws"}, en, {guidChar}, 100, guidCat)
        Assert.False(Streams.Guids.IsEmptyGuid(guidCat))
        Dim guidPart As String = Streams.Guids.EMPTY_GUID
        pf.AssignPartGUID(guidCat, 100, guidPart)
        Assert.False(Streams.Guids.IsEmptyGuid(guidPart))
        ' The part GUID is assigned for the new category and differs from that category's GUID.
        Assert.NotEqual(guidCat, guidPart)
        Dim guidProp As String = Streams.Guids.EMPTY_GUID
        pf.AssignPropGUID("Finish", PROP_CLASS.CUSTOM, guidProp)
        Assert.False(Streams.Guids.IsEmptyGuid(guidProp))
    End Sub

    <Fact>
    Public Sub SelectsFromTheDatabaseOnlyWithASelect()
        ' Only a plain SELECT on DBconfig returns rows.
        Dim res As Object(,) = pf.SelectFromAppDB("SELECT version FROM DBconfig")
        Assert.Equal(1, res.GetLength(0))
        Assert.True(CInt(res(0, 0)) > 0)
        Assert.Null(pf.SelectFromAppDB("DELETE FROM DBconfig"))
        ' A second statement after a line break makes the whole text refused.
        Assert.Null(pf.SelectFromAppDB("SELECT version FROM DBconfig" & vbLf & "DELETE FROM DBconfig"))
        ' A SELECT on Documents is refused, so not every table can be read.
        Assert.Null(pf.SelectFromAppDB("SELECT * FROM Documents"))
        ' The table is unchanged after the refused DELETE statements.
        Assert.Equal(1, pf.SelectFromAppDB("SELECT version FROM DBconfig").GetLength(0))
    End Sub

    <Fact>
    Public Sub SelectPartStopsAtTheLicence()
        Dim log As New MemoryLogMan
        SharedLogBase.lm = log
        Try
            ' Without a licence SelectPart returns -1 and logs a message carrying the PartFinder
            ' caption.
            Assert.Equal(-1, pf.SelectPart(inst.M12))
            Assert.Contains(PFForm.PF_CAPTION, log.ToString)
            pf.PFFilter = New String() {}
            log.Messages.Clear()
            ' With an empty filter the call returns -1 before any licence message is logged.
            Assert.Equal(-1, pf.SelectPart(inst.M12)) 'an empty filter offers nothing to select
            Assert.Equal(0, log.Count)
        Finally
            SharedLogBase.lm = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub CatalogueLicencesAreAskedPerPart()
        Assert.Equal(PFCOM.LICENSE_RESULT.LIC_OK, pf.GetLicense(inst.M10)) 'a catalogue without its own licence
        ' An unknown document ID gives LIC_INVALID_DOC instead of an exception.
        Assert.Equal(PFCOM.LICENSE_RESULT.LIC_INVALID_DOC, pf.GetLicense(99999))
    End Sub

    <Fact>
    Public Sub PartFinderDialogPicksAPart()
        Dim act As New ActionSelect
        act.DocGUIDFilter = {inst.Family(inst.M10).GUIDVer.GUID, inst.Family(inst.M12).GUIDVer.GUID}
        act.PFCore.EvalDocByFilter()
        Assert.Equal(2, act.PFCore.Documents.Count)
        ' The document is found again from the stream of its generated file, so the file leads
        ' back to M12.
        Dim found As DBDocument = PFCore.FindDocument(StdDocument.GetStdDocFromStream(pf.GeneratePart(inst.M12, False)))
        Assert.Equal(inst.M12, found.ID)
        Assert.True(act.TrySelectDocument(found))

        Using frm As New PFForm
            frm.ActionControl = act
            ' BeginInvoke delays the click until ShowDialog's message loop runs, and clicking the
            ' first button closes the dialog with OK.
            AddHandler frm.Shown, Sub() frm.BeginInvoke(New MethodInvoker(Sub() CType(act.Controls(0), Button).PerformClick()))
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
        End Using
        Assert.Equal(inst.M12, act.SelectedDocument.ID)

        act.DocGUIDFilter = {inst.Family(inst.M10).GUIDVer.GUID}
        act.PFCore.EvalDocByFilter()
        ' With M12 no longer in the filter, the same document can no longer be selected.
        Assert.False(act.TrySelectDocument(found)) 'filtered out
    End Sub

    <Fact>
    Public Sub StartsAndClosesThePartFinder()
        ' The probe subclass exposes pfApp, which is not reachable from outside PFCOM.
        Dim p As New PFCOMProbe
        p.Start()
        Assert.True(p.App.Running)
        p.Close()
        Assert.False(p.App.Running)
    End Sub

    <Fact>
    Public Sub LastErrorTellsWhyACallFailed()
        ' another SMAP folder whose settings name a server that does not answer
        Dim saved As String() = {Settings.SMAPFolder, Settings.DBServer}
        Settings.SMAPFolder = inst.Root & "\SMAP-nowhere"
        IO.Directory.CreateDirectory(Settings.SMAPFolder)
        ' A free port on the local address has no server listening, so the database cannot be
        ' reached.
        Settings.DBServer = "127.0.0.1," & SqlServerFixture.FreePort()
        Settings.SaveSettings()
        Try
            Dim cut As New PFCOM
            cut.LoadSettings(Settings.SMAPFolder)
            ' GeneratePart returns an empty path instead of throwing, and LastError is 2 with a
            ' description set.
            Assert.Equal("", cut.GeneratePart(inst.M10, False))
            Assert.Equal(2, cut.LastError)
            Assert.False(String.IsNullOrEmpty(cut.LastErrorDescription))
        Finally
            ' Only the two Settings values are restored; the settings saved in the SMAP-nowhere
            ' folder stay there.
            Settings.SMAPFolder = saved(0)
            Settings.DBServer = saved(1)
        End Try
    End Sub

    ''' <summary>Shows the PartFinder application PFCOM reached.</summary>
    Private Class PFCOMProbe
        Inherits PFCOM
        Public ReadOnly Property App As PartFinderAppLib.PartFinderApp
            Get
                ' Returns the application instance PFCOM holds, so the test can check whether it
                ' is running.
                Return pfApp
            End Get
        End Property
    End Class
End Class
