' Lets the user choose, per category of installable documents, whether documents are updated,
' added, removed or left alone, and then applies those choices to the target database. Initialize
' loads the installer data into oDB and mirrors its backslash-separated category keys as a tree
' under one root node. Tree and menu commands set an installation type on categories.
' SetDocumentsAction4WholeCategory turns that type into Add and Remove flags on each document, and
' NodeImage rolls the result back up into tree icons. The grid shows the selected category's
' documents; single edits flow back through CheckChangesInCategoryDocuments. On install,
' FillAllDocuments sorts flagged documents into oDB's add and remove collections, and
' DocsExecution registers and deletes them once per delivery database path.
Imports System.Data.SqlClient
Imports SMAP6.Utilities.SMARTINSTALLER
Imports SMAP6.Base
Imports SMAP6.Base.I18N
Public Class frmMain
    Implements SMAP6.Base.Controls.C1Command.ICommandable
    ''' <summary>
    ''' Target database connection values. The caller must set these, and DeliveryDBPaths, before
    ''' the form loads, because Initialize passes them straight into the SmartInstallerDB
    ''' constructor. FillAllDocuments also compares DBName with Settings.DBName to decide whether
    ''' installed documents are pulled in again.
    ''' </summary>
    Public DBName As String
    Public DBServer As String
    Public DBUser As String
    Public DBPwd As String

    Public OldDBPath As String
    ''' <summary>
    ''' One entry per delivery database. DocsExecution repeats registration and removal once for
    ''' each path, and resolves bare group file names against that path's parent folder.
    ''' </summary>
    Public DeliveryDBPaths As List(Of String)
    Public Enum eDBType
        Access
        MSSQL
    End Enum
    ''' <summary>
    ''' Installer data shared by every handler: categories keyed by backslash-separated paths, their
    ''' lazily loaded documents, and the add and remove collections built at install time. It is
    ''' created in Initialize and disposed with the form.
    ''' </summary>
    Dim oDB As SmartInstallerDB
    ''' <summary>
    ''' Tooltip texts indexed by tree image index 0 to 8, read by tvwCats_MouseMove. Slot 2 is never
    ''' filled, and NodeImage never assigns image 2.
    ''' </summary>
    Dim ToolTips(8) As String
    ''' <summary>
    ''' Logging switch and log file path from the constructor. They are handed only to the install
    ''' progress window in DocsExecution.
    ''' </summary>
    Dim bLog As Boolean
    Dim logFile As String
    ''' <summary>
    ''' Localized text of the tree's root node. Category keys are recovered from a node's FullPath
    ''' by cutting this text plus one separator off the front, so it must equal the root node text
    ''' exactly.
    ''' </summary>
    Dim strAllStandards As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("DBA.SI.AllStandards", "#<DBA.SI.AllStandards>")
    ''' <summary>
    ''' Holds the full instruction text once frmMain_Load has captured it. While Initialize runs it
    ''' is still empty, and Initialize reads it as a resource fallback.
    ''' </summary>
    Private strInstructionsOrigText As String = ""
    Public Sub New(ByVal bLog As Boolean, ByVal logFile As String)
        InitializeComponent()
        Me.bLog = bLog
        Me.logFile = logFile
        ' Stored form settings under the SmartInstaller key are restored here, and
        ' frmMain_Disposed writes them back under the same key.
        FormSet.GetSet(Me, "SmartInstaller")
        btnHelp.Text = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("btnHelp", "#<btnHelp>")
    End Sub
    ''' <summary>
    ''' oDB is released before the form and application settings are saved. It is set to Nothing so
    ''' no later handler can reach the disposed object.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If oDB IsNot Nothing Then oDB.Dispose()
        oDB = Nothing
        FormSet.SaveSet(Me, "SmartInstaller")
        Settings.SaveSettings()
    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Initialize()
        ' Captured after Initialize, so it holds the assembled instruction list and not the
        ' designer text.
        strInstructionsOrigText = Me.lblDescription.Text
    End Sub
    ''' <summary>
    ''' Shows the documents of the selected node's category. Only a node whose stripped path equals
    ''' a category key fills the grid. A folder node that is not itself a category, or the root,
    ''' leaves only the header row.
    ''' </summary>
    Private Sub tvwCats_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwCats.AfterSelect
        Dim oCat As SmartInstallerDB.Category
        grbParts.Text = ""
        If tvwCats.SelectedNode IsNot Nothing Then
            Dim sCat As String = ""
            ' Worked example: with a 5-character root text and FullPath = root & "\DIN\Bolts" (15
            ' characters), Right takes 15 - 5 - 1 = 9 characters and gives "DIN\Bolts". For the
            ' root node itself the length is -1, so Strings.Right throws and the empty Catch
            ' leaves sCat as "".
            Try
                'Mazanie zaciatku pre All Standards vratane jej podkategorii 
                sCat = Strings.Right(tvwCats.SelectedNode.FullPath, tvwCats.SelectedNode.FullPath.Length - strAllStandards.Length - 1)
            Catch ex As Exception

            End Try

            ' Resetting the count to the fixed header row makes sure rows of the previously shown
            ' category never remain.
            flxDocs.Rows.Count = 1
            For Each oEntry As DictionaryEntry In oDB.Categories
                If CStr(oEntry.Key) = sCat Then
                    oCat = CType(oEntry.Value, SmartInstallerDB.Category)
                    If oCat IsNot Nothing Then
                        grbParts.Text = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaAvailableSize", "#<dbaAvailableSize>") & " - " & sCat
                        ' Documents load on first view. Changed=False keeps flags computed
                        ' earlier, including manual grid edits, unless that load happened just
                        ' now.
                        FillDocs(oCat, True, True, False)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        Me.Instalation()
    End Sub

    ''' <summary>
    ''' Runs once, from frmMain_Load, and the order matters. oDB must exist before Cat2Tree builds
    ''' the tree. Cat2Tree must set the category types before NodeImage reads them. The context menu
    ''' items must be labelled before the simulated root click adjusts their visibility.
    ''' </summary>
    Private Sub Initialize()
        ' On scaled displays the left panel may not shrink below the right edge of lblAll plus an
        ' 8-pixel margin, scaled by the same ratio.
        If Core.GetScreenRatioX > 1 Then
            SplitContainer.Panel1MinSize = (lblAll.Left + lblAll.Width + 8) * Core.GetScreenRatioX
        End If

        Dim sInitializing As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siInitializing", "#<siInitializing>")
        Dim sLoadDDB As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siLoadDDB", "#<siLoadDDB>")
        Dim sTreeBuild As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siTreeBuild", "#<siTreeBuild>")
        Dim sUpdate As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siUpdate", "#<siUpdate>")
        Dim sFinishing As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siFinishing", "#<siFinishing>")

        ' The instruction label is built from two localized sentences followed by one bullet line
        ' per toolbar command.
        lblDescription.Text = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("SI.lblDescription1", "#<SI.lblDescription1>") + " " + AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("SI.lblDescription2", "#<SI.lblDescription2>") + vbNewLine

        Try
            Dim oItem As C1.Win.C1Command.C1CommandLink
            Dim sItemVal As String
            ' Pairs the first five toolbar command links with the resources siToolMessage1 to
            ' siToolMessage5. Any exception, for example fewer than five links, ends the list at
            ' the failing line and keeps the lines already added.
            For iItem As Integer = 1 To 5
                sItemVal = "siToolMessage" & iItem.ToString
                oItem = C1ToolBar1.CommandLinks(iItem - 1)
                With lblDescription
                    .Text &= "  " & Chr(149) & " " & oItem.Text & " - " & AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance(sItemVal, strInstructionsOrigText) & vbNewLine
                End With
            Next

        Catch ex As Exception

        End Try

        ' Remove and Update display as Yes/No. The hidden GUID column is still the only link
        ' between a grid row and its document; the edit handlers and SelectDoc depend on it.
        flxDocs.Cols("Remove").Format = "Yes;No"
        flxDocs.Cols("Update").Format = "Yes;No"
        flxDocs.Cols("GUID").Visible = False

        Cursor = Cursors.WaitCursor
        ' Opens a four-step progress window. DoEvents lets it paint before the blocking data load
        ' starts.
        Dim oProgress As New SMAP6.Utilities.frmProgress(sInitializing, False, "")
        oProgress.NumericProgress(sInitializing, 4, False)
        oProgress.Show()
        System.Windows.Forms.Application.DoEvents()

        oProgress.ShowProgress(sLoadDDB, 1) 'Initializing...  Step:1/4 Loading Smart Installer data
        'Licensing check
        Dim license As New Base.Licensing.LicenseClient
        ' The licence for the document update product is requested before any installer data is
        ' read.
        license.GetLicense(New Base.Licensing.LIC_PRODUCTS() {Base.Licensing.LIC_PRODUCTS.SMAP_Update_Doc}, True)

        ' SmartInstallerDB is built from the delivery paths and the target connection fields.
        ' Categories can be enumerated right away, while each category's Documents stays Nothing
        ' until LoadDocs fills it.
        oDB = New SmartInstallerDB(DeliveryDBPaths, DBServer, DBName, DBUser, DBPwd)
        oProgress.ShowProgress(sTreeBuild, 2) 'Initializing...  Step:2/4 Tree view building
        'Nastavenie udajov pre Categories TreeView
        For Each oEntry As DictionaryEntry In oDB.Categories
            CType(oEntry.Value, SmartInstallerDB.Category).InstallationType = SmartInstallerDB.CatToInstal.Update
        Next
        Cat2Tree()
        oProgress.ShowProgress(sUpdate, 3) 'Initializing...  Step:3/4 Updating data
        ' Computes icons for the whole tree recursively from the root, using the InstallationType
        ' values that Cat2Tree has just set.
        NodeImage(tvwCats.Nodes(0))
        lblVer.Text = oDB.DeliveredVersion.ToString

        ' Every delivery database path is appended to the window caption.
        For i As Integer = 0 To oDB.DBPath.Count - 1
            Me.Text = Me.Text & " " & oDB.DBPath(i)
        Next


        ' The context menu mirrors the toolbar commands: the same texts, images from imgActions,
        ' and no tooltips.
        CntxtMenuStrip.ImageList = imgActions
        UpdateToolStripMenuItem.ImageIndex = 0
        RemoveToolStripMenuItem.ImageIndex = 2
        UpdateAndAddToolStripMenuItem.ImageIndex = 1
        DontChangeGeneratedToolStripMenuItem.ImageIndex = 3
        DontChangeToolStripMenuItem.ImageIndex = 4
        UpdateToolStripMenuItem.Text = cmdUpdate.Text
        UpdateAndAddToolStripMenuItem.Text = cmdAddUpdate.Text
        RemoveToolStripMenuItem.Text = cmdRemove.Text
        DontChangeToolStripMenuItem.Text = cmdDontChange.Text
        DontChangeGeneratedToolStripMenuItem.Text = cmdDontChangeGenerated.Text

        UpdateToolStripMenuItem.ToolTipText = ""
        UpdateAndAddToolStripMenuItem.ToolTipText = ""
        RemoveToolStripMenuItem.ToolTipText = ""
        DontChangeToolStripMenuItem.ToolTipText = ""
        DontChangeGeneratedToolStripMenuItem.ToolTipText = ""

        oProgress.ShowProgress(sFinishing, 4)  'Initializing...  Step:4/4 Finishing
        SetCounts()
        ' A synthetic left click on the root runs tvwCats_NodeMouseClick with an empty category
        ' path. This selects the root and enables the commands that are valid for any category.
        Dim e As New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwCats.Nodes(0), Windows.Forms.MouseButtons.Left, 1, 0, 0)
        tvwCats_NodeMouseClick(Me, e)

        oProgress.Dispose()

        ' Grid column widths are multiplied by the screen ratio once the data is loaded.
        For iCol As Integer = 0 To flxDocs.Cols.Count - 1
            flxDocs.Cols(iCol).Width = flxDocs.Cols(iCol).Width * Core.GetScreenRatioX
        Next

        ' For Japanese UI text, grid rows are fixed at 1.2 times the header row height, and tree
        ' items are made 1.2 times taller.
        If AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance.Language = AlleVia.Common.Language.jp Then
            flxDocs.Rows.MaxSize = flxDocs.Rows(0).HeightDisplay * 1.2
            flxDocs.Rows.MinSize = flxDocs.Rows(0).HeightDisplay * 1.2
            tvwCats.ItemHeight = 1.2 * tvwCats.ItemHeight
        End If

        SetToolTips()
        'odstrani CAD alebo DocumentId objekty
        GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
        ' The wait lets pending finalizers run, and the second forced collection then reclaims the
        ' objects those finalizers released.
        GC.WaitForPendingFinalizers()
        GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub SetToolTips()
        ToolTips(0) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip0", "#<dbaSIToolTip0>")
        ToolTips(1) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip1", "#<dbaSIToolTip1>")
        ToolTips(3) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip3", "#<dbaSIToolTip3>")
        ToolTips(4) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip4", "#<dbaSIToolTip4>")
        ToolTips(5) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip5", "#<dbaSIToolTip5>")
        ToolTips(6) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip6", "#<dbaSIToolTip6>")
        ToolTips(7) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip7", "#<dbaSIToolTip7>")
        ToolTips(8) = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("dbaSIToolTip8", "#<dbaSIToolTip8>")
    End Sub
    Private Sub SetCounts()

        ' Both totals come from oDB and are set only during Initialize, so later choices do not
        ' change them.
        lblAll.Text = oDB.AllDocsCount()
        lblNew.Text = oDB.NewDocsCount()
    End Sub
    ''' <summary>
    ''' Builds the category tree under a single root node. Categories are first copied into a
    ''' SortedList, so siblings appear in key order and a parent key such as "DIN" comes before
    ''' "DIN\Bolts". Each key is split at backslashes and walked down from the root, reusing an
    ''' existing child with the same text and creating any that is missing.
    ''' </summary>
    Private Sub Cat2Tree()
        Dim node As New TreeNode
        node.Text = strAllStandards
        Me.tvwCats.Nodes.Add(node)

        Dim slTemp As New SortedList
        Dim oEntry As DictionaryEntry
        For Each oEntry In oDB.Categories
            slTemp.Add(oEntry.Key, oEntry.Value)
        Next

        For Each oEntry In slTemp
            Dim sKey As String = CStr(oEntry.Key)
            Dim oCat As SmartInstallerDB.Category = CType(oEntry.Value, SmartInstallerDB.Category)
            ' Initial type is Update only for a category that is delivered, installed and flagged
            ' ForUpdate. Every other category starts as NoChange.
            If oCat.Delivered And oCat.Installed And oCat.ForUpdate Then
                oCat.InstallationType = SmartInstallerDB.CatToInstal.Update
            Else
                oCat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
            End If
            Dim node1 As TreeNode = node
            Do While sKey.Length > 0
                Dim sPart As String = ""
                ' Example: for "DIN\Bolts", InStr returns 4, so sPart = "DIN" and sKey = "Bolts".
                ' The next pass finds no backslash and takes "Bolts" as the last part.
                Dim iPart As Integer = InStr(sKey, "\")

                If iPart > 0 Then
                    sPart = Strings.Left(sKey, iPart - 1)
                    sKey = Strings.Right(sKey, sKey.Length - iPart)
                Else
                    sPart = sKey
                    sKey = ""
                End If

                Dim node2 As TreeNode = NodeExists(node1, sPart)

                If node2 Is Nothing Then
                    node2 = New TreeNode(sPart)
                    ' Only a node created for the last part of a key gets the category tag, the
                    ' GUID returned by CatVerToString. A node that already existed keeps whatever
                    ' tag it had. SelectCatNode and FindSubNode find categories by this tag.
                    If sKey.Length = 0 Then
                        node2.Tag = CatVerToString(oCat.GUID, oDB.DeliveredVersion.ToInteger)
                    End If
                    node1.Nodes.Add(node2)
                End If
                node1 = node2
            Loop
        Next
    End Sub
    ''' <summary>
    ''' Searches only the direct children of Node, comparing node text one by one. Returns Nothing
    ''' when no child matches.
    ''' </summary>
    Private Function NodeExists(ByVal Node As TreeNode, ByVal Name As String) As TreeNode
        Dim childNode As Windows.Forms.TreeNode
        For Each childNode In Node.Nodes
            If childNode.Text = Name Then
                Return childNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Load, recompute and display are separate switches. Load fetches documents when they are not
    ''' loaded yet. Flags are recomputed from the category type when Changed is set or when
    ''' documents were just fetched. Show refills the grid. CategoryTypeChange passes Show=False for
    ''' non-selected categories, which only recomputes documents that are already loaded.
    ''' </summary>
    Private Function FillDocs(ByVal Category As SmartInstallerDB.Category, ByVal Load As Boolean, ByVal Show As Boolean, ByVal Changed As Boolean) As Boolean
        Dim bLoaded As Boolean = False
        If Load Then
            If Category.Documents Is Nothing Then
                Cursor = Cursors.WaitCursor
                Category.LoadDocs(True)
                Cursor = Cursors.Default
                bLoaded = True
            End If
        End If

        If Category.Documents IsNot Nothing Then
            If (Changed Or bLoaded) Then
                SetDocumentsAction4WholeCategory(Category)
            End If
        End If

        If Show Then
            'Zapamatame si aktualne sortovanie
            Dim colSort As C1.Win.C1FlexGrid.Column = Nothing
            If Not (flxDocs.SortColumn Is Nothing) Then
                colSort = flxDocs.SortColumn
            End If
            'Resetneme pre naplnanie
            flxDocs.Rows.Count = 1
            flxDocs.Update()

            Cursor = Cursors.WaitCursor

            flxDocs.BeginInit()

            Dim oRow As C1.Win.C1FlexGrid.Row
            Dim oDoc As SmartInstallerDB.Document
            Dim dePartDoc As DictionaryEntry
            For Each dePartDoc In Category.Documents
                oDoc = CType(dePartDoc.Value, SmartInstallerDB.Document)
                ' Invalid documents are listed only while installed. Documents that are both
                ' invalid and not installed never appear.
                If oDoc.Installed OrElse Not oDoc.Invalid Then
                    oRow = flxDocs.Rows.Add
                    ' Column 1 is Remove and column 2 is Update/Add. Both start unchecked, and
                    ' SetDocumentPicture then checks the one that matches the document's flags.
                    flxDocs.SetCellCheck(oRow.Index, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    flxDocs.SetCellCheck(oRow.Index, 2, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    oRow.Item("Partname") = oDoc.Partname
                    ' An installed version of 0 means none is installed, so the cell stays empty.
                    If oDoc.VersionInstalled > 0 Then
                        Dim FolderVersion As New AlleVia.Common.SmapVersion(oDoc.VersionInstalled)
                        oRow.Item("Version") = FolderVersion.ToString
                    End If
                    If oDoc.Installed And ((oDoc.Changes IsNot Nothing) AndAlso (oDoc.Changes.Count > 0)) Then
                        Dim strRes As String = ""
                        For Each oChng As SmartInstallerDB.Change In oDoc.Changes
                            ' Reason lists each change newer than the installed version, or every
                            ' change when none is installed. A description already contained in
                            ' the text is skipped. Example: installed version 6 with changes "A"
                            ' at 5 and "B" at 7 gives "B", and the trailing ", " is cut off below.
                            If (oDoc.VersionInstalled = 0) OrElse (oDoc.VersionInstalled < oChng.Version.ToInteger) Then
                                If InStr(strRes, oChng.Description) <= 0 Then
                                    strRes &= oChng.Description & ", "
                                End If
                            End If
                        Next
                        If strRes.Length > 0 Then
                            strRes = Strings.Left(strRes, strRes.Length - 2)
                        End If
                        oRow.Item("Reason") = strRes
                    End If
                    oRow.Item("GUID") = oDoc.GUID
                    SetDocumentPicture(oDoc, oRow)
                End If
            Next
            ' Rows are added in document order, so the sort remembered before the reset is applied
            ' again here.
            If Not (colSort Is Nothing) Then
                flxDocs.Sort(colSort.Sort, colSort.Index)
            End If
            flxDocs.EndInit()
            flxDocs.Update()
            flxDocs.Refresh()
            Cursor = Cursors.Default
        End If

    End Function
    ''' <summary>
    ''' Derives the category type back from its documents' flags after a grid edit. No document
    ''' flagged Add gives NoChange. All flagged Add and all delivered gives Update if all are
    ''' installed, otherwise Add. All flagged Add but not all delivered gives UpdateAdd. A mixed
    ''' selection leaves the type as it was. An empty list counts as all-flagged and gives Update.
    ''' </summary>
    Private Sub CheckChangesInCategoryDocuments(ByVal Category As SmartInstallerDB.Category)
        Dim bAdd As Boolean = True
        Dim bDeliver As Boolean = True
        Dim bInstall As Boolean = True
        Dim blnOnlyDontChange As Boolean = True
        Dim oDoc As SmartInstallerDB.Document
        Dim dePartDoc As DictionaryEntry

        For Each dePartDoc In Category.Documents
            oDoc = CType(dePartDoc.Value, SmartInstallerDB.Document)
            blnOnlyDontChange = blnOnlyDontChange And (Not oDoc.Add)
            bAdd = bAdd And oDoc.Add
            bDeliver = bDeliver And oDoc.Delivered
            bInstall = bInstall And oDoc.Installed
        Next
        If blnOnlyDontChange Then Category.InstallationType = SmartInstallerDB.CatToInstal.NoChange
        If bAdd And bDeliver Then
            If bInstall Then
                Category.InstallationType = SmartInstallerDB.CatToInstal.Update
            Else
                Category.InstallationType = SmartInstallerDB.CatToInstal.Add
            End If
        Else
            If bAdd Then
                Category.InstallationType = SmartInstallerDB.CatToInstal.UpdateAdd
            End If
        End If
        ' The whole tree is refreshed because a parent's icon depends on every child below it.
        NodeImage(tvwCats.Nodes(0))
    End Sub
    ''' <summary>
    ''' Returns the icon index of Node and also assigns it to the node. A leaf looks up its category
    ''' and picks an index from Delivered, Installed and InstallationType. For NoChangeForGenerated
    ''' it uses the type saved before that choice. An unlisted combination, or a leaf without a
    ''' category, falls back to 5.
    ''' </summary>
    Private Function NodeImage(ByVal Node As TreeNode) As Integer
        Dim iImgIndex As Integer = -1
        Dim sCat As String = ""
        Try
            'Mazanie zaciatku pre All Standards vratane jej podkategorii 
            sCat = Strings.Right(Node.FullPath, Node.FullPath.Length - strAllStandards.Length - 1)
        Catch ex As Exception

        End Try
        If Node.Nodes Is Nothing OrElse Node.Nodes.Count = 0 Then
            Dim oCat As SmartInstallerDB.Category = CType(oDB.Categories.Item(sCat), SmartInstallerDB.Category)
            If oCat IsNot Nothing Then
                If oCat.Delivered = True Then
                    If oCat.Installed = True Then
                        Select Case oCat.InstallationType
                            Case SmartInstallerDB.CatToInstal.NoChange
                                iImgIndex = 5
                            Case SmartInstallerDB.CatToInstal.Update
                                iImgIndex = 8
                            Case SmartInstallerDB.CatToInstal.UpdateAdd
                                iImgIndex = 7
                            Case SmartInstallerDB.CatToInstal.Remove
                                iImgIndex = 6
                            Case SmartInstallerDB.CatToInstal.NoChangeForGenerated
                                Select Case oCat.OldInstallationType
                                    Case SmartInstallerDB.CatToInstal.NoChange
                                        iImgIndex = 5
                                    Case SmartInstallerDB.CatToInstal.Update
                                        iImgIndex = 8
                                    Case SmartInstallerDB.CatToInstal.UpdateAdd
                                        iImgIndex = 7
                                    Case SmartInstallerDB.CatToInstal.Remove
                                        iImgIndex = 6
                                End Select
                        End Select
                    Else
                        Select Case oCat.InstallationType
                            Case SmartInstallerDB.CatToInstal.UpdateAdd
                                iImgIndex = 3
                            Case SmartInstallerDB.CatToInstal.NoChange
                                iImgIndex = 4
                            Case SmartInstallerDB.CatToInstal.NoChangeForGenerated
                                Select Case oCat.OldInstallationType
                                    Case SmartInstallerDB.CatToInstal.UpdateAdd
                                        iImgIndex = 3
                                    Case SmartInstallerDB.CatToInstal.NoChange
                                        iImgIndex = 4
                                End Select
                        End Select
                    End If
                Else
                    Select Case oCat.InstallationType
                        Case SmartInstallerDB.CatToInstal.NoChange
                            iImgIndex = 0
                        Case SmartInstallerDB.CatToInstal.Remove
                            iImgIndex = 1
                        Case SmartInstallerDB.CatToInstal.NoChangeForGenerated
                            Select Case oCat.OldInstallationType
                                Case SmartInstallerDB.CatToInstal.Remove
                                    iImgIndex = 1
                                Case SmartInstallerDB.CatToInstal.NoChange
                                    iImgIndex = 0
                            End Select
                    End Select
                End If
            End If
        Else
            ' For a parent, one flag per distinct child icon records which icons occur below it.
            ' iVal then counts the distinct ones.
            Dim imgUpdate As Boolean = False, imgRemove As Boolean = False, imgAdd As Boolean = False, _
                imgDoNotChange As Boolean = False, imgNothing As Boolean = False, imgDelete As Boolean = False, _
                imgUpdateAdd As Boolean = False, _
                imgUpdateOnly As Boolean = False
            Dim iVal As Integer = 0 'Vyjadeuje kolko roznych ikon nasiel v subnodes
            Dim img As Integer


            For Each child As TreeNode In Node.Nodes
                img = NodeImage(child)
                Select Case img
                    Case 0
                        imgUpdate = True
                    Case 1
                        imgRemove = True
                    Case 3
                        imgAdd = True
                    Case 4
                        imgDoNotChange = True
                    Case 5
                        imgNothing = True
                    Case 6
                        imgDelete = True
                    Case 7
                        imgUpdateAdd = True
                    Case 8
                        imgUpdateOnly = True
                End Select
            Next

            If imgUpdate Then
                iVal += 1
            End If
            If imgRemove Then
                iVal += 1
            End If
            If imgAdd Then
                iVal += 1
            End If
            If imgDoNotChange Then
                iVal += 1
            End If
            If imgNothing Then
                iVal += 1
            End If
            If imgDelete Then
                iVal += 1
            End If
            If imgUpdateAdd Then
                iVal += 1
            End If
            If imgUpdateOnly Then
                iVal += 1
            End If


            ' With a single distinct icon the parent shows it in black. img still holds the last
            ' child's value, and that must be this icon, because every value a child can return is
            ' counted. Mixed children turn the parent grey, and it takes the highest-priority
            ' icon: 7, 8, 3, 6, 1, 5, 0, then 4. Example: children with 8 and 7 give a grey parent
            ' showing 7.
            If iVal = 1 Then
                iImgIndex = img
                Node.ForeColor = Color.Black
            Else
                Node.ForeColor = Color.Gray
                If imgUpdateAdd Then
                    iImgIndex = 7
                Else
                    If imgUpdateAdd Then
                        iImgIndex = 7
                    Else
                        If imgUpdateOnly Then
                            iImgIndex = 8
                        Else
                            If imgAdd Then
                                iImgIndex = 3
                            ElseIf imgDelete Then
                                iImgIndex = 6
                            ElseIf imgRemove Then
                                iImgIndex = 1
                            ElseIf imgNothing Then
                                iImgIndex = 5
                            ElseIf imgUpdate Then
                                iImgIndex = 0
                            ElseIf imgDoNotChange Then
                                iImgIndex = 4
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If iImgIndex = -1 Then
            iImgIndex = 5
        End If
        Node.ImageIndex = iImgIndex
        Node.SelectedImageIndex = iImgIndex

        Return iImgIndex
    End Function
    ''' <summary>
    ''' Applies the chosen type to the selected category and to every category below it. For the
    ''' root (empty path) it applies to all categories. A type is kept only where it can act: Update
    ''' needs delivered and installed, UpdateAdd needs delivered, and Remove needs installed.
    ''' Otherwise the category falls back to NoChange.
    ''' </summary>
    Private Sub CategoryTypeChange(ByVal Type As SmartInstallerDB.CatToInstal)
        If tvwCats.SelectedNode IsNot Nothing Then
            Dim oCat As SmartInstallerDB.Category
            Dim sCat As String = ""
            Try
                'Mazanie zaciatku pre All Standards vratane jej podkategorii 
                sCat = Strings.Right(tvwCats.SelectedNode.FullPath, tvwCats.SelectedNode.FullPath.Length - strAllStandards.Length - 1)
            Catch ex As Exception

            End Try

            For Each oEntry As DictionaryEntry In oDB.Categories
                Dim sKey As String = CStr(oEntry.Key)

                'zistenie ci je to hlavna alebo sub kategoria
                Dim pos As Integer = 0
                ' Cuts the key down to as many leading segments as the selected node's tree level,
                ' so it can be compared with the selected path. Example: key "DIN\Bolts\M8" with a
                ' level-2 node: the first pass finds the backslash at 3 and the second at 9, so
                ' the key becomes "DIN\Bolts". At level 1 only "DIN" remains.
                Dim iLevel As Integer = 1
                Do
                    If sKey.Length >= (pos + 1) Then
                        pos = sKey.IndexOf("\", pos + 1)
                    End If

                    If pos = -1 OrElse iLevel >= tvwCats.SelectedNode.Level Then
                        Exit Do
                    End If
                    iLevel += 1
                Loop
                If pos > -1 Then
                    If sKey.Length >= pos + 1 Then
                        sKey = sKey.Substring(0, pos)
                    Else
                        sKey = ""
                    End If
                End If

                ' This comparison ignores case, unlike the exact key match that
                ' tvwCats_AfterSelect uses to pick the category it displays.
                If sKey.Equals(sCat, System.StringComparison.OrdinalIgnoreCase) Or sCat = "" Then
                    oCat = CType(oEntry.Value, SmartInstallerDB.Category)
                    If oCat IsNot Nothing Then
                        ' SetByUser lets an Update choice flag installed, delivered documents even
                        ' when they have no newer change; see SetDocumentsAction4WholeCategory.
                        oCat.SetByUser = True
                        Select Case Type
                            Case SmartInstallerDB.CatToInstal.NoChange
                                oCat.CancelGenerated = False
                                oCat.InstallationType = Type
                            Case SmartInstallerDB.CatToInstal.NoChangeForGenerated
                                oCat.CancelGenerated = True
                                ' The previous type is saved only on the first switch to
                                ' NoChangeForGenerated. Repeating the command therefore cannot
                                ' overwrite it with NoChangeForGenerated itself. NodeImage and
                                ' SetDocumentsAction4WholeCategory read the saved type back.
                                If oCat.InstallationType <> SmartInstallerDB.CatToInstal.NoChangeForGenerated Then
                                    oCat.OldSetByUser = oCat.SetByUser
                                    oCat.OldInstallationType = oCat.InstallationType
                                End If
                                oCat.InstallationType = Type
                            Case SmartInstallerDB.CatToInstal.Update
                                oCat.CancelGenerated = False
                                If oCat.Delivered And oCat.Installed Then
                                    oCat.InstallationType = Type
                                Else
                                    oCat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                                End If
                            Case SmartInstallerDB.CatToInstal.UpdateAdd
                                oCat.CancelGenerated = False
                                If oCat.Delivered Then
                                    oCat.InstallationType = Type
                                Else
                                    oCat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                                End If
                            Case SmartInstallerDB.CatToInstal.Remove
                                oCat.CancelGenerated = False
                                If oCat.Installed Then
                                    oCat.InstallationType = Type
                                Else
                                    oCat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                                End If
                        End Select
                        ' Only the selected category is loaded and shown. The others recompute
                        ' flags only if their documents are already loaded; FillAllDocuments
                        ' handles unloaded ones at install time.
                        If CStr(oEntry.Key) = sCat Then
                            FillDocs(oCat, True, True, True)
                        Else
                            FillDocs(oCat, False, False, True)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the tooltip for the icon under the mouse, picked by the node's image index. The static
    ''' CurrentNode stops the tooltip being reset on every move. It compares node text, so the
    ''' tooltip is replaced only when the text under the mouse changes.
    ''' </summary>
    Private Sub tvwCats_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwCats.MouseMove
        Dim info As Windows.Forms.TreeViewHitTestInfo = Nothing
        Static CurrentNode As TreeNode = Nothing

        info = tvwCats.HitTest(e.Location)
        tvwToolTip.ShowAlways = True
        If info.Location = TreeViewHitTestLocations.Image Then
            If CurrentNode Is Nothing OrElse CurrentNode.Text <> info.Node.Text Then

                CurrentNode = info.Node
                Dim sTooltip As String = ToolTips(info.Node.ImageIndex)
                tvwToolTip.SetToolTip(tvwCats, sTooltip)
            End If
        Else
            tvwToolTip.SetToolTip(tvwCats, Nothing)
        End If
    End Sub
    Private Sub tvwCats_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwCats.MouseUp
        Dim iBtn As Integer = e.Button
    End Sub

    ''' <summary>
    ''' Enables Remove, Update and Update-and-Add on both the toolbar and the context menu,
    ''' according to what the clicked category and all categories below it allow. Installed allows
    ''' Remove; installed and delivered allows all three; delivered only allows Update-and-Add.
    ''' Don't Change is always available.
    ''' </summary>
    Private Sub tvwCats_NodeMouseClick(sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwCats.NodeMouseClick
        tvwCats.SelectedNode = e.Node
        Dim bToRemove As Boolean = False
        Dim bToUpdate As Boolean = False
        Dim bToAdd As Boolean = False
        Dim bDoNoting As Boolean = True
        Dim oCat As SmartInstallerDB.Category = Nothing
        If Not tvwCats.SelectedNode Is Nothing Then
            Dim sCat As String = ""
            Try
                'Mazanie zaciatku pre All Standards vratane jej podkategorii 
                sCat = Strings.Right(tvwCats.SelectedNode.FullPath, tvwCats.SelectedNode.FullPath.Length - strAllStandards.Length - 1)
            Catch ex As Exception
            End Try

            ' An empty path, which is the root, makes every category count.
            For Each oEntry As DictionaryEntry In oDB.Categories
                ' The category itself or one below it matches. oCat keeps the last match across
                ' iterations, and testing it again can only set flags that are already True.
                If CStr(oEntry.Key) = sCat Or InStr(CStr(oEntry.Key), sCat & "\") = 1 Or sCat = "" Then
                    oCat = CType(oEntry.Value, SmartInstallerDB.Category)
                End If
                If oCat IsNot Nothing Then
                    If oCat.Installed Then
                        bToRemove = True
                        If oCat.Delivered Then
                            bToAdd = True
                            bToUpdate = True
                        End If
                    ElseIf oCat.Delivered Then
                        bToAdd = True
                    End If
                End If
                ' Once all three commands are allowed, no further category can change the result.
                If bToRemove And bToUpdate And bToAdd Then
                    Exit For
                End If
            Next
        End If

        RemoveToolStripMenuItem.Visible = bToRemove
        cmdRemove.Enabled = bToRemove
        UpdateAndAddToolStripMenuItem.Visible = bToAdd
        cmdAddUpdate.Enabled = bToAdd
        UpdateToolStripMenuItem.Visible = bToUpdate
        cmdUpdate.Enabled = bToUpdate
        DontChangeToolStripMenuItem.Visible = bDoNoting
        cmdDontChange.Enabled = bDoNoting
    End Sub

    ''' <summary>
    ''' Applies a check box edit in the Remove or Update column to its document. The category key is
    ''' everything after the first backslash of the node path. That equals the stripped path used
    ''' elsewhere as long as the root text contains no backslash.
    ''' </summary>
    Private Sub flxDocs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles flxDocs.AfterEdit
        Dim oRow As C1.Win.C1FlexGrid.Row = flxDocs.Rows(e.Row)
        Dim oCat As SmartInstallerDB.Category = Nothing
        If flxDocs.Cols(e.Col).Name = "Update" Or flxDocs.Cols(e.Col).Name = "Remove" Then 'Nastavuje sa Update alebo Remove
            Dim pos As Integer = InStr(tvwCats.SelectedNode.FullPath, "\")
            Dim strCategory As String = Strings.Right(tvwCats.SelectedNode.FullPath, tvwCats.SelectedNode.FullPath.Length - pos)
            For Each oEntry As DictionaryEntry In oDB.Categories
                If CStr(oEntry.Key) = strCategory Then
                    oCat = CType(oEntry.Value, SmartInstallerDB.Category)
                    Exit For
                End If
            Next
            If oCat IsNot Nothing Then
                For Each ojEntry As DictionaryEntry In oCat.Documents
                    Dim oDocDB As SmartInstallerDB.Document = CType(ojEntry.Value, SmartInstallerDB.Document)
                    If oDocDB.GUID = CStr(oRow.Item("GUID")) Then
                        ' The two check boxes exclude each other. Checking one clears the other
                        ' box and its flag; unchecking clears only its own flag.
                        If e.Col = 1 Then
                            If flxDocs.GetCellCheck(oRow.Index, 1) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                                flxDocs.SetCellCheck(oRow.Index, 2, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                                oDocDB.Remove = True
                                oDocDB.Add = False
                            Else
                                oDocDB.Remove = False
                            End If
                        End If
                        If e.Col = 2 Then
                            If flxDocs.GetCellCheck(oRow.Index, 2) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                                flxDocs.SetCellCheck(oRow.Index, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                                oDocDB.Add = True
                                oDocDB.Remove = False
                            Else
                                oDocDB.Add = False
                            End If
                        End If
                        SetDocumentPicture(oDocDB, oRow)
                    End If
                Next
                ' Once the document flags have changed, the category type is derived again and the
                ' tree icons are refreshed.
                CheckChangesInCategoryDocuments(oCat)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Picks the row icon from imgParts. An installed document gets 1 for remove, 2 for add and 0
    ''' for neither; any other document gets 3 for add and 4 otherwise. The method only ever checks
    ''' boxes, so callers clear them first, as FillDocs does.
    ''' </summary>
    Private Sub SetDocumentPicture(ByVal Doc As SmartInstallerDB.Document, ByVal Row As C1.Win.C1FlexGrid.Row)
        Dim img As Image
        If Doc.Installed Then
            If Doc.Remove Then
                flxDocs.SetCellCheck(Row.Index, 1, C1.Win.C1FlexGrid.CheckEnum.Checked)
                img = imgParts.Images(1)
            Else
                If Doc.Add Then
                    flxDocs.SetCellCheck(Row.Index, 2, C1.Win.C1FlexGrid.CheckEnum.Checked)
                    img = imgParts.Images(2)
                Else
                    img = imgParts.Images(0)
                End If
            End If
        Else
            If Doc.Add Then
                flxDocs.SetCellCheck(Row.Index, 2, C1.Win.C1FlexGrid.CheckEnum.Checked)
                img = imgParts.Images(3)
            Else
                img = imgParts.Images(4)
            End If
        End If
        If img IsNot Nothing Then flxDocs.SetCellImage(Row.Index, 0, img)
    End Sub

    ''' <summary>
    ''' Vetoes edits a document cannot take. The Update column is editable only for valid, delivered
    ''' documents, and the Remove column only for valid, installed ones. Other columns, and rows
    ''' whose GUID is not in the selected category, are left to the grid.
    ''' </summary>
    Private Sub flxDocs_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles flxDocs.BeforeEdit
        Dim oRow As C1.Win.C1FlexGrid.Row = flxDocs.Rows(e.Row)
        Dim oCat As SmartInstallerDB.Category = Nothing

        Dim pos As Integer = InStr(tvwCats.SelectedNode.FullPath, "\")
        Dim strCategory As String = Strings.Right(tvwCats.SelectedNode.FullPath, tvwCats.SelectedNode.FullPath.Length - pos)
        For Each oEntry As DictionaryEntry In oDB.Categories
            If CStr(oEntry.Key) = strCategory Then
                oCat = CType(oEntry.Value, SmartInstallerDB.Category)
                Exit For
            End If
        Next
        If Not oCat Is Nothing Then
            For Each ojEntry As DictionaryEntry In oCat.Documents
                Dim oDocDB As SmartInstallerDB.Document = CType(ojEntry.Value, SmartInstallerDB.Document)
                If oDocDB.GUID = CStr(oRow.Item("GUID")) Then
                    If flxDocs.Cols(e.Col).Name = "Update" Then
                        If oDocDB.Invalid Then
                            e.Cancel = True
                        Else
                            If oDocDB.Delivered Then
                                e.Cancel = False
                            Else
                                e.Cancel = True
                            End If
                        End If
                    End If
                    If flxDocs.Cols(e.Col).Name = "Remove" Then
                        If oDocDB.Invalid Then
                            e.Cancel = True
                        Else
                            If oDocDB.Installed Then
                                e.Cancel = False
                            Else
                                e.Cancel = True
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs the installation. The form is hidden, documents are sorted into add and remove
    ''' collections, and DocsExecution applies them. DialogResult is set to OK only on success, and
    ''' only then is Settings.OldDBName cleared. If the progress window is aborted, no DialogResult
    ''' is set.
    ''' </summary>
    Private Function Instalation() As Boolean
        Dim iTime As Date
        Dim fTime As Date

        Hide()
        Cursor = Cursors.WaitCursor
        iTime = Now
        If FillAllDocuments() Then
            'odstrani CAD alebo DocumentId objekty
            GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
            GC.WaitForPendingFinalizers()
            GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
            fTime = Now

            If DocsExecution() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Base.Settings.OldDBName = ""
            Else
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        End If
        Cursor = Cursors.Default
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns a category's type into Add and Remove flags on every loaded document. Invalid
    ''' documents are always flagged Remove. With CancelGenerated, generated documents get neither
    ''' flag, and the rest follow the type saved before NoChangeForGenerated without clearing their
    ''' earlier flags. Otherwise both flags are cleared and set again from the current type;
    ''' NoChange, and any type without a Case, leave them cleared.
    ''' </summary>
    Private Sub SetDocumentsAction4WholeCategory(ByRef Category As SmartInstallerDB.Category)
        Dim itDoc As DictionaryEntry
        For Each itDoc In Category.Documents
            Dim oDocDB As SmartInstallerDB.Document = CType(itDoc.Value, SmartInstallerDB.Document)
            If oDocDB.Invalid Then
                oDocDB.Remove = True
                oDocDB.Add = False
            Else
                If Category.CancelGenerated Then
                    If oDocDB.Generated Then
                        oDocDB.Remove = False
                        oDocDB.Add = False
                    Else
                        Select Case Category.OldInstallationType
                            Case SmartInstallerDB.CatToInstal.UpdateAdd
                                If oDocDB.Delivered Then oDocDB.Add = True : oDocDB.Remove = False
                            Case SmartInstallerDB.CatToInstal.Update
                                ' blnVerChange is True when any change is newer than the installed
                                ' version. A document with no change list makes the loop throw,
                                ' and the empty Catch leaves the value False. Example: installed 5
                                ' with changes at 4 and 6 gives True.
                                Dim blnVerChange As Boolean = False
                                Try
                                    For Each ch As SmartInstallerDB.Change In oDocDB.Changes
                                        If ch.Version.ToInteger > oDocDB.VersionInstalled Then
                                            blnVerChange = True
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception

                                End Try
                                ' Same rule as the Update case below, but it uses the SetByUser
                                ' value saved before the switch to NoChangeForGenerated.
                                If oDocDB.Installed And oDocDB.Delivered And ((blnVerChange And Category.ForUpdate) Or Category.OldSetByUser) Then oDocDB.Add = True : oDocDB.Remove = False
                            Case SmartInstallerDB.CatToInstal.Remove
                                If oDocDB.Installed Then oDocDB.Remove = True : oDocDB.Add = False
                        End Select
                    End If
                Else
                    oDocDB.Add = False : oDocDB.Remove = False
                    Select Case Category.InstallationType
                        Case SmartInstallerDB.CatToInstal.UpdateAdd
                            If oDocDB.Delivered Then oDocDB.Add = True : oDocDB.Remove = False
                        Case SmartInstallerDB.CatToInstal.Update
                            Dim blnVerChange As Boolean = False
                            Try
                                For Each ch As SmartInstallerDB.Change In oDocDB.Changes
                                    If ch.Version.ToInteger > oDocDB.VersionInstalled Then
                                        blnVerChange = True
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                            ' Update flags installed, delivered documents that have a newer change
                            ' in a ForUpdate category. When the user chose Update for the
                            ' category, it flags all of them.
                            If oDocDB.Installed And oDocDB.Delivered And ((blnVerChange And Category.ForUpdate) Or Category.SetByUser) Then oDocDB.Add = True : oDocDB.Remove = False
                        Case SmartInstallerDB.CatToInstal.Remove
                            If oDocDB.Installed Then oDocDB.Remove = True : oDocDB.Add = False
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds oDB's add and remove collections from every category, advancing the progress bar once
    ''' per category. Returns False as soon as the progress window reports Abort. Documents that are
    ''' not loaded yet are loaded only when needed: for a type other than NoChange, for a category
    ''' with an invalid part, or when installing into another database and the category is
    ''' installed.
    ''' </summary>
    Private Function FillAllDocuments() As Boolean
        oDB.AddDocuments = New Collection
        oDB.RemoveDocuments = New Collection
        oDB.UpdateDocuments = New Collection

        Dim sCatPrepare As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siCatPrepare", "#<siCatPrepare>")

        Dim oProgress As New SMAP6.Utilities.frmProgress(sCatPrepare, False, "")
        oProgress.NumericProgress(sCatPrepare, oDB.Categories.Count, True)
        oProgress.Show()
        System.Windows.Forms.Application.DoEvents()
        Dim install As Boolean = False
        ' install is True when the target database name, ignoring case, differs from
        ' Settings.DBName with the fixed prefix. In that case every installed document without a
        ' flag is collected again.
        If DBName.ToLower <> ("xse220_" & Settings.DBName).ToLower Then
            install = True
        End If
        Dim iProg As Integer = 0
        For Each oEntry As DictionaryEntry In oDB.Categories
            Dim bLoaded As Boolean = False
            Dim oCat As SmartInstallerDB.Category = CType(oEntry.Value, SmartInstallerDB.Category)
            If oProgress.DialogResult = Windows.Forms.DialogResult.Abort Then
                oProgress.Dispose()
                FillAllDocuments = False
                Exit Function
            End If
            oProgress.ShowProgress(oCat.Branch, iProg + 1)
            iProg += 1

            If oCat.Documents Is Nothing And (oCat.InstallationType <> SmartInstallerDB.CatToInstal.NoChange Or oCat.HasInvalidPart Or (install And oCat.Installed)) Then  ' veci zpracovane treba aj pri nezmenenych 
                'Nezavisle na zmene tak uz raz to potrebujeme
                If oCat.InstallationType <> SmartInstallerDB.CatToInstal.NoChangeForGenerated Or oCat.OldInstallationType <> SmartInstallerDB.CatToInstal.NoChange Then
                    oCat.LoadDocs(False)
                    bLoaded = True
                ElseIf (install And oCat.Installed) OrElse oCat.HasInvalidPart Then
                    oCat.LoadDocs(False)
                    bLoaded = True
                End If
            End If
            If oCat.Documents IsNot Nothing Then 'Nastavime udaje o update
                ' Flags are computed only for documents loaded just now. Categories opened earlier
                ' in the grid keep the flags set there, including manual edits.
                If bLoaded Then SetDocumentsAction4WholeCategory(oCat)
                Dim oDocEntry As DictionaryEntry
                For Each oDocEntry In oCat.Documents
                    Dim oDoc As SmartInstallerDB.Document = CType(oDocEntry.Value, SmartInstallerDB.Document)
                    ' Each document lands in at most one place. Add groups it by Multiparname,
                    ' Remove keys it by GUID, and with install set an unflagged installed document
                    ' is grouped under its InstalledMultipar.
                    If oDoc.Add Then
                        Add2AddDocs(oDoc)
                    Else
                        If oDoc.Remove Then
                            oDB.RemoveDocuments.Add(oDoc, oDoc.GUID)
                        Else
                            If install And oDoc.Installed Then
                                'Update instalacia tahame vsetko 
                                Add2AddDocsOld(oDoc)
                            Else
                                'Nic
                            End If
                        End If
                    End If

                Next
            End If
        Next

        oProgress.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' AddDocuments holds one Multipar per name, keyed by that name, and each one collects the
    ''' GUIDs to register from that file. If adding the GUID fails, for example because it is
    ''' already present, the sub returns and leaves the group unchanged.
    ''' </summary>
    Private Sub Add2AddDocs(ByVal Document As SmartInstallerDB.Document)
        If oDB.AddDocuments.Contains(Document.Multiparname) Then
            For Each multi As Multipar In oDB.AddDocuments
                If multi.Name = Document.Multiparname Then
                    Try
                        multi.GUIDs.Add(Document.GUID, Document.GUID)
                    Catch ex As Exception : Exit Sub
                    End Try
                    Exit For
                End If
            Next
        Else
            Dim multi As New Multipar
            multi.Name = Document.Multiparname
            multi.GUIDs.Add(Document.GUID, Document.GUID)
            oDB.AddDocuments.Add(multi, multi.Name)
        End If

    End Sub
    ''' <summary>
    ''' Same grouping as Add2AddDocs, but keyed by InstalledMultipar instead of Multiparname.
    ''' </summary>
    Private Sub Add2AddDocsOld(ByVal Document As SmartInstallerDB.Document)

        If oDB.AddDocuments.Contains(Document.InstalledMultipar) Then
            For Each multi As Multipar In oDB.AddDocuments
                If multi.Name = Document.InstalledMultipar Then
                    Try
                        multi.GUIDs.Add(Document.GUID, Document.GUID)
                    Catch ex As Exception : Exit Sub
                    End Try
                    Exit For
                End If
            Next
        Else
            Dim multi As New Multipar
            multi.Name = Document.InstalledMultipar
            multi.GUIDs.Add(Document.GUID, Document.GUID)
            oDB.AddDocuments.Add(multi, multi.Name)
        End If

    End Sub
    ''' <summary>
    ''' For each delivery database path, registers the collected add groups and then deletes the
    ''' documents queued for removal. Group names that are bare file names are resolved against that
    ''' path's parent folder for one pass and restored afterwards, so the next path resolves them
    ''' against its own folder. Returns False only when a folder is missing and the browse dialog is
    ''' cancelled.
    ''' </summary>
    Private Function DocsExecution() As Boolean
        DB.Executive.MSSQL.Init()
        For idx As Integer = 0 To DeliveryDBPaths.Count - 1

            If oDB.AddDocuments.Count > 0 Then
                Dim colGood As New Collection
                Dim colNames As New List(Of String)
                Dim sDir As String = ""

                'Improved with DB path selection
                sDir = FileServer.GetParentFolderName(DeliveryDBPaths(idx))
                'Check if directory exists
                If Not FileServer.DirectoryExists(sDir) Then
                    If Not FileServer.Browse(Me, sDir, Me.Text) Then Return False
                End If
                For Each mpr As Multipar In oDB.AddDocuments
                    Dim sPartName As String = ""
                    ' colNames records the original names in collection order, so the loop after
                    ' registration can restore them by position.
                    colNames.Add(mpr.Name)
                    ' When GetFileName returns the whole name, the name holds no folder, so it is
                    ' placed in sDir; full paths are kept as they are. Only groups whose file
                    ' exists go into colGood, and the others are skipped without notice.
                    If FileServer.GetFileName(mpr.Name) = mpr.Name Then ' ak sa jedna o starsiu standardnu cestu
                        sPartName = FileServer.BuildPath(sDir, mpr.Name)
                    Else
                        sPartName = mpr.Name
                    End If
                    mpr.Name = sPartName
                    If FileServer.FileExists(sPartName) Then colGood.Add(mpr)
                Next
                Document.DBCache.UseDB = False
                Document.DBCache.UseDB = True

                Dim oProgress As New SMAP6.Utilities.frmProgress(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("DBA.SI.InstallProcess", "#<DBA.SI.InstallProcess>"), bLog, logFile)
                If colGood.Count > 0 Then
                    oProgress.Register_SMART(colGood, True, DeliveryDBPaths(idx))
                    ' A failed registration only shows a warning. Removal below still runs, and
                    ' the function still reports success.
                    If oProgress.SmartInstallerResultOK = False Then
                        Windows.Forms.MessageBox.Show(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siOneofFilesNotinSTDfolder", "#<siOneofFilesNotinSTDfolder>"), LogMan.strApp, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If

                Windows.Forms.Application.DoEvents()
                Dim iName As Integer = 0
                For Each mpr As Multipar In oDB.AddDocuments
                    mpr.Name = colNames(iName)
                    iName += 1
                Next
            End If

            ' Each removed document is looked up by GUID and installed version. An ID of 0 or less
            ' means it was not found, so it is skipped, and delete failures are ignored. This loop
            ' runs again for every delivery path.
            For Each oDoc As SmartInstallerDB.Document In oDB.RemoveDocuments
                Dim oDocument As New Document.DBDocument
                Dim iDocId As Integer = -1
                iDocId = DB.DBDoc.Get_DocID_By_GUIDVer(oDoc.GUID, oDoc.VersionInstalled)
                If iDocId > 0 Then
                    DB.DBDoc.GetDoc(iDocId, oDocument, Core.DocAll)
                    Try
                        oDocument.DB_Delete()
                    Catch ex As Exception

                    End Try
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Collects the names returned by Dir for the given path or pattern. Dir with no argument
    ''' continues the same search until it returns an empty string.
    ''' </summary>
    Private Function FilenamesInFolder(ByVal Folder As String) As Collection
        Dim coll As New Collection
        Dim f As String = ""
        f = Dir(Folder)
        Do While f <> ""
            coll.Add(f)
            f = Dir()
        Loop

        Return coll
    End Function

    ''' <summary>
    ''' Every toolbar and context menu command goes through CategoryTypeChange and then recomputes
    ''' the icons of the whole tree, because changing one category can change every ancestor's icon.
    ''' </summary>
    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.Remove)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub UpdateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.Update)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub UpdateAndAddToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateAndAddToolStripMenuItem.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.UpdateAdd)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub DontChangeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DontChangeToolStripMenuItem.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.NoChange)
        NodeImage(tvwCats.Nodes(0))
    End Sub
    Private Sub DontChangeGeneratedToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DontChangeGeneratedToolStripMenuItem.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.NoChangeForGenerated)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdUpdate.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.Update)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdRemove.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.Remove)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub cmdAddUpdate_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdAddUpdate.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.UpdateAdd)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    Private Sub cmdDontChange_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdDontChange.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.NoChange)
        NodeImage(tvwCats.Nodes(0))
    End Sub
    Private Sub cmdDontChangeGenerated_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdDontChangeGenerated.Click
        CategoryTypeChange(SmartInstallerDB.CatToInstal.NoChangeForGenerated)
        NodeImage(tvwCats.Nodes(0))
    End Sub

    ''' <summary>
    ''' The ICommandable implementation returns C1CommandHolder1, which holds the toolbar commands
    ''' handled above.
    ''' </summary>
    Public ReadOnly Property CommandHolder() As C1.Win.C1Command.C1CommandHolder Implements SMAP6.Base.Controls.C1Command.ICommandable.CommandHolder
        Get
            Return C1CommandHolder1
        End Get
    End Property
#Region "Help"
    Private pHelp As SMAP6.Utilities.Help
    ''' <summary>
    ''' The Help object is created on first use and then reused. Any failure to show the help page
    ''' is swallowed.
    ''' </summary>
    Private Sub ShowHelp()
        Try
            If pHelp Is Nothing Then pHelp = New SMAP6.Utilities.Help
            pHelp.ShowHelp(Me, "DBA_Smart_Installer.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub frmMain_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ShowHelp()
    End Sub
#End Region
    ''' <summary>
    ''' Key used for tree node tags and for search grouping. The version is ignored, so the key is
    ''' the category GUID alone and all documents of a category fall into one search group.
    ''' </summary>
    Private Function CatVerToString(ByVal cat_guid As String, ByVal ver As Integer) As String ' key in Dictionary for find options 
        Return cat_guid
    End Function

    ''' <summary>
    ''' Search state shared by FindFirst and FindNext. FindDocs maps each hit to its category key,
    ''' and FindCats lists the distinct keys. FindIndex is a 1-based cursor into FindCats.
    ''' FindCatDocs holds the not-yet-visited GUIDs of the current category, whose key is
    ''' FindCatVer. FindSkipped counts categories in a row that gave no selectable row.
    ''' </summary>
    Friend FindDocs As Dictionary(Of SmartInstallerDB.Document, String)
    Private FindCats() As String
    Private FindIndex As Integer = 0
    Private FindCatDocs As List(Of String)
    Private FindCatVer As String
    Private FindSkipped As Integer = 0
#Region "Find functionality"

    ''' <summary>
    ''' Starts a search. Candidates come from oDB.QueryDocs with the term wrapped in %, and only
    ''' those whose Partname matches the regular expression built from the same options are kept.
    ''' Hits are sorted by category branch, then GUID; hits without a category sort by GUID alone.
    ''' The first hit is selected straight away. Any exception ends the search before resultsFound
    ''' is set.
    ''' </summary>
    Private Sub FindFirst(sender As Object, e As SMAP6.Controls.FindManagerControl.FindEventArgs) Handles findManager.FindFirst
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim docs = oDB.QueryDocs("%" & e.query & "%", e.wholeWord, e.caseSens)
            Dim docs_grp As New Dictionary(Of String, SmartInstallerDB.Document)
            Dim regx As System.Text.RegularExpressions.Regex = SMAP6.Controls.FindManagerControl.GetRegEx(e.query, e.wholeWord, e.caseSens)
            For Each doc In docs.Keys
                If regx.IsMatch(doc.Partname) Then
                    ' Finds the hit's category by comparing GUIDs without regard to case, scanning
                    ' all categories for each hit.
                    Dim grp = oDB.Categories.Values.Cast(Of Object).Where(Function(cat) CType(cat, SmartInstallerDB.Category).GUID.Equals(doc.CategoryGUID, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
                    If grp Is Nothing Then
                        docs_grp.Add(doc.GUID, doc)
                    Else
                        docs_grp.Add(CType(grp, SmartInstallerDB.Category).Branch & "#" & doc.GUID, doc)
                    End If

                End If
            Next
            Dim docs_list = (From pair In docs_grp Order By pair.Key Select pair.Value).ToList

            FindDocs = New Dictionary(Of SmartInstallerDB.Document, String)
            For Each doc In docs_list
                FindDocs.Add(doc, CatVerToString(doc.CategoryGUID, doc.VersionInstalled))
            Next

            FindCats = FindDocs.Values.Distinct.ToArray
            e.resultsFound = FindDocs.Count
            If FindDocs.Count > 0 Then
                ' FindIndex 0 and an empty FindCatDocs make FindNext move on to the first
                ' category.
                FindIndex = 0
                FindCatDocs = New List(Of String)
                FindNext(sender, e)
            End If
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next hit. When the current category's hits are used up, or the user skips a
    ''' group, the cursor moves to the next category and wraps from the last back to the first.
    ''' Example with 3 categories: FindIndex 3 becomes 4, wraps to 1, and FindCats(0) is used.
    ''' </summary>
    Private Sub FindNext(sender As Object, e As SMAP6.Controls.FindManagerControl.FindEventArgs) Handles findManager.FindNext
        If FindDocs Is Nothing OrElse FindDocs.Count = 0 Then Return
        If FindCatDocs.Count = 0 Or e.skipGroup Then
            FindIndex += 1
            If FindIndex > FindCats.Count Then FindIndex = 1

            FindCatVer = FindCats(FindIndex - 1)

            FindCatDocs = (From pair In FindDocs Where pair.Value = FindCatVer Select pair.Key.GUID).ToList

        End If

        ' The topmost remaining hit in the grid is selected and removed from the list. If none can
        ' be selected, the next category is tried recursively. After as many misses in a row as
        ' there are categories, the search stops instead of cycling forever.
        Dim res = FindSelectDoc(FindCatDocs.ToArray)
        If Not res Is Nothing Then
            FindSkipped = 0
            FindCatDocs.Remove(res)
        Else
            FindSkipped += 1
            If FindSkipped >= FindCats.Count Then
                FindSkipped = 0
                Return
            End If
            e.skipGroup = True
            FindNext(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' The category node must be selected first, because selecting it fills the grid that SelectDoc
    ''' searches.
    ''' </summary>
    Private Function FindSelectDoc(ByVal doc_guids() As String) As String
        If SelectCatNode(FindCatVer) Is Nothing Then Return Nothing
        Return SelectDoc(doc_guids)
    End Function

    ''' <summary>
    ''' Searches the GUID column for each candidate, starting at the first data row, and selects the
    ''' match with the lowest row index in column 1. Returns that GUID. When no candidate is shown,
    ''' it returns Nothing and passes row -1 to Select.
    ''' </summary>
    Public Function SelectDoc(ByVal doc_guids() As String) As String
        Dim nearest As String = Nothing
        Dim nearest_row As Integer = Integer.MaxValue
        For Each doc In doc_guids
            Dim nf_row As Integer = flxDocs.FindRow(doc, flxDocs.Rows.Fixed, flxDocs.Cols("GUID").Index, False)
            If nf_row >= 0 And nf_row < nearest_row Then
                nearest_row = nf_row
                nearest = doc

            End If
        Next
        If nearest_row = Integer.MaxValue Then nearest_row = -1
        flxDocs.Select(nearest_row, 1)
        Return nearest
    End Function

    ''' <summary>
    ''' Finds the tree node tagged with the category key. If that node is already selected, the grid
    ''' is left as it is. Otherwise assigning SelectedNode raises AfterSelect, which refills the
    ''' grid, and EnsureVisible expands the parents and scrolls to the node.
    ''' </summary>
    Public Function SelectCatNode(ByVal cat_ver As String) As TreeNode
        If cat_ver Is Nothing Then Return Nothing

        If tvwCats.SelectedNode IsNot Nothing AndAlso CStr(tvwCats.SelectedNode.Tag) = cat_ver Then Return tvwCats.SelectedNode

        tvwCats.SelectedNode = FindSubNode(cat_ver, tvwCats.Nodes)
        If tvwCats.SelectedNode IsNot Nothing Then
            tvwCats.SelectedNode.EnsureVisible()
            Dim cat As TreeNode = tvwCats.SelectedNode
            Do Until cat Is Nothing
                cat = cat.Parent
            Loop
        End If
        Return tvwCats.SelectedNode
    End Function

    ''' <summary>
    ''' Depth-first search in tree order. The first node whose tag equals the key is returned, or
    ''' Nothing when no node matches.
    ''' </summary>
    Private Function FindSubNode(ByVal cat_ver As String, ByVal nodes As TreeNodeCollection) As TreeNode
        For i = 0 To nodes.Count - 1
            Dim node As TreeNode = nodes(i)
            If CStr(node.Tag) = cat_ver Then Return node
            node = FindSubNode(cat_ver, nodes(i).Nodes)
            If node IsNot Nothing Then Return node
        Next
        Return Nothing
    End Function
#End Region
End Class
