Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Document

Namespace Controls
    ''' <summary>
    ''' Visual navigation: one level of a navigation report (VisNavReport) at a time, its nodes as
    ''' pictures; a node with children opens its level on double click, Level up / Top level go
    ''' back. The norms menu chooses the norms whose nodes are shown. currVNC is the code of the
    ''' level shown ("" the top level).
    ''' </summary>
    Partial Public Class VisNavControl
        ''' <summary>
        ''' Raised by OnSelectedNodeChanged after each Rebind and on each selection change in the
        ''' list.
        ''' </summary>
        Public Event SelectedVisualNodeChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Changed through OpenLevel or the SelectedVisualNode setter, and read by LevelNode, the
        ''' Level up button and SetLevelMenu.
        ''' </summary>
        Protected currVNC As String = String.Empty
        Private WithEvents m_Report As VisNavReport
        ''' <summary>
        ''' Rebuilt by SetLevelMenu on each Rebind.
        ''' </summary>
        Private ReadOnly cmLevels As New ContextMenu

        Public Sub New()
            InitializeComponent()
            btnLevelUp.ToolTipText = Singleton(Of LRS).Instance("strLevelUp", "Level up")
            btnLevelTop.ToolTipText = Singleton(Of LRS).Instance("strLevelTop", "Top level")
            ' The toggle shows cmNorms, which SetNormMenu refills on each Rebind.
            ddcNorms.Menu = cmNorms
            lvLevel.ContextMenu = cmLevels
        End Sub

        <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property DataSource As VisNavReport
            Get
                Return m_Report
            End Get
            Set(value As VisNavReport)
                m_Report = value
                ' dvNorm follows the new report's norm table. currVNC is kept, so the new report
                ' opens at the same level code.
                dvNorm.Table = If(value Is Nothing, Nothing, value.Norm)
                Rebind()
            End Set
        End Property

        ''' <summary>The row of the level shown: the top row, or the path node of currVNC.</summary>
        Protected ReadOnly Property LevelNode As VisNavSet.VisualNodeRow
            Get
                If m_Report Is Nothing Then Return Nothing
                If String.IsNullOrEmpty(currVNC) Then Return m_Report.RootVisualNode
                ' Only the row whose version equals GUIDVer.EMPTY's version is found; LevelNode is
                ' Nothing when that code has no such row.
                Return m_Report.VisualNode.FindByVNCVersion(currVNC, GUIDVer.EMPTY.Version.ToInteger)
            End Get
        End Property

        ''' <summary>Shows the nodes of the current level again (from the report as it is).</summary>
        Public Sub Rebind()
            lvLevel.BeginUpdate()
            Try
                ' Both lists are cleared together so that image indexes start at 0 in step with
                ' the items.
                lvLevel.Items.Clear()
                imView.Images.Clear()
                ' This guards against a derived class setting currVNC to Nothing, since its Length
                ' is read below.
                If currVNC Is Nothing Then currVNC = String.Empty
                txNavig.Text = currVNC
                ' With no report the list stays empty, but the buttons, menus and event below
                ' still update.
                For Each row As VisNavSet.VisualNodeRow In If(m_Report Is Nothing, New VisNavSet.VisualNodeRow() {}, m_Report.GetSortedChildNodes(LevelNode))
                    Dim item As New ListViewItem(NodeText(row))
                    item.Tag = row
                    Dim bmp As Image = VisNavReport.GetNodeBitmap(row)
                    ' A node without its own picture takes the first background image; with no
                    ' such image it shows none.
                    If bmp Is Nothing AndAlso imBackground.Images.Count > 0 Then bmp = imBackground.Images(0)
                    If bmp IsNot Nothing Then
                        imView.Images.Add(bmp)
                        ' Each item adds its own image entry, so the index is the entry just
                        ' added.
                        item.ImageIndex = imView.Images.Count - 1
                    End If
                    lvLevel.Items.Add(item)
                Next
            Finally
                lvLevel.EndUpdate()
            End Try
            ' At the top level (empty code) both buttons are disabled, so neither can ask for the
            ' parent of "".
            btnLevelUp.Enabled = currVNC.Length > 0
            btnLevelTop.Enabled = currVNC.Length > 0
            SetNormMenu()
            SetLevelMenu()
            ' Raised on every rebind, because clearing the items also cleared the selection.
            OnSelectedNodeChanged(EventArgs.Empty)
        End Sub

        Private Shared Function NodeText(ByVal row As VisNavSet.VisualNodeRow) As String
            Dim s As String = Nothing
            Try
                ' An exception while reading LangDesc is swallowed, and the code falls back to the
                ' helper's text for the code and then to the code itself.
                s = row.LangDesc
            Catch ex As Exception
            End Try
            If String.IsNullOrEmpty(s) Then s = VisNavHelper.GetNodeText(row.VNC)
            If String.IsNullOrEmpty(s) Then s = row.VNC
            Return s
        End Function

        ''' <summary>The node selected in the level shown; setting a node of another level opens that level.</summary>
        <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property SelectedVisualNode As VisNavSet.VisualNodeRow
            Get
                If lvLevel.SelectedItems.Count = 0 Then Return Nothing
                Return TryCast(lvLevel.SelectedItems(0).Tag, VisNavSet.VisualNodeRow)
            End Get
            Set(value As VisNavSet.VisualNodeRow)
                ' The selection is cleared first, so Nothing or a detached or deleted row leaves
                ' nothing selected.
                lvLevel.SelectedItems.Clear()
                If value Is Nothing OrElse value.RowState = DataRowState.Detached OrElse value.RowState = DataRowState.Deleted Then Return
                Dim item As ListViewItem = FindItem(value)
                If item Is Nothing Then
                    ' A row not shown opens its parent's level and is searched again. If it is
                    ' still missing, nothing is selected, but the level stays changed.
                    currVNC = VisNavHelper.GetNodeParent(value.VNC)
                    Rebind()
                    item = FindItem(value)
                End If
                If item Is Nothing Then Return
                item.Selected = True
                item.Focused = True
                item.EnsureVisible()
            End Set
        End Property

        Private Function FindItem(ByVal row As VisNavSet.VisualNodeRow) As ListViewItem
            For Each item As ListViewItem In lvLevel.Items
                Dim r As VisNavSet.VisualNodeRow = CType(item.Tag, VisNavSet.VisualNodeRow)
                ' Matching on code and version as well finds a row that was reloaded as a new
                ' object.
                If r Is row OrElse (r.VNC = row.VNC AndAlso r.Version = row.Version) Then Return item
            Next
            Return Nothing
        End Function

        Protected Overridable Sub OnSelectedNodeChanged(ByVal e As EventArgs)
            RaiseEvent SelectedVisualNodeChanged(Me, e)
        End Sub

        ''' <summary>
        ''' This is an empty hook for derived classes; with it, an edited label changes only the
        ''' list text.
        ''' </summary>
        Protected Overridable Sub OnBeforeLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs)
        End Sub

        Protected Overridable Sub OnAfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs)
        End Sub

        ''' <summary>The context menu of the level: the levels above it, to go back to one.</summary>
        Protected Overridable Sub SetLevelMenu()
            cmLevels.MenuItems.Clear()
            Dim vnc As String = currVNC
            ' Each pass moves one level up, so the items run from the parent level to "Top level",
            ' which comes last. At the top level the menu is empty.
            Do While vnc.Length > 0
                vnc = VisNavHelper.GetNodeParent(vnc)
                ' The copy is declared inside the loop so each item's handler opens its own level,
                ' not the last value of vnc.
                Dim target As String = vnc
                Dim text As String = If(target.Length = 0, Singleton(Of LRS).Instance("strLevelTop", "Top level"), VisNavHelper.GetNodeText(target))
                cmLevels.MenuItems.Add(text, Sub() OpenLevel(target))
            Loop
        End Sub

        ''' <summary>The norms menu: one checked item per norm in use; unchecking hides that norm's nodes.</summary>
        Private Sub SetNormMenu()
            cmNorms.MenuItems.Clear()
            For Each drv As DataRowView In dvNorm
                Dim norm As VisNavSet.NormRow = CType(drv.Row, VisNavSet.NormRow)
                ' Norms that are not valid get no item.
                If Not norm.IsValid Then Continue For
                Dim mi As MenuItem = cmNorms.MenuItems.Add(norm.Name, New EventHandler(Sub(s, e)
                                                                                          ' The item is not rechecked here; its check mark
                                                                                          ' comes from IsSelected when SetNormMenu next runs.
                                                                                          norm.IsSelected = Not norm.IsSelected
                                                                                          m_Report.Rebind()
                                                                                      End Sub))
                mi.Checked = norm.IsSelected
            Next
            ' With no valid norm the toggle is disabled.
            ddcNorms.DropDown.Enabled = cmNorms.MenuItems.Count > 0
        End Sub

        Protected Sub OpenLevel(ByVal vnc As String)
            ' Any code is accepted; an unknown code makes LevelNode Nothing.
            currVNC = vnc
            Rebind()
        End Sub

        Private Sub m_Report_ReportDataChanged(ByVal sender As Object) Handles m_Report.ReportDataChanged
            Rebind()
        End Sub

        Private Sub lvLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvLevel.SelectedIndexChanged
            OnSelectedNodeChanged(e)
        End Sub

        Private Sub lvLevel_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) Handles lvLevel.ItemActivate
            Dim row As VisNavSet.VisualNodeRow = SelectedVisualNode
            ' Only a node with child rows opens; activating a leaf does nothing here.
            If row IsNot Nothing AndAlso row.GetVisualNodeRows.Length > 0 Then OpenLevel(row.VNC)
        End Sub

        Private Sub lvLevel_BeforeLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvLevel.BeforeLabelEdit
            OnBeforeLabelEdit(sender, e)
        End Sub

        Private Sub lvLevel_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles lvLevel.AfterLabelEdit
            OnAfterLabelEdit(sender, e)
        End Sub

        Private Sub btnLevelUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLevelUp.Click
            OpenLevel(VisNavHelper.GetNodeParent(currVNC))
        End Sub

        Private Sub btnLevelTop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLevelTop.Click
            OpenLevel(String.Empty)
        End Sub
    End Class
End Namespace

Namespace Controls
    ''' <summary>The picture list of a navigation level; EditLabel renames the selected node.</summary>
    Public Class LevelListView
        Inherits ListView

        Public Sub EditLabel()
            ' Editing starts only when LabelEdit is on. The result reaches VisNavControl through
            ' AfterLabelEdit and its OnAfterLabelEdit hook.
            If LabelEdit AndAlso SelectedItems.Count > 0 Then SelectedItems(0).BeginEdit()
        End Sub
    End Class
End Namespace
