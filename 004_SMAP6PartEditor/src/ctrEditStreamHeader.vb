' A user control that edits the header of the stream held by an EditReport: part name, file name,
' priority, version, date, category, visual navigation category and preview code. Setting Report
' subscribes LoadData to the report's HeaderChanged event and hands the same report to the
' frmCategory and frmVisNav helper forms. LoadData, SetMode, UpdateView and SaveData each forward
' to both helper forms after doing their own work. Edits go back into er.ss from Leave,
' ValueChanged and SelectedIndexChanged handlers, and only while the field is editable and a
' stream exists. Report must be set before LoadData or Validate runs, since both dereference er
' without a check.
Imports SMAP6.Base
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Document.Utils
Imports SMAP6.GUIDS
Imports System.ComponentModel
Imports SMAP6.Base.FileServer
Imports SMAP6.Base.Controls.ToolTip
Imports SMAP6.Document
Imports SMAP6.Base.DB

Public Class ctrEditStreamHeader
    Implements I_EditControl

    ''' <summary>
    ''' WithEvents lets er_RejectChanges handle the report's RejectChanges event; em keeps the mode
    ''' from the last SetMode call so that later handlers can test it.
    ''' </summary>
    Protected WithEvents er As EditReport
    Private em As EDIT_MODE

    ''' <summary>
    ''' Report for edition
    ''' </summary>
    ''' <value>Report</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overridable Property Report() As EditReport Implements I_EditControl.Report
        Get
            Return er
        End Get
        Set(ByVal Value As EditReport)
            ' Value must not be Nothing, because its HeaderChanged event is subscribed next; the
            ' helper forms must already exist, which the constructor ensures.
            er = Value
            AddHandler er.HeaderChanged, AddressOf LoadData
            frmCat.Report = er
            frmVisNavCat.Report = er
        End Set
    End Property

    Private frmCat As frmCategory
    Private frmVisNavCat As frmVisNav

    ''' <summary>
    ''' Fills the controls from er.ss, or resets them to placeholders when there is no stream. It
    ''' then makes sure the category dictionary is loaded for the stream's language and lets the
    ''' helper forms refresh.
    ''' </summary>
    Private Sub LoadData() Implements I_EditControl.LoadData
        If er.ss Is Nothing Then
            txtVisNav.Text = Singleton(Of LRS).Instance("peNoActualCategory", "#<peNoActualCategory>")
            txtCategory.Text = Singleton(Of LRS).Instance("peNoActualCategory", "#<peNoActualCategory>")
            txtPartName.Text = ""
            txtFileName.Text = ""
            cmbPriority.SelectedIndex = 0
            txtVersion.Text = ""
            dtpDate.Value = Date.Now
            ttpEdit.SetToolTip(txtCategory, "")
            txtPreviewCode.Text = ""
        Else
            With er.ss
                txtPartName.Text = .LD.strPartName
                txtFileName.Text = .LD.strPartFileName
                ' nPriority is 1-based and the list holds 10 entries. Values outside 1 to 10 (0 is
                ' no priority) select nothing.
                cmbPriority.SelectedIndex = If(.SD.nPriority >= StreamData.MIN_PRIORITY AndAlso .SD.nPriority <= StreamData.MAX_PRIORITY, .SD.nPriority - 1, -1)
                txtVersion.Text = .SH.strPartVersion
                dtpDate.Value = .SH.dtPartDate
                Try
                    ' A valid navigation code is shown as its resolved path, and an invalid one as
                    ' the placeholder text. If resolving throws, the raw code is shown instead.
                    ' The tooltip always carries the raw code.
                    If VisNavHelper.IsValidVNC(.SH.strVisNavCat) Then
                        txtVisNav.Text = VisNavHelper.GetVisNavPath(.SH.strVisNavCat, .LH.strCatPath, .LD.nLangID)
                    Else
                        txtVisNav.Text = Singleton(Of LRS).Instance("peNoActualCategory", "#<peNoActualCategory>")
                    End If
                Catch ex As Exception
                    txtVisNav.Text = .SH.strVisNavCat
                End Try
                ttpEdit.SetToolTip(txtVisNav, .SH.strVisNavCat)
                ' An empty category path in the current language falls back to the default
                ' language's path.
                If Len(.LH.strCatPath) > 0 Then
                    txtCategory.Text = .LH.strCatPath
                Else
                    txtCategory.Text = .LH(Settings.DefaultLanguage).strCatPath
                End If
                ttpEdit.SetToolTip(txtCategory, .LH.strCatSpec)
                txtPreviewCode.Text = .SH.strPreviewCode
            End With
        End If
        er.cats = New CatDict
        If er.ss Is Nothing Then
            ' With no stream, the dictionary is loaded with DB_Load's default only while
            ' LoadedLang is 0. With a stream, it is cleared and reloaded whenever its loaded
            ' language differs from the stream's.
            If er.cats.LoadedLang = 0 Then
                er.cats.Clear()
                er.cats.DB_Load()
            End If
        Else
            If er.cats.LoadedLang <> er.ss.nLangID Then
                er.cats.Clear()
                er.cats.DB_Load(er.ss.nLangID)
            End If
        End If
        frmCat.LoadData()
        frmVisNavCat.LoadData()
    End Sub

    Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
        Get
            Return False
        End Get
    End Property

    ' Sets Edit mode for this control.
    ' Mode affects to back colors list and order
    ' of fields to edit with TAB key
    Public Overridable Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
        ' bHasCat is False when there is no report, no stream, or an empty category path in the
        ' default language. Most header fields stay locked until a category is chosen.
        Dim bHasCat As Boolean
        bHasCat = True
        If er Is Nothing Then
            bHasCat = False
        ElseIf er.ss Is Nothing Then
            bHasCat = False
        ElseIf Len(er.ss.LH(Settings.DefaultLanguage).strCatPath) < 1 Then
            bHasCat = False
        End If

        ' Name, version, priority and date need EDIT_ORIG_NORM or higher plus a category, and the
        ' navigation button needs EDIT_ALL plus a category. Category selection depends only on the
        ' mode. For example, EDIT_ALL with an empty path leaves only btnSelectCat, the preview
        ' code box and, if that box has text, btnPreviewCode usable.
        txtPartName.ReadOnly = (Not em >= EDIT_MODE.EDIT_ORIG_NORM) Or (Not bHasCat)
        txtVersion.ReadOnly = (Not em >= EDIT_MODE.EDIT_ORIG_NORM) Or (Not bHasCat)
        cmbPriority.Enabled = (em >= EDIT_MODE.EDIT_ORIG_NORM) And bHasCat
        dtpDate.Enabled = (em >= EDIT_MODE.EDIT_ORIG_NORM) And bHasCat
        btnVisNav.Enabled = (em >= EDIT_MODE.EDIT_ALL) And bHasCat
        btnSelectCat.Enabled = (em >= EDIT_MODE.EDIT_ORIG_NORM)
        txtPreviewCode.ReadOnly = (em < EDIT_MODE.EDIT_ALL)
        btnPreviewCode.Enabled = (em >= EDIT_MODE.EDIT_ALL) And (txtPreviewCode.TextLength > 0)
        ' The helper forms get the report's part type when a report exists, and the pt argument
        ' otherwise.
        frmCat.SetMode(em, If(er Is Nothing, pt, er.ptype))
        frmVisNavCat.SetMode(em, If(er Is Nothing, pt, er.ptype))
        ' The parameter shadows the field, so Me is needed to store the mode for the handlers.
        Me.em = em
    End Sub

    Public Sub UpdateView() Implements I_EditControl.UpdateView
        Dim w As Integer

        ' w is one third of the file name box's width less twice its left margin. For example,
        ' Left 8 and Width 308 give (308 - 16) \ 3 = 97. The date is then right-aligned to the
        ' file name box at 8 + 308 - 97 = 219, and priority sits one margin to the right of
        ' version.
        w = (txtFileName.Width - 2 * txtFileName.Left) \ 3
        txtVersion.Width = w
        cmbPriority.Width = w
        dtpDate.Width = w
        txtPreviewCode.Width = w - btnPreviewCode.Width
        dtpDate.Left = txtFileName.Left + txtFileName.Width - w
        cmbPriority.Left = txtVersion.Left + w + txtFileName.Left
        txtPreviewCode.Left = dtpDate.Left
        lblDate.Left = dtpDate.Left
        lblPriority.Left = cmbPriority.Left
        lblPreviewCode.Left = txtPreviewCode.Left
        ' The navigation text box stretches so that its button ends at the priority box's right
        ' edge.
        txtVisNav.Width = cmbPriority.Right - btnVisNav.Width - txtVisNav.Left
        btnVisNav.Left = cmbPriority.Right - btnVisNav.Width
        frmCat.UpdateView()
        frmVisNavCat.UpdateView()
    End Sub

    Event WantFocus()

    ' Validation check, before PartEditor will commit results
    ' and close form
    Public Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate
        ' Runs before the editor commits. It fails when SMAP data is requested but no stream
        ' exists, and otherwise checks and completes the stream, returning False after raising
        ' WantFocus.
        Dim res As Boolean

        res = True
        If (val And PART_TYPE.SMAP) <> 0 AndAlso er.ss Is Nothing Then
            RaiseEvent WantFocus()
            lm.Log(Singleton(Of LRS).Instance("peNoSMAPInfo", "#<peNoSMAPInfo>"), vbExclamation, LogMan.LOG_MODE.FORM Or LogMan.LOG_MODE.ADD Or LogMan.LOG_MODE.OK, Nothing)
            res = False
        ElseIf er.ss IsNot Nothing Then
            ' Pulls pending characteristic edits into the stream first, so that the checks below
            ' see them.
            er.SaveChars()

            Dim MainLang As Language

            MainLang = Settings.DefaultLanguage
            With er.ss
                Dim lang As Language = .nLangID
                Dim ld As Streams.LangData
                Dim lh As LangHeader

                SharedLogBase.lm.FilterLang = lang
                ' When editing in a language other than the default, empty default-language name,
                ' file name, category path and category spec are copied from the current language.
                If lang <> MainLang Then
                    ld = .LD(MainLang)
                    If ld.strPartName.Length = 0 Then ld.strPartName = .LD.strPartName
                    If ld.strPartFileName.Length = 0 Then ld.strPartFileName = .LD.strPartFileName
                    ld = Nothing
                    lh = .LH(MainLang)
                    If lh.strCatPath.Length = 0 Then lh.strCatPath = .LH.strCatPath
                    If lh.strCatSpec.Length = 0 Then lh.strCatSpec = .LH.strCatSpec
                    lh = Nothing
                    ' In EDIT_ALL, every property must have a name in the current language. The
                    ' first blank one runs er.ipm.Check, requests focus and fails validation.
                    If em >= EDIT_MODE.EDIT_ALL Then
                        With .si.pm
                            For i As Integer = 0 To .nPropSum - 1
                                If Len(.strName(lang, i)) = 0 Then
                                    er.ipm.Check()
                                    RaiseEvent WantFocus()
                                    Return False
                                End If
                            Next
                        End With
                        ' GUIDs are assigned before the loop below, which looks properties up by
                        ' guidProp.
                        Try
                            DataGuide.dg.AssignGUIDs(.si, New Base.EmptyLogMan(False), True)
                        Catch exc As Exception
                            RaiseEvent WantFocus()
                            lm.Log(exc, LogMan.LOG_MODE.FORM Or LogMan.LOG_MODE.ADD Or LogMan.LOG_MODE.OK)
                            Return False
                        End Try
                        With .si.pm
                            For i As Integer = 0 To .nPropSum - 1
                                Try
                                    Dim l As Integer

                                    l = 0
                                    Try
                                        l = Len(.strName(MainLang, i))
                                    Catch
                                    End Try
                                    ' l stays 0 when reading the default-language name throws, so
                                    ' that case is treated as a missing name.
                                    If l = 0 Then
                                        Dim p As PropDef

                                        p = New PropDef
                                        p.SmapType = .nPropClass(i)
                                        p.GUIDProp = .guidProp(i)
                                        ' the driver should restore missing properties
                                        p.ID = DBCache.Properties.Find(p)
                                        If p.ID > 0 Then
                                            p = DBCache.Properties(p.ID)
                                        Else
                                            p = DefCharSet.GetProp(p.GUIDProp)
                                        End If
                                        ' With no known property, the current-language name is
                                        ' copied. Otherwise the property's name is read under each
                                        ' language by switching p.Lang, which is then set to
                                        ' Core.DbLanguage.
                                        If p Is Nothing Then
                                            .setName(MainLang, i, .strName(lang, i), False)
                                        Else
                                            p.Lang = lang
                                            .setName(lang, i, p.Name, False)
                                            p.Lang = MainLang
                                            .setName(MainLang, i, p.Name, False)
                                            p.Lang = Core.DbLanguage
                                        End If
                                    End If
                                Catch exc As Exception
                                    ' don't care
                                    .setName(MainLang, i, .strName(lang, i), False)
                                End Try
                            Next
                        End With
                    End If
                End If

                ' Any language with an empty category spec gets the last level of its category
                ' path.
                For Each lng As Language In .si.Langs
                    With .LH(lng)
                        If Len(.strCatSpec) < 1 Then .strCatSpec = .getCatLevels(.getCatLevelSum - 1)
                    End With
                Next
                ' Checks run in order: the property editor first, then the stream itself. Only
                ' when both pass are GUIDs assigned again, for EDIT_ALL in the default language or
                ' when the part GUID is still empty in EDIT_ORIG_NORM or higher.
                If Not er.ipm.Check() Then
                    RaiseEvent WantFocus()
                    res = False
                ElseIf Not .Check Then
                    RaiseEvent WantFocus()
                    res = False
                ElseIf ((em >= EDIT_MODE.EDIT_ALL) And (lang = MainLang)) OrElse ((em >= EDIT_MODE.EDIT_ORIG_NORM) And (AlleVia.Common.Streams.Guids.IsEmptyGuid(.SD.guidPart))) Then
                    Try
                        DataGuide.dg.AssignGUIDs(.si, New Base.EmptyLogMan(False), True)
                    Catch exc As Exception
                        RaiseEvent WantFocus()
                        lm.Log(exc, LogMan.LOG_MODE.FORM Or LogMan.LOG_MODE.ADD Or LogMan.LOG_MODE.OK)
                        Return False
                    End Try
                End If
            End With
        End If
        Return res
    End Function

    ' saves changes, made by user
    Public Sub SaveData() Implements I_EditControl.SaveData
        ' Header fields were already written by the field handlers, so only the helper forms have
        ' anything left to save.
        frmCat.SaveData()
        frmVisNavCat.SaveData()
    End Sub

    ' Allows user to select category
    Public Sub SelectCat()
        ' The matching text box takes focus before the dialog, and the report view is refreshed
        ' only when a category was actually chosen. Errors are logged, not thrown.
        Try
            txtCategory.Focus()
            If frmCat.SelectCat() Then
                er.UpdateView()
            End If
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    ' Allows user to select visual navigation category
    Public Sub SelectVisNav()
        Try
            txtVisNav.Focus()
            If frmVisNavCat.SelectCat() Then
                er.UpdateView()
            End If
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub btnSelectCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectCat.Click
        SelectCat()
    End Sub

    ''' <summary>
    ''' The name is written only when focus leaves the box, not on each keystroke.
    ''' </summary>
    Private Sub txtPartName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPartName.Leave
        If Not txtPartName.ReadOnly AndAlso (er IsNot Nothing) AndAlso (er.ss IsNot Nothing) Then
            Try
                er.ss.LD.strPartName = txtPartName.Text
            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    Private Sub cmbPriority_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPriority.SelectedIndexChanged
        If cmbPriority.Enabled AndAlso (er IsNot Nothing) AndAlso (er.ss IsNot Nothing) Then
            Try
                ' The 0-based list index becomes the 1-based priority: index 0 stores 1, and index
                ' 9 stores 10. The Enabled guard keeps LoadData's own index assignment from
                ' writing back while the combo is locked.
                er.ss.SD.nPriority = cmbPriority.SelectedIndex + 1
            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Parses the entered version, and on a parse error logs it and restores the stored text. A
    ''' first version is stored as is and switches the report to EDIT_ALL. A changed version may
    ''' reload characteristics from the database.
    ''' </summary>
    Private Sub txtVersion_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVersion.Leave
        If Not txtVersion.ReadOnly AndAlso (er IsNot Nothing) AndAlso (er.ss IsNot Nothing) Then
            Dim v As SmapVersion
            Try
                v = New SmapVersion(txtVersion.Text)
            Catch ex As Exception
                SharedLogBase.Log(ex)
                txtVersion.Text = er.ss.SH.strPartVersion
                Exit Sub
            End Try
            Try
                If er.ss.SH.PartVersion Is Nothing Then
                    er.ss.SH.PartVersion = v
                    er.SetMode(EDIT_MODE.EDIT_ALL, er.ptype)
                Else
                    If v.Equals(er.ss.SH.PartVersion) Then
                        Exit Sub
                    End If
                    ' Changing of smap version
                    If em < EDIT_MODE.EDIT_ALL AndAlso er.ss.SH.strPartVersion.Length > 0 Then
                        ' asks user if he wants really change this
                        If MsgBox(Singleton(Of LRS).Instance("peConfirmVersionChange", "#<peConfirmVersionChange>"), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, LogMan.strApp) <> MsgBoxResult.Yes Then
                            txtVersion.Text = er.ss.SH.strPartVersion
                            Exit Sub
                        End If
                    End If
                    ' try to load part
                    Dim catpath As String = TrimSlash(er.ss.LH(Settings.DefaultLanguage).strCatPath)
                    Dim s_id As Integer

                    ' The category is looked up by the default-language path without surrounding
                    ' slashes plus the version's integer form. A negative ID means the combination
                    ' is new, so full editing is allowed.
                    s_id = DBCat.GetCatID_bybranchver(catpath, v.ToInteger())
                    If s_id < 0 Then
                        er.SetMode(EDIT_MODE.EDIT_ALL, er.ptype)
                    Else
                        If MsgBox(Singleton(Of LRS).Instance("peVersionAlreadyInDB", "#<peVersionAlreadyInDB>") & vbCrLf & vbCrLf & v.ToString(), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, LogMan.strApp) <> MsgBoxResult.Yes Then
                            txtVersion.Text = er.ss.SH.strPartVersion
                            Exit Sub
                        End If
                        ' After the user agrees, characteristics come from the existing database
                        ' entry. Each supported language then gets the same category path and an
                        ' empty spec, with per-language errors ignored. Missing file names are
                        ' taken from er.strFilePath, and the mode drops to EDIT_SMAP_NOCHAR.
                        er.LoadCharsFromDB(s_id)
                        With er.ss
                            For Each l As Language In Settings.SupportedLanguages
                                Try
                                    .LH(l).strCatPath = catpath
                                    .LH(l).strCatSpec = ""
                                Catch ex As Exception
                                End Try
                                If Len(.LD(l).strPartFileName) < 1 Then
                                    .LD(l).strPartFileName = GetFileName(er.strFilePath)
                                End If
                            Next
                        End With
                        er.SetMode(EDIT_MODE.EDIT_SMAP_NOCHAR, er.ptype)
                    End If
                    ' The new version is stored in both branches, after any database load.
                    er.ss.SH.PartVersion = v
                End If
                er.UpdateView()
            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    Private Sub dtpDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDate.ValueChanged
        ' As with priority, the Enabled guard stops LoadData's date assignment from writing into a
        ' locked stream.
        If dtpDate.Enabled AndAlso (er IsNot Nothing) AndAlso (er.ss IsNot Nothing) Then
            Try
                er.ss.SH.dtPartDate = dtpDate.Value
            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    Private Sub txtFileName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFileName.DoubleClick
        ' A double-click fills an empty file name from the report's file path, then reloads the
        ' controls to show it. It is ignored without a stream or below EDIT_ORIG_NORM.
        If ((er.ss Is Nothing) Or (em < EDIT_MODE.EDIT_ORIG_NORM)) Then Exit Sub
        Try
            If Len(txtFileName.Text) < 1 Then
                er.ss.LD.strPartFileName = GetFileName(er.strFilePath)
            End If
            LoadData()
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub btnPreviewCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreviewCode.Click
        Try
            Dim fn As New BrowseDialog

            fn.Title = Singleton(Of LRS).Instance("peSelectPreview", "#<peSelectPreview>")
            fn.Filter = Singleton(Of LRS).Instance("peDrawings", "#<peDrawings>")
            If fn.ShowDialog(BROWSE_STYLE.OPEN_DIALOG, FindForm) = DialogResult.OK Then
                Dim s As String

                ' The chosen drawing is copied to Previews2 under the standard folder, named after
                ' the preview code. For example, code ABC becomes Previews2\ABC_1.dxf. An existing
                ' file is overwritten only after the user confirms.
                s = BuildPath(Settings.StandardFolder, "Previews2")
                s = BuildPath(s, txtPreviewCode.Text & "_1.dxf")
                If FileExists(s) Then
                    If MsgBox(Singleton(Of LRS).Instance("pePreviewOverwrite", "#<pePreviewOverwrite>"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, LogMan.strApp) <> MsgBoxResult.Yes Then Exit Sub
                End If
                Copy(fn.FileName, s, True)
            End If
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub btnVisNav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVisNav.Click
        SelectVisNav()
    End Sub

    Private Sub txtVersion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtVersion.KeyPress
        ' Enter commits the version just as leaving the box does. A later Leave then finds the
        ' stored version equal and returns early.
        If e.KeyChar = vbCr Then
            txtVersion_Leave(sender, e)
        End If
    End Sub

    Private Sub ctrEditStreamHeader_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps the category button the same height as its text box.
        btnSelectCat.Height = txtCategory.Height
    End Sub

    Private Sub er_RejectChanges() Handles er.RejectChanges
        ' Discards pending navigation category and category-version alias changes when the report
        ' rejects its edits.
        Base.VisNavHelper.RejectChanges()
        Base.CatVerAlias.RejectChanges()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Singleton(Of LRS).Instance.Load(lrEditStreamHeader)
        ' The helper forms are created here, before Report can be set, because the Report setter
        ' uses them.
        frmCat = New frmCategory(FindForm)
        frmVisNavCat = New frmVisNav(FindForm)
        ' The list holds one entry per priority from MIN_PRIORITY upward, matching LoadData's
        ' index mapping. If a display string cannot be built, a localized label followed by the
        ' number is used.
        For i As Integer = StreamData.MIN_PRIORITY To StreamData.MAX_PRIORITY
            Try
                cmbPriority.Items.Add(Document.PriorityDisp.PriorityStr(i))
            Catch ex As Exception
                cmbPriority.Items.Add(Singleton(Of LRS).Instance("strPriority", "#<strPriority>") & " " & i)
            End Try
        Next
        btnPreviewCode.ToolTipText = Singleton(Of LRS).Instance("peSelectPreview", "#<peSelectPreview>")
    End Sub

    Private Sub txtPreviewCode_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPreviewCode.Leave
        ' An empty preview code is stored without validation. A non-empty one must pass
        ' ValidatePathPart; if it fails, a localized message with the error is logged and the
        ' stored code is restored.
        If Not txtPreviewCode.ReadOnly AndAlso (er IsNot Nothing) AndAlso (er.ss IsNot Nothing) Then
            Try
                If txtPreviewCode.TextLength > 0 Then
                    ValidatePathPart(txtPreviewCode.Text, Language.English, 0, 1, True)
                End If
                er.ss.SH.strPreviewCode = txtPreviewCode.Text
            Catch ex As Exception
                SharedLogBase.Log(Singleton(Of LRS).Instance("peInvalidPreviewCode", "#<peInvalidPreviewCode>") & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, LogMan.LOG_MODE.FORM Or LogMan.LOG_MODE.ADD Or LogMan.LOG_MODE.OK)
                txtPreviewCode.Text = er.ss.SH.strPreviewCode
            End Try
        End If
    End Sub

    Private Sub txtPreviewCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPreviewCode.TextChanged
        ' Applies the same rule as SetMode, so the preview button follows the text as it is typed.
        btnPreviewCode.Enabled = (em >= EDIT_MODE.EDIT_ALL) And (txtPreviewCode.TextLength > 0)
    End Sub
End Class
