Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Document

' Settings, the CAD client and the property caches are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The editor's report and AddSinglePart on part files of the CAD stand-in, with the database on the SQL Server stand-in.</summary>
Public Class EditReportTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary root for the standard, gen and working folders, so
    ''' no test sees another's files, and Dispose removes the whole tree.
    ''' </summary>
    Private ReadOnly root As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-pe-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly part As String
    ''' <summary>
    ''' Only the files this instance copied into the program folder are recorded here, so Dispose
    ''' deletes those and leaves files that were already there.
    ''' </summary>
    Private ReadOnly deployed As New List(Of String)

    Public Sub New(ByVal server As SqlServerFixture)
        ' The first 8 hex digits of a new GUID give every test instance its own database name,
        ' which ConnectDB below then uses.
        Settings.DBName = "PE" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, Nothing, Settings.eTargetPlatform.Classic, False)
        DBCache.UseDB = True
        ' The gen and working folders are only named here; a test that needs the gen folder
        ' creates it itself.
        Settings.StandardFolder = IO.Path.Combine(root, "std")
        Settings.GenFolder = IO.Path.Combine(root, "gen")
        Settings.WorkingFolder = IO.Path.Combine(root, "work")
        IO.Directory.CreateDirectory(Settings.StandardFolder)
        part = IO.Path.Combine(Settings.StandardFolder, "bolt.par")
        ' The part file each test reads and writes starts as an empty part document, saved before
        ' any EditReport opens it.
        NewPartFile(part)
        ' files an installation puts next to the program (here the test host)
        For Each f As String In {"PipingTemplate.xml", "merklng.xml"}
            Dim target As String = IO.Path.Combine(Application.StartupPath, f)
            ' A file already present is neither overwritten nor added to deployed, so a copy
            ' another run relies on survives Dispose.
            If Not IO.File.Exists(target) Then
                IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), target)
                deployed.Add(target)
            End If
        Next
        PartEditorApp.logTrace = New LogTrace(New EmptyLogMan)
        SharedLogBase.lm = New MemoryLogMan 'no message boxes outside the dialog test
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As String In deployed
            IO.File.Delete(f)
        Next
        ' An IOException, for example from a file still held open, is swallowed, and whatever
        ' could not be deleted stays under the temp folder.
        Try
            IO.Directory.Delete(root, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    Private Shared Sub NewPartFile(ByVal path As String)
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        ' The document is created through the CAD client's ProgID, saved at path and closed with
        ' False, so nothing further is written to it.
        Dim doc As Object = CreateObject(Cad.CADClient.PROG_ID).Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(path)
        doc.Close(False)
    End Sub

    ''' <summary>
    ''' Each call builds a fresh EditReport on the file with millimetres as default length unit and
    ''' full edit mode; tests call it again after Write to see only what was stored in the file.
    ''' </summary>
    Private Shared Function Report(ByVal path As String) As EditReport
        Dim rep As New EditReport(New MemoryLogMan)
        rep.defLengthUnit = UNIT.MM_UNIT
        rep.Read(path)
        rep.SetMode(EDIT_MODE.EDIT_ALL, PART_TYPE.ANY)
        Return rep
    End Function

    ''' <summary>A new stream in English, as choosing a category makes it.</summary>
    Private Shared Sub NewStream(ByVal rep As EditReport)
        rep.CreateStream()
        rep.ss.SetLangID(Language.English)
        ' The collection is replaced, so characteristics from an earlier stream are not kept;
        ' items are added with their iProp as string key.
        rep.colCharItems = New Collection
    End Sub

    Private Shared Function FileProp(ByVal rep As EditReport, ByVal name As String) As EditDataSet.FilePropsRow
        ' The DataTable filter matches rows by name; SingleOrDefault gives Nothing when no row has
        ' that name and throws when two have it.
        Return rep.data.FileProps.Select("strName='" & name & "'").Cast(Of EditDataSet.FilePropsRow).SingleOrDefault
    End Function

    ''' <summary>
    ''' Closes the editor's dialog with OK once it shows, as the user does; any other window that
    ''' opens after that (a message) is closed and its text kept in messages, and a dialog that
    ''' still stays open is cancelled.
    ''' </summary>
    Private Shared Sub OkOnShow(ByVal app As PartEditorApp, ByVal messages As List(Of String))
        ' A Windows Forms timer ticks on the UI thread, so it keeps running while the modal
        ' dialog's message loop runs; each tick is 200 ms apart.
        Dim t As New Timer With {.Interval = 200}
        ' ticks stays 0 until the dialog is first seen visible, then counts ticks from there.
        Dim ticks As Integer = 0
        AddHandler t.Tick, Sub()
                               If app.Form Is Nothing Then t.Stop() : Return 'the editor is disposed
                               If ticks = 0 AndAlso Not app.Form.Visible Then Return
                               ticks += 1
                               If ticks = 1 Then
                                   ' On the first tick after the dialog shows, setting
                                   ' DialogResult closes the modal dialog with OK.
                                   app.Form.DialogResult = DialogResult.OK
                               ElseIf Not app.Form.Visible Then
                                   t.Stop()
                               Else
                                   ' ToArray takes a copy first, since closing a form changes
                                   ' OpenForms during the loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If f IsNot app.Form AndAlso f.Visible Then
                                           messages.Add(f.Text)
                                           f.Close()
                                       End If
                                   Next
                                   ' Ticks 2 to 10 only close other windows; on tick 11, about 2 s
                                   ' after OK was set (10 × 200 ms), a dialog still open is
                                   ' cancelled.
                                   If ticks > 10 Then app.Form.DialogResult = DialogResult.Cancel
                               End If
                           End Sub
        t.Start()
    End Sub

    ''' <summary>A category, a part name and one characteristic (l = 40 mm), as the user gives them.</summary>
    Private Shared Sub MakeSmapPart(ByVal rep As EditReport)
        NewStream(rep)
        With rep.ss
            .LH(Language.English).strCatPath = "Fasteners\Bolts"
            .LH(Language.English).strCatSpec = "ISO 4017"
            .LD(Language.English).strPartName = "Hexagon bolt M8x40"
        End With
        ' The item belongs to the stream's part index and is named in English, the language
        ' NewStream set.
        Dim l As PropItem = rep.ipm.NewItem(rep.ss.iPart, Language.English)
        l.strName = "l"
        l.nUnitClass = UNIT_CLASS.LENGTH
        l.nUnit = UNIT.MM_UNIT
        ' The value is given as text in millimetres; reading the file back yields "40" as the
        ' characteristic's variable value.
        l.setDisplayValue("40")
        ' A VB Collection throws on a duplicate key, so each item needs its own iProp.
        rep.colCharItems.Add(l, l.iProp.ToString)
        rep.LoadCharItem(l)
        rep.SaveChars() 'as the header does on OK
    End Sub

    <Fact>
    Public Sub AddSinglePartTakesAFreeNameInCustomParts()
        Dim rep As EditReport = Report(part)
        MakeSmapPart(rep)
        rep.Write(part)
        Dim dir As String = IO.Path.Combine(Settings.GenFolder, "Custom_parts")
        IO.Directory.CreateDirectory(dir)
        ' A placeholder file with known text takes bolt.par in Custom_parts, so AddSinglePart has
        ' to choose another name and must not overwrite it.
        IO.File.WriteAllText(IO.Path.Combine(dir, "bolt.par"), "taken")

        Dim path As String = part
        Dim messages As New List(Of String)
        Using app As New PartEditorApp
            ' The timer is started before AddSinglePart, because that call shows the dialog
            ' modally and does not return until it closes.
            OkOnShow(app, messages)
            Assert.True(app.AddSinglePart(path))
        End Using
        Assert.Empty(messages)
        ' AddSinglePart hands the new file's path back through its argument: bolt.par is taken, so
        ' the free name is bolt_1.par.
        Assert.Equal(FileServer.BuildPath(FileServer.BuildPath(Settings.GenFolder, "Custom_parts"), "bolt_1.par"), path)
        Assert.True(IO.File.Exists(path))
        ' The source part in the standard folder is still there after the copy.
        Assert.True(IO.File.Exists(part))
        Assert.Equal("taken", IO.File.ReadAllText(IO.Path.Combine(dir, "bolt.par")))
    End Sub

    <Fact>
    Public Sub WritesAndReadsBackFilePropertiesAndTheSmapStream()
        Dim rep As EditReport = Report(part)
        ' A new part file has no SMAP stream, so ss stays Nothing until a stream is created.
        Assert.Null(rep.ss)
        FileProp(rep, PropMan.StdName(FILE_ID.strTitle)).strValue = "Hexagon bolt M8"
        rep.PartType = "11.1.2.3"
        MakeSmapPart(rep)
        rep.ss.SD.nPriority = 3
        ' Writing a category into a file that had none gives NEW_CAT.
        Assert.Equal(EDIT_RESULT.NEW_CAT, rep.Write(part))

        Dim back As EditReport = Report(part)
        Assert.Equal("Hexagon bolt M8", FileProp(back, PropMan.StdName(FILE_ID.strTitle)).strValue)
        Assert.Equal("11.1.2.3", back.PartType)
        Assert.Equal("Fasteners\Bolts", back.ss.LH(Language.English).strCatPath)
        Assert.Equal("Hexagon bolt M8x40", back.ss.LD(Language.English).strPartName)
        Assert.Equal(3, back.ss.SD.nPriority)
        ' Single also checks that exactly one characteristic was stored.
        Dim c As EditDataSet.CharsRow = back.data.Chars.Single
        Assert.Equal("l", c.strName)
        Assert.Equal("40", c.strValueVariable)
        Assert.Equal(UnitMan.UnitToString(UNIT_CLASS.LENGTH, UNIT.MM_UNIT), c.strUnit)
    End Sub

    <Fact>
    Public Sub DatabaseCharacteristicComesWithItsName()
        Dim rep As EditReport = Report(part)
        NewStream(rep)
        Dim l As New SMAPPropDef With {.Name = "l", .SmapType = PROP_CLASS.SMAPVAR, .UnitClass = UNIT_CLASS.LENGTH, .Variable = "#", .CustomUnit = "#", .Label = "", .GUIDProp = Guid.NewGuid.ToString("B").ToUpper}
        rep.AddChar(l) 'as LoadCharsFromDB does for each characteristic of a database category
        ' The name is expected in the database language at item index 0, the first and only
        ' characteristic added.
        Assert.Equal("l", rep.ipm.strName(Core.DbLanguage, 0))
    End Sub

    <Fact>
    Public Sub NewPartUnderAnInstallationsLanguagesPassesTheCheck()
        ' SMAPINIFile.sac as an installation saves it, with the languages of a new installation
        IO.File.WriteAllLines(IO.Path.Combine(root, Settings.INI_FILE_NAME), {"[SMAP]", "DBServer=" & Settings.DBServer, "DBServerUser=sa", "DBServerPwd=smap", "DBName=" & Settings.DBName})
        ' Settings are reloaded from the INI file just written under root, with the same server
        ' and database name.
        Settings.LoadSettings(New Licensing.LicenseClient With {.SMAPFolder = root})
        Dim rep As EditReport = Report(part)
        NewStream(rep)
        ' Every language the loaded settings list gets the category path before Check runs.
        For Each lang As Language In Settings.SupportedLanguages 'as choosing a category does (frmCategory)
            rep.ss.LH(lang).strCatPath = "Fasteners\Bolts"
        Next
        rep.ss.LD(Language.English).strPartName = "Hexagon bolt M8x40"
        Assert.True(rep.ss.Check())
    End Sub

    <Fact>
    Public Sub FileModesWriteOnlyTheFileProperties()
        Dim rep As EditReport = Report(part)
        FileProp(rep, PropMan.StdName(FILE_ID.strTitle)).strValue = "Washer"
        NewStream(rep)
        rep.ss.LD(Language.English).strPartName = "Washer 8"
        ' The mode is switched after the stream was edited, so Write stores the title alone and
        ' reports VAL_CHANGE; reading the file back finds no stream.
        rep.SetMode(EDIT_MODE.EDIT_FILEPROPS, PART_TYPE.ANY)
        Assert.Equal(EDIT_RESULT.VAL_CHANGE, rep.Write(part))
        Dim back As EditReport = Report(part)
        Assert.Equal("Washer", FileProp(back, PropMan.StdName(FILE_ID.strTitle)).strValue)
        Assert.Null(back.ss)

        ' In READ_ONLY mode Write gives NO_CHANGE and leaves the file alone, even though a row was
        ' changed in memory.
        back.SetMode(EDIT_MODE.READ_ONLY, PART_TYPE.ANY)
        FileProp(back, PropMan.StdName(FILE_ID.strTitle)).strValue = "Nut"
        Assert.Equal(EDIT_RESULT.NO_CHANGE, back.Write(part))
        Assert.Equal("Washer", FileProp(Report(part), PropMan.StdName(FILE_ID.strTitle)).strValue)
    End Sub

    <Fact>
    Public Sub NewCustomRowsNeverTakeAnIdInUse()
        Dim pm As New PropMan
        pm.Custom("Finish") = "zinc"
        ' A custom property is already in the file, so the loaded rows hold a custom id that new
        ' rows must not reuse.
        pm.WriteFile(part, True)
        Dim rep As EditReport = Report(part)
        Dim grid As New fxgEditFileProps With {.Report = rep}
        grid.LoadData()
        Dim n As Integer = rep.data.FileProps.Count
        ' Two AddCustom calls, with a PartType change between them, must give three new rows, each
        ' with an id distinct from all rows loaded before.
        grid.AddCustom()
        rep.PartType = "12.1.1.1"
        grid.AddCustom()
        Assert.Equal(n + 3, rep.data.FileProps.Count)
        Assert.Equal(n + 3, rep.data.FileProps.Select(Function(r) r._idProp).Distinct.Count)
    End Sub

    <Fact>
    Public Sub BCItemsRoundTrip()
        Dim rep As EditReport = Report(part)
        ' bc is set before LoadBC, which fills colBCItems with the class's attributes, keyed by
        ' the attribute number as a string.
        rep.bc = New BCStream
        rep.LoadBC(BCStream.BC_CLASS.NUT)
        Dim t As BCStream.BCItem = CType(rep.colBCItems(CStr(BCStream.BC_ATTR.N_T)), BCStream.BCItem)
        t.setDisplayValue("6.5")
        Assert.Equal(EDIT_RESULT.NEW_CAT, rep.Write(part))

        Dim back As EditReport = Report(part)
        Assert.NotNull(back.bc)
        Assert.Equal(BCStream.BC_CLASS.NUT, back.bc.bcClass)
        Dim row As EditDataSet.BCRow = back.data.BC.FindBy_idProp(t.iProp)
        Assert.Equal(t.strDisplayValue, row.strValue)
        ' One BC row is read back for each attribute of the NUT class.
        Assert.Equal(BCStream.ClassAttrs(BCStream.BC_CLASS.NUT).Length, back.data.BC.Count)
    End Sub

    <Fact>
    Public Sub BCPanelShowsTheStoredCodeOfABolt()
        Dim rep As EditReport = Report(part)
        rep.bc = New BCStream
        rep.LoadBC(BCStream.BC_CLASS.BOLT)
        CType(rep.colBCItems(CStr(BCStream.BC_ATTR.B_HWF)), BCStream.BCItem).setDisplayValue("13")
        rep.PartType = "11.2.1.2"
        rep.Write(part)
        rep = Report(part)
        Using ctl As New ctrEditBC With {.Report = rep}
            ' LoadData is called through I_EditControl, the way the report hands its part to a
            ' panel.
            CType(ctl, I_EditControl).LoadData() 'as the report hands a panel its part
            ctl.SetMode(EDIT_MODE.EDIT_ALL, PART_TYPE.ANY)
            ' Controls.Find searches nested controls as well; the three combo texts must equal the
            ' node texts of the three codes in order, and (0) throws if a combo is missing.
            Assert.Equal({"A.2", "B.1", "C.2"}.Select(Function(c) StdCodeHelper.GetNodeText(c, False)),
                         {"cmbPT1", "cmbPT2", "cmbPT3"}.Select(Function(n) ctl.Controls.Find(n, True)(0).Text))
        End Using
        ' Loading the panel leaves the stored part type unchanged.
        Assert.Equal("11.2.1.2", rep.PartType)
    End Sub

    <Fact>
    Public Sub PipingItemsRoundTrip()
        Dim rep As EditReport = Report(part)
        ' With 2 as argument, the piping stream gets 4 coordinate systems, as the assertion below
        ' requires.
        rep.CreatePiping(2, UNIT.MM_UNIT)
        Assert.Equal(4, rep.pip.nCSCount)
        ' Single throws unless exactly one piping item is named CD.
        Dim cd As PipingStream.PipingItem = rep.colPipingItems.Cast(Of PipingStream.PipingItem).Single(Function(p) p.strName = "CD")
        cd.setDisplayValue("25")
        Assert.Equal(EDIT_RESULT.NEW_CAT, rep.Write(part))

        Dim back As EditReport = Report(part)
        Assert.NotNull(back.pip)
        Assert.Equal(4, back.pip.nCSCount)
        Assert.Equal("OUTPUT_POINT_2", back.pip.pps.CS.FindByiCS(3).strName)
        Assert.Equal(2.0, back.pip.pps.Var.FindByiVariCSstrAttr(0, 3, "IO").numVal)
        Dim row As EditDataSet.PipingRow = back.data.Piping.FindBy_idProp(cd.iProp)
        Assert.Equal(cd.strDisplayValue, row.strValue)
        Assert.Equal(UnitMan.UnitToString(UNIT_CLASS.LENGTH, UNIT.MM_UNIT), row.strUnit)
    End Sub
End Class
