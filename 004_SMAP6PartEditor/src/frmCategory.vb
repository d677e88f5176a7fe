' Modal dialog that lets the user pick or create a category in a tree and write the choice into
' the edited stream's headers. The host sets Report, calls LoadData to bind the tree to the
' report's categories, then calls SelectCat, which preselects the stream's current category and
' shows the dialog. Tree selection events fill shared form state: per-language path and
' specification collections, GUID, catalog, part version, category ID and edit mode. On OK that
' state is copied into the stream's SH, LH and LD headers, and characteristics are loaded when the
' category changed. The bCodeChange flag stops the editors from writing back while those events
' fill them.
Imports SMAP6.Base
Imports SMAP6.Document
Imports SMAP6.Controls
Imports AlleVia.Common.Streams
Imports AlleVia.Common

Partial Class frmCategory
    Inherits System.Windows.Forms.Form
    Implements I_EditControl
    ''' <summary>
    ''' Owner passed to ShowDialog in SelectCat; its TopMost value is copied in the constructor.
    ''' </summary>
    Private m_parent As Form
    ''' <summary>
    ''' Sits between er.cats and the tree: LoadData makes the categories its source and it becomes
    ''' the tree's source.
    ''' </summary>
    Private repCat As TableReportCat
    ''' <summary>
    ''' Category path per language, keyed by the language name; rebuilt by
    ''' tvwCat_EndCategorySelected and read by btnOK_Click.
    ''' </summary>
    Private colCatPath As Collection
    ''' <summary>
    ''' Specification per language, keyed by "@" plus the language name; every lookup must add the
    ''' same prefix.
    ''' </summary>
    Private colCatSpec As Collection
    Private guidCat As String = AlleVia.Common.Streams.Guids.EMPTY_GUID
    Private nCatalogID As CATALOG_ID
    ''' <summary>
    ''' ID of the last end category shown; negative for nodes not taken from er.cats, and only
    ''' values of zero or more are used to load characteristics from the database.
    ''' </summary>
    Private id_cat As Integer
    ''' <summary>
    ''' Part version to write on OK; -1 for editable nodes, meaning the stream's version is kept or
    ''' defaulted to 1.0.
    ''' </summary>
    Private nPartVer As Integer


    Public Sub New()
        MyBase.New()
        'Hier wird der Designercode aufgerufen.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New()
        'Hier wird der Designercode aufgerufen.
        InitializeComponent()
        ' Captions come from the localized resource lookup, with the "#<key>" form as the fallback
        ' text.
        cmdNew.Text = Singleton(Of LRS).Instance("strPEAdd", "#<strPEAdd>")
        cmdDelete.Text = Singleton(Of LRS).Instance("peRemove", "#<peRemove>")
        cmdRename.Text = Singleton(Of LRS).Instance("peRename", "#<peRename>")
        ctmCategory.Text = Singleton(Of LRS).Instance("strCategory", "#<strCategory>")
        ' The norm list is filled in NORM_ID order 0 to 19, so a combo index equals a NORM_ID
        ' value; the code relies on this when it sets SelectedIndex from node.Norm and writes
        ' SelectedIndex to SH.nNormID.
        For i% = 0 To 19
            cmbNorm.Items.Add(StreamHeader.NormToString(CType(i%, NORM_ID)))
        Next
        cmbNorm.SelectedIndex = 0
        m_parent = parent
        If Not parent Is Nothing Then Me.TopMost = parent.TopMost

        repCat = New TableReportCat
        SMAP6.Base.FormSet.GetSet(Me, "PartEditor")

    End Sub

    'Hilfsfunktionen zum Verändern von Nodes
    Private Sub SetNodeByHeader(ByVal n As CatNode)
        ' Does nothing before a stream exists, so the node keeps the values it was built with.
        If er.ss Is Nothing Then Return
        With er.ss.SH
            n.Catalog = .nCatalogID
            n.Norm = .nNormID
            n.nPartVersion = .PartVersion.ToInteger
            n.VNC = .strVisNavCat
        End With
    End Sub
    ''' <summary>
    ''' Form-wide counter for default names; it is never reset, so numbering keeps rising across
    ''' additions.
    ''' </summary>
    Dim nNewNodes As Integer = 0
    Public Function SelectCat() As Boolean
        Try
            If Not er.ss Is Nothing Then
                ' The tree returns a node for any path given, so a path missing from the catalog
                ' yields a node with a negative ID that is filled from the stream headers below.
                Dim node = tvwCat.SelectNode(FileServer.TrimSlash(er.ss.LH.strCatPath), True) 'Gibt _jeder_ übergebene Pfad als Node zurück.
                If Not node Is Nothing Then
                    If node.ID < 0 Then
                        SetNodeByHeader(node)
                        node.catGUID = er.ss.SH.guidCat
                        node.Specification = er.ss.LH.strCatSpec
                        tvwCat_EndCategorySelected(node)
                    End If
                End If
            Else

                ' An empty tree throws on Nodes(0), which leaves nothing selected.
                Try : tvwCat.SelectedNode = tvwCat.Nodes(0) : Catch ex As Exception : tvwCat.SelectedNode = Nothing : End Try
            End If
        Catch ex As Exception
        End Try

        Try
            tvwCat.Visible = True
            ' Returns True only when OK set the result; on an exception the error is logged and
            ' the function returns False by default.
            Return Me.ShowDialog(m_parent) = DialogResult.OK
        Catch ex As Exception
            Base.SharedLogBase.Log(ex)
        End Try
    End Function

    Private Sub AddCategory(ByVal ParentNode As CatNode)
        Try
            ' Ends a pending label edit on the parent without cancelling it, so its typed text is
            ' in place before sibling names are compared.
            If Not ParentNode Is Nothing AndAlso ParentNode.IsEditing Then
                ParentNode.EndEdit(False)
                tvwCat.Refresh()
            End If

            Dim sNewNodeName As String
            Dim bNameExists As Boolean
            Dim coll As System.Windows.Forms.TreeNodeCollection

            ' Finds a free default name among the siblings, ignoring case: with the counter at 0
            ' and "New Category 1" already present, the first try fails and the loop settles on "…
            ' 2".
            Do
                nNewNodes += 1
                sNewNodeName = Singleton(Of LRS).Instance("strNewCategory", "#<strNewCategory>") & " " & nNewNodes
                bNameExists = False
                If ParentNode Is Nothing Then
                    coll = tvwCat.Nodes
                Else
                    coll = ParentNode.Nodes
                End If
                For Each Node As CatNode In coll
                    If Node.Text.ToUpper = sNewNodeName.ToUpper Then
                        bNameExists = True
                        Exit For
                    End If
                Next
            Loop While bNameExists

            'Kategorie erzeugen
            Dim n As New CatNode(sNewNodeName, "", -1, AlleVia.Common.Streams.Guids.EMPTY_GUID, 0, 0, 0)
            n.Tag = "my"
            n.ForeColor = Color.Green
            SetNodeByHeader(n)
            'In Collection einhängen
            If ParentNode Is Nothing Then
                tvwCat.Nodes.Add(n)
            Else
                ParentNode.Nodes.Add(n)
                ' The parent now has a child, so it stops being an end category and loses its
                ' specification.
                ParentNode.Specification = ""
            End If
            tvwCat.Refresh()
            tvwCat.SelectedNode = n
            ' The new node goes straight into label edit so the user can replace the default name.
            EditCategory(n)
        Catch ex As Exception
            Base.SharedLogBase.Log(Singleton(Of LRS).Instance("peCannotAddCategory", "#<peCannotAddCategory>") & vbCrLf & vbCrLf & "[" & ex.ToString & "]", MsgBoxStyle.Critical, CType(15, Base.LogMan.LOG_MODE))
        End Try

    End Sub

    Private Sub DeleteCategory(ByVal Node As System.Windows.Forms.TreeNode)
        If Not Node Is Nothing Then
            Try
                'Aktuellen Node entfernen
                tvwCat.Nodes.Remove(Node)
                ' Refreshes the editors and buttons for whatever node is now selected, or for no
                ' selection.
                UpdateView()
            Catch ex As Exception
                Base.SharedLogBase.Log(Singleton(Of LRS).Instance("peCannotDeleteCategory", "#<peCannotDeleteCategory>") & vbCrLf & vbCrLf & "[" & ex.ToString & "]", MsgBoxStyle.Critical, CType(15, Base.LogMan.LOG_MODE))
            End Try
        End If
    End Sub

    Private Sub EditCategory(ByVal Node As System.Windows.Forms.TreeNode)
        If Not Node Is Nothing Then
            Try
                tvwCat.Refresh()
                ' Label editing stays off outside this path; tvwCat_AfterLabelEdit turns it off
                ' again once a name is accepted.
                tvwCat.LabelEdit = True
                tvwCat.SelectedNode = Node
                tvwCat.Refresh()
                Node.BeginEdit()
                tvwCat.Refresh()
            Catch ex As Exception
                Base.SharedLogBase.Log(Singleton(Of LRS).Instance("peCannotEditCategory", "#<peCannotEditCategory>") & vbCrLf & vbCrLf & "[" & ex.ToString & "]", MsgBoxStyle.Critical, CType(15, Base.LogMan.LOG_MODE))
            End Try
        End If
    End Sub

    Private Sub frmCategory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SMAP6.Base.FormSet.GetFormLocation(Me, "PartEditor")
        tvwCat.Focus()
    End Sub

    Private Sub frmCategory_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SMAP6.Base.FormSet.SaveSet(Me, "PartEditor")
    End Sub


    Private Sub tvwCat_ParentCategorySelected(ByVal cnode As SMAP6.Base.CatNode) Handles tvwCat.ParentCategorySelected
        btnOK.Enabled = False
        ' Holds back the change handlers while the editors are reset below.
        bCodeChange = True


        txtSpecification.Text = ""
        ' A parent category has no specification or norm of its own, so the editors are cleared
        ' and locked, OK is blocked and only adding a child stays possible.
        cmbNorm.SelectedIndex = 0

        txtSpecification.ReadOnly = True
        cmbNorm.Enabled = False
        bCodeChange = False

        cmdRename.Enabled = False
        cmdDelete.Enabled = False
        cmdNew.Enabled = True
    End Sub

    Private Sub tvwCat_EndCategorySelected(ByVal cnode As SMAP6.Base.CatNode) Handles tvwCat.EndCategorySelected
        Try
            ' Without a loaded report and category list, nothing can be filled in.
            If er Is Nothing OrElse er.cats Is Nothing Then Return
            btnOK.Enabled = True

            Dim node As SMAP6.Base.CatNode = cnode
            bCodeChange = True

            colCatPath = New Collection
            colCatSpec = New Collection

            ' Catalog nodes give path and specification in every supported language; nodes with a
            ' negative ID only give the tree path and their own text in the loaded language.
            If node.ID >= 0 Then
                Dim c = DirectCast(er.cats.Item(node.ID), Category)
                c.GetML()
                For Each lang As Language In Settings.SupportedLanguages
                    c.Lang = lang
                    colCatPath.Add(c.Branch, lang.ToString)
                    colCatSpec.Add(c.Specification, "@" & lang.ToString)

                Next
                strVNC = c.Navigation
                ' A navigation value of "#" is stored as empty.
                If strVNC = "#" Then strVNC = ""
            Else
                colCatPath.Add(node.FullPath, er.cats.LoadedLang.ToString)
                colCatSpec.Add(node.Specification, "@" & er.cats.LoadedLang.ToString)
                strVNC = node.VNC

            End If
            Try
                ' Shows the loaded language's specification and falls back to the node's own text
                ' if that key is missing.
                txtSpecification.Text = colCatSpec.Item("@" & er.cats.LoadedLang.ToString)
            Catch ex As Exception
                txtSpecification.Text = node.Specification
            End Try

            cmbNorm.SelectedIndex = node.Norm
            guidCat = node.catGUID
            nCatalogID = node.Catalog
            bCodeChange = False

            ' Only nodes carrying a Tag, such as those made by AddCategory, can be edited,
            ' renamed, deleted or given children.
            Dim canEdit As Boolean = (node.Tag IsNot Nothing)
            txtSpecification.ReadOnly = Not canEdit
            cmbNorm.Enabled = canEdit
            If canEdit Then
                nPartVer = -1
            Else
                nPartVer = node.nPartVersion
            End If
            cmdRename.Enabled = canEdit
            cmdDelete.Enabled = canEdit
            cmdNew.Enabled = canEdit

            ' Editable nodes switch the editor to EDIT_ALL and catalog nodes to EDIT_SMAP_NOCHAR;
            ' btnOK_Click passes this mode to er.SetMode.
            em = IIf(canEdit, EDIT_MODE.EDIT_ALL, EDIT_MODE.EDIT_SMAP_NOCHAR)

            id_cat = node.ID

            node = Nothing
        Catch ex As Exception
            Base.SharedLogBase.Log(ex)
        End Try
    End Sub


    Private Sub tvwCat_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvwCat.AfterLabelEdit
        Try
            ' Remembered so cmdNew_Click can restore the selection if the edit leaves none.
            lastEdited = e.Node
            ' A Nothing label means the text was left unchanged; LabelEdit then stays on.
            If e.Label Is Nothing Then
                Return
            End If

            Dim nodes As System.Windows.Forms.TreeNodeCollection
            If e.Node.Parent Is Nothing Then
                nodes = DirectCast(sender, System.Windows.Forms.TreeView).Nodes
            Else
                nodes = e.Node.Parent.Nodes
            End If
            ' This flag is True while the name is acceptable; empty or blank names, names holding
            ' the category separator and names matching a sibling (ignoring case) set it False.
            Dim DoNotSave As Boolean = True
            If Len(Trim(e.Label)) < 1 Then
                DoNotSave = False
            ElseIf e.Label.IndexOf(SMAPInfo.CATEGORY_SEPARATOR) >= 0 Then
                DoNotSave = False
            End If
            For Each Node As System.Windows.Forms.TreeNode In nodes
                If Node.Text.ToUpper = e.Label.ToUpper And Node IsNot e.Node Then
                    DoNotSave = False
                    Exit For
                End If
            Next
            If Not DoNotSave Then
                MsgBox(Singleton(Of LRS).Instance("peInvalidCategoryName", "#<peInvalidCategoryName>") & vbCrLf & vbCrLf & "'" & e.Label & "'", MsgBoxStyle.Exclamation, Base.LogMan.strApp)
                ' Cancelling restores the old text and keeps label editing on.
                e.CancelEdit = True
                Return
            End If
        Catch ex As Exception

        End Try
        ' Only an accepted name reaches this point and ends label editing.
        tvwCat.LabelEdit = False 'Property aufheben
        'MOD 1806-420: Änderung durchlassen
    End Sub

    Private bCodeChange As Boolean = False
    Private lastEdited As CatNode = Nothing

    Private Sub txtSpecification_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecification.TextChanged
        ' Skips updates made by code, so filling the box never writes back into the node.
        If bCodeChange Then Exit Sub
        Try
            If Not CType(sender, TextBox).ReadOnly Then
                tvwCat.SelectedNode.Specification = txtSpecification.Text
                ' The typed text replaces all specifications with one entry for the loaded
                ' language; when the category path is written on OK, every language falls back to
                ' this entry.
                colCatSpec = New Collection
                colCatSpec.Add(txtSpecification.Text, "@" & er.cats.LoadedLang.ToString)
            End If
        Catch ex As Exception
            'Durchstarten.
        End Try
    End Sub

    Private Sub cmbNorm_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNorm.SelectedIndexChanged
        If bCodeChange Then Exit Sub
        ' Index -1 occurs while the list is cleared or nothing is chosen, and is not a valid norm.
        If cmbNorm.SelectedIndex < 0 Then Exit Sub
        Try
            If CType(sender, ComboBox).Enabled Then
                tvwCat.SelectedNode.Norm = CType(cmbNorm.SelectedIndex, NORM_ID)
            End If
        Catch ex As Exception
            'Durchstarten.
        End Try
    End Sub

    Private Sub tvwCat_NoNodeSelected() Handles tvwCat.NoNodeSelected
        tvwCat_ParentCategorySelected(Nothing)
    End Sub
    Private Sub tvwCat_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwCat.MouseUp
        ' Is Nothing when the click lands on empty space.
        Dim tn As CatNode = tvwCat.GetNodeAt(e.X, e.Y)

        Try
            If Not tn Is tvwCat.SelectedNode Then
                ' Resets the colors of the node that loses the selection.
                tvwCat.SelectedNode.BackColor = Color.White
                tvwCat.SelectedNode.ForeColor = Color.Black
            End If
        Catch ex As Exception

        End Try

        tvwCat.SelectedNode = tn

        ' A click on empty space clears this flag, which makes tvwCat_SelectedNodeChanged keep the
        ' selection empty.
        bNodeSelected = Not tn Is Nothing

    End Sub
    Private bNodeSelected As Boolean = True
    Private Sub tvwCat_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCat.SelectedNodeChanged
        If Not bNodeSelected Then tvwCat.SelectedNode = Nothing
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdNew.Click
        ' Re-enables selection so the node chosen below is kept.
        bNodeSelected = True

        If tvwCat.LabelEdit Then
            tvwCat.LabelEdit = False
            ' Ending the label edit can clear the selection, so the last edited node is reselected
            ' as the parent of the new category.
            If tvwCat.SelectedNode Is Nothing Then tvwCat.SelectedNode = lastEdited
        End If

        AddCategory(tvwCat.SelectedNode)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdDelete.Click
        DeleteCategory(tvwCat.SelectedNode)
    End Sub

    Private Sub cmdRename_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles cmdRename.Click
        EditCategory(tvwCat.SelectedNode)
    End Sub


    Dim strVNC As String
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Rebuilds the collections from the selected node so that edits made since it was selected
        ' are included.
        If Not tvwCat.SelectedNode Is Nothing Then tvwCat_EndCategorySelected(tvwCat.SelectedNode)

        If er.ss Is Nothing Then
            ' With no stream yet, one is made in the catalog's loaded language, so the first path
            ' lookup below finds a match.
            er.CreateStream()
            er.ss.SetLangID(er.cats.LoadedLang)
        End If
        With er.ss
            Dim strCatPath As String
            Try
                ' The stream's language is tried first, then the default language, then the loaded language.
                strCatPath = colCatPath.Item(.nLangID.ToString)
            Catch ex As Exception
                Try
                    strCatPath = colCatPath.Item(Settings.DefaultLanguage.ToString)
                Catch ex2 As Exception
                    strCatPath = colCatPath.Item(er.cats.LoadedLang.ToString)
                End Try
            End Try
            ' A new path or a changed part version brings characteristics: catalog categories load
            ' theirs from the database by ID, otherwise the part type's standard set is added when
            ' none exist, and a single empty item is made when there are still none.
            If .LH.strCatPath.ToUpper <> strCatPath.ToUpper Or .SH.PartVersion.ToInteger <> nPartVer Then
                If em = EDIT_MODE.EDIT_SMAP_NOCHAR And id_cat >= 0 Then
                    er.LoadCharsFromDB(id_cat)
                Else
                    If er.ipm.nPropSum < 1 And er.PartType.Length > 0 Then
                        For Each kw In StdCodeHelper.GetChars(er.PartType)
                            Dim p As Base.I_SMAPProperty = DefCharSet.GetProp(kw)
                            er.AddChar(p)
                        Next
                        er.LoadChars()
                    End If
                    If er.ipm.nPropSum < 1 Then
                        er.colCharItems = New Collection
                        Dim it = er.ipm.NewItem(.iPart, .nLangID)
                        er.colCharItems.Add(it, it.iProp.ToString)
                        er.LoadCharItem(it, False)
                    End If

                End If
            End If

            ' The path is written for the stream's own languages first, then for any other
            ' supported language; a missing language falls back to the loaded language's text.
            If .LH.strCatPath.ToUpper <> strCatPath.ToUpper Then
                'Angehängte Sprachen ermitteln
                Dim oLangs As New ArrayList()
                For Each langID As Language In .si.Langs
                    oLangs.Add(langID)
                Next
                For Each langID As Language In Settings.SupportedLanguages
                    If Not oLangs.Contains(langID) Then oLangs.Add(langID)
                Next
                For Each langID As Language In oLangs
                    Try
                        .LH(langID).strCatPath = colCatPath.Item(langID.ToString)
                    Catch ex As Exception
                        Try
                            .LH(langID).strCatPath = colCatPath.Item(er.cats.LoadedLang.ToString)
                        Catch ex2 As Exception
                        End Try
                    End Try

                    Try
                        .LH(langID).strCatSpec = colCatSpec.Item("@" & langID.ToString)
                    Catch ex As Exception
                        Try
                            .LH(langID).strCatSpec = colCatSpec.Item("@" & er.cats.LoadedLang.ToString)
                        Catch ex2 As Exception
                        End Try
                    End Try
                    ' Each language without a part file name gets the file name from
                    ' er.strFilePath.
                    If Len(.LD(langID).strPartFileName) < 1 Then
                        .LD(langID).strPartFileName = FileServer.GetFileName(er.strFilePath)
                    End If
                Next
            End If
            .SH.nNormID = cmbNorm.SelectedIndex
            .SH.nCatalogID = nCatalogID
            .SH.guidCat = guidCat
            .SH.strVisNavCat = strVNC
            ' A catalog node's version replaces the stream's; for editable nodes (-1) the version
            ' is kept, or set to 1.0 when none exists yet.
            If nPartVer >= 0 Then .SH.PartVersion = New SmapVersion(nPartVer) Else If .SH.PartVersion Is Nothing Then .SH.PartVersion = New SmapVersion(1, 0)
        End With

        ' Hiding with OK ends ShowDialog in SelectCat; header listeners are notified only after
        ' the headers are complete.
        er.SetMode(em, er.ptype)
        Me.DialogResult = DialogResult.OK
        Me.Hide()
        er.OnHeaderChanged()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Report() As EditReport Implements I_EditControl.Report
        Get
            Return er
        End Get
        Set(ByVal Value As EditReport)
            er = Value
        End Set
    End Property
    ''' <summary>
    ''' Report owned by the host; nearly every handler dereferences it, so it must be set before
    ''' LoadData or SelectCat.
    ''' </summary>
    Protected er As EditReport
    Public em As EDIT_MODE = EDIT_MODE.EDIT_SMAP_NOCHAR

    ''' <summary>
    ''' Only the mode is kept; the part type is not used.
    ''' </summary>
    Public Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
        Me.em = em
    End Sub

    Public Sub UpdateView() Implements I_EditControl.UpdateView
        Dim node = tvwCat.SelectedNode
        If node Is Nothing Then
            tvwCat_NoNodeSelected()
        ElseIf node.Nodes.Count = 0 Or node.ID > 0 Then
            tvwCat_EndCategorySelected(node)
        Else
            tvwCat_ParentCategorySelected(node)
        End If
    End Sub

    Public Function Validate(ByVal val As PART_TYPE, ByVal lm As SMAP6.Base.LogMan) As Boolean Implements I_EditControl.Validate
        Return True
    End Function

    Public Sub LoadData() Implements I_EditControl.LoadData
        ' Binds only once, so later calls keep the existing binding.
        If repCat.DataSource Is Nothing Then repCat.DataSource = er.cats
        If tvwCat.DataSource Is Nothing Then tvwCat.DataSource = repCat

    End Sub

    Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
        Get
            Return False
        End Get
    End Property

    Public Sub SaveData() Implements I_EditControl.SaveData
    End Sub
End Class
