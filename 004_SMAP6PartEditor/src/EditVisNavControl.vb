' Provides an editable view of one visual navigation level, on which the user can add user nodes,
' delete them, rename their labels and change their pictures. Buttons and menu items route to the
' overridable OnAddNode, OnDeleteNode, OnChangePic and OnRename methods, which call the
' EditVisNavReport data source or VisNavHelper and then Rebind. The shared list arrAddedNodes
' records nodes added through this instance, and OnSelectedNodeChanged uses it to allow deletion
' only of those nodes. Label editing is allowed only for user nodes.
Imports SMAP6.Document
Imports AlleVia.Common
Imports SMAP6.Base

Public Class EditVisNavControl

    ''' <summary>
    ''' Holds VNC strings of nodes added through OnAddNode on this instance, one entry per VNC.
    ''' Nodes added elsewhere stay undeletable here.
    ''' </summary>
    Protected arrAddedNodes As New ArrayList

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Loads both lrEditVisNavControl and lrVisNavControl into the shared LRS instance, after
        ' the designer has created the controls.
        Singleton(Of LRS).Instance.Load(lrEditVisNavControl)
        Singleton(Of LRS).Instance.Load(lrVisNavControl)

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Narrows the base DataSource to EditVisNavReport. CType throws InvalidCastException if the
    ''' base holds an object of another type.
    ''' </summary>
    Protected Shadows ReadOnly Property DataSource() As EditVisNavReport
        Get
            Return CType(MyBase.DataSource, EditVisNavReport)
        End Get
    End Property

    Public Property CurrentLevelVNC() As String
        Get
            Return currVNC
        End Get
        Set(ByVal Value As String)
            currVNC = Value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to the current level's VNC when nothing is selected, whereas SelectedNodeVNC
    ''' returns an empty string in that case.
    ''' </summary>
    Public ReadOnly Property SelectedVNC() As String
        Get
            If (SelectedVisualNode Is Nothing) Then
                Return CurrentLevelVNC
            End If
            Return SelectedVisualNode.VNC
        End Get
    End Property

    Public ReadOnly Property SelectedNodeVNC() As String
        Get
            If (SelectedVisualNode Is Nothing) Then
                Return ""
            End If
            Return SelectedVisualNode.VNC
        End Get
    End Property

    Protected Overridable Sub OnChangePic()
        Try
            ' The browse dialog starts at the selected node's png path. An empty result means the
            ' user cancelled.
            Dim path As String = VisNavHelper.BrowseForVisNavImage(VisNavHelper.GetNodeImagePath(SelectedNodeVNC, "png"), FindForm)
            If Len(path) = 0 Then Return
            ' Captures the selected row before Rebind refreshes the list, so the same node can be
            ' selected again. This happens only when ChangeImage reports success.
            Dim n As Document.VisNavSet.VisualNodeRow = SelectedVisualNode
            If (VisNavHelper.ChangeImage(path, Me.SelectedNodeVNC, True)) Then
                Rebind()
                SelectedVisualNode = n
            End If

        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Protected Overridable Sub OnDeleteNode()

        Try
            ' Deletes by SelectedNodeVNC, so with no selection an empty string is passed.
            DataSource.DeleteUserNode(SelectedNodeVNC)
            Rebind()

        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Protected Overridable Sub OnAddNode()
        Try
            Using dlg As New frmAssignVNC(DataSource)
                dlg.ParentVNC = CurrentLevelVNC
                If (dlg.ShowDialog(Me) = DialogResult.OK) Then
                    ' Selects the new row and starts a label edit at once, so the user names the
                    ' node immediately.
                    Dim OK As Document.VisNavSet.VisualNodeRow = DataSource.AddUserNode(dlg.VNC)
                    Rebind()
                    SelectedVisualNode = OK
                    lvLevel.EditLabel()

                    If Not arrAddedNodes.Contains(dlg.VNC) Then arrAddedNodes.Add(dlg.VNC)
                End If
            End Using
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Protected Overrides Sub OnBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs)
        Try
            ' Only user nodes may be renamed. Any exception while checking also cancels the edit.
            If Not VisNavHelper.IsUserNode(SelectedNodeVNC) Then
                e.CancelEdit = True
            End If
        Catch ex As Exception
            e.CancelEdit = True
        End Try

        If Not e.CancelEdit Then

            ' Clears the Del shortcut while a label is being edited, so that the Delete key edits
            ' text instead of deleting the node. OnAfterLabelEdit restores it.
            mnuDeleteNode.Shortcut = Shortcut.None

        End If

    End Sub

    Protected Overrides Sub OnAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs)
        Try
            ' e.Label is Nothing when the edit was cancelled, so the existing description is kept.
            If (Not e.Label Is Nothing) Then

                SelectedVisualNode.LangDesc = e.Label

            End If
        Catch
        End Try
        mnuDeleteNode.Shortcut = Shortcut.Del
    End Sub

    Protected Overrides Sub OnSelectedNodeChanged(ByVal e As System.EventArgs)
        MyBase.OnSelectedNodeChanged(e)
        Try
            ' Deletion needs the node to be in arrAddedNodes, while rename and picture change need
            ' only a user node. For example, a user node not added through this instance can be
            ' renamed but not deleted.
            btnDeleteNode.Enabled = (Not SelectedVisualNode Is Nothing) AndAlso (arrAddedNodes.Contains(SelectedVisualNode.VNC))
            mnuDeleteNode.Enabled = (Not SelectedVisualNode Is Nothing) AndAlso (arrAddedNodes.Contains(SelectedVisualNode.VNC))
            mnuRenameNode.Enabled = (Not SelectedVisualNode Is Nothing) AndAlso (VisNavHelper.IsUserNode(SelectedVisualNode.VNC))
            btnChangePic.Enabled = (Not SelectedVisualNode Is Nothing) AndAlso (VisNavHelper.IsUserNode(SelectedVisualNode.VNC))
            mnuChangePic.Enabled = (Not SelectedVisualNode Is Nothing) AndAlso (VisNavHelper.IsUserNode(SelectedVisualNode.VNC))
        Catch ex As Exception
        End Try
    End Sub

    Protected Overridable Sub OnRename()
        Try
            lvLevel.EditLabel()
        Catch ex As Exception
        End Try
    End Sub

#Region " Handlers "
    Private Sub btnNewNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewNode.Click
        OnAddNode()
    End Sub

    Private Sub btnDeleteNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteNode.Click
        OnDeleteNode()
    End Sub

    Private Sub btnChangePic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangePic.Click
        OnChangePic()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteNode.Click
        OnDeleteNode()
    End Sub

    Private Sub mnuChangePic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangePic.Click
        OnChangePic()
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        OnAddNode()
    End Sub

    Private Sub mnuRenameNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRenameNode.Click
        OnRename()
    End Sub
#End Region

    ''' <summary>
    ''' Overrides the base level-menu setup with an empty body, so this control configures no level
    ''' menu.
    ''' </summary>
    Protected Overrides Sub SetLevelMenu()
        ' do nothing
    End Sub

End Class
