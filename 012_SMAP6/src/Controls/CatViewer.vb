Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Document

Namespace Controls
    ''' <summary>
    ''' The category tree of a category report (TableReportCat): one CatNode per branch level, the
    ''' categories carrying their database data. A node is an end category when it has no children
    ''' or is a database category, else a parent category. With SaveFileName the expanded branches
    ''' are kept in that file (temp folder) from one tree to the next.
    ''' </summary>
    Public Class CatViewer
        Inherits TreeView

        ''' <summary>
        ''' Raised by OnNodeSelected for a selected node that has children and an ID of 0 or below,
        ''' such as a path level FindNode created with ID -1.
        ''' </summary>
        Public Event ParentCategorySelected(ByVal cnode As CatNode)
        Public Event EndCategorySelected(ByVal cnode As CatNode)
        Public Event NoNodeSelected()
        ''' <summary>
        ''' Raised before whichever of the other three events applies, on every selection change,
        ''' including a cleared selection.
        ''' </summary>
        Public Event SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' WithEvents lets ReportDataChanged rebuild the tree through Fill.
        ''' </summary>
        Private WithEvents m_Report As TableReport
        Private m_SaveFileName As String

        Public Sub New()
            ' FullPath then yields the same strings that FindNode splits and that the save file
            ' stores, so saved selections and branches can be found again.
            PathSeparator = SMAPInfo.CATEGORY_SEPARATOR
        End Sub

        <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property DataSource As TableReport
            Get
                Return m_Report
            End Get
            Set(value As TableReport)
                m_Report = value
                ' Every assignment rebuilds at once, even when the same report is set again.
                Fill()
            End Set
        End Property

        Public Property SaveFileName As String
            Get
                Return m_SaveFileName
            End Get
            Set(value As String)
                ' Read only when the tree is filled while empty and when the handle is destroyed,
                ' so setting it later loads nothing by itself.
                m_SaveFileName = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Shadows Property SelectedNode As CatNode
            Get
                ' A node that is not a CatNode reads as Nothing.
                Return TryCast(MyBase.SelectedNode, CatNode)
            End Get
            Set(value As CatNode)
                ' Without this, clearing an already empty selection would raise NoNodeSelected
                ' again.
                If value Is MyBase.SelectedNode Then Return
                MyBase.SelectedNode = value
                ' a tree raises no AfterSelect when the selection is cleared
                If value Is Nothing Then OnNodeSelected()
            End Set
        End Property

        ''' <summary>
        ''' The node of the category path (levels separated by "\", any case), selected and shown;
        ''' with bCreate the missing levels are made (ID -1), else Nothing when it is not there.
        ''' </summary>
        Public Function SelectNode(ByVal path As String, ByVal bCreate As Boolean) As CatNode
            ' With bCreate, FindNode may add levels first; they carry ID -1 and no database data.
            Dim node As CatNode = FindNode(path, bCreate)
            If node IsNot Nothing Then
                SelectedNode = node
                node.EnsureVisible()
            End If
            Return node
        End Function

        Private Function FindNode(ByVal path As String, ByVal bCreate As Boolean) As CatNode
            ' A null or empty path gives Nothing even with bCreate.
            If String.IsNullOrEmpty(path) Then Return Nothing
            Dim coll As TreeNodeCollection = Nodes
            Dim node As CatNode = Nothing
            ' "Pumps\Valves\" splits into "Pumps", "Valves" and "", and the empty level is
            ' skipped, so it finds the same node as "Pumps\Valves".
            For Each level As String In path.Split(SMAPInfo.CATEGORY_SEPARATOR)
                ' Doubled or trailing separators are ignored; a path made only of separators
                ' returns Nothing.
                If level.Trim.Length = 0 Then Continue For
                Dim found As CatNode = Nothing
                For Each n As TreeNode In coll
                    ' The first child with that text wins, whatever its case, so a twin added by
                    ' Fill is never reached by path; its first-named sibling is.
                    If String.Equals(n.Text, level, StringComparison.OrdinalIgnoreCase) Then found = TryCast(n, CatNode) : Exit For
                Next
                If found Is Nothing Then
                    If Not bCreate Then Return Nothing
                    ' ID -1 marks a level that has no database row; Fill and OnNodeSelected rely
                    ' on this.
                    found = New CatNode(level, "", -1, Streams.Guids.EMPTY_GUID, 0, 0, 0)
                    coll.Add(found)
                End If
                node = found
                ' The next level is searched among this node's children.
                coll = node.Nodes
            Next
            Return node
        End Function

        ''' <summary>Builds the tree from the report's table, keeping the selection and the expanded branches.</summary>
        Protected Overridable Sub Fill()
            ' The selection is kept as a path because Nodes.Clear discards the node objects.
            Dim selected As String = If(SelectedNode Is Nothing, Nothing, SelectedNode.FullPath)
            ' The save file is read only when the tree is empty, normally on the first fill; later
            ' fills take the branches from the tree as it stands.
            Dim expanded As List(Of String) = If(Nodes.Count > 0, ExpandedPaths(), LoadExpanded())
            BeginUpdate()
            Try
                Nodes.Clear()
                ' EndUpdate still runs in Finally; the tree stays empty and no selection is
                ' restored.
                If m_Report Is Nothing Then Return
                Dim dt As DataTable = m_Report.Data
                ' Sorting by Branch adds siblings in branch order; FindNode creates missing
                ' ancestors, so row order is not needed for parents to exist.
                For Each row As DataRow In dt.Select("", "Branch")
                    Dim branch As String = CStr(row("Branch")).TrimEnd(SMAPInfo.CATEGORY_SEPARATOR)
                    Dim node As CatNode = FindNode(branch, True)
                    ' Reached only for a branch that is empty after trimming.
                    If node Is Nothing Then Continue For
                    ' An ID of 0 or above means a row already filled this node. For two rows with
                    ' branch "A\B", the first fills the node and the second adds a childless
                    ' sibling named "B" under "A".
                    If node.ID >= 0 Then
                        ' another version of the category: a node of its own beside it
                        Dim twin As New CatNode(node.Text, "", -1, Streams.Guids.EMPTY_GUID, 0, 0, 0)
                        If node.Parent Is Nothing Then Nodes.Add(twin) Else node.Parent.Nodes.Add(twin)
                        node = twin
                    End If
                    node.ID = CInt(row("id_cat"))
                    ' Spec and aGUID fall back to "" and the empty GUID when null; id_cat, norm
                    ' and catalog are read without a null check.
                    node.Specification = CStr(If(IsDBNull(row("Spec")), "", row("Spec")))
                    node.catGUID = CStr(If(IsDBNull(row("aGUID")), Streams.Guids.EMPTY_GUID, row("aGUID")))
                    node.Norm = CInt(row("norm"))
                    node.Catalog = CInt(row("catalog"))
                    node.nPartVersion = PartVersion(row("version"))
                Next
                ' Branches run without create, so a saved branch that is gone is dropped silently.
                For Each path As String In expanded
                    Dim n As CatNode = FindNode(path, False)
                    If n IsNot Nothing Then n.Expand()
                Next
            Finally
                EndUpdate()
            End Try
            ' This runs after EndUpdate, so the selection events are raised on the finished tree.
            ' If the path no longer exists, the tree is left with no selection.
            If selected IsNot Nothing Then
                Dim n As CatNode = FindNode(selected, False)
                If n IsNot Nothing Then SelectedNode = n
            End If
        End Sub

        ''' <summary>The version text of the table as the integer the streams keep (0 when there is none).</summary>
        Private Shared Function PartVersion(ByVal v As Object) As Integer
            ' A null or empty version gives 0, and so does text that SmapVersion rejects.
            If IsDBNull(v) OrElse String.IsNullOrEmpty(CStr(v)) Then Return 0
            Try
                Return New SmapVersion(CStr(v)).ToInteger
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Private Sub m_Report_ReportDataChanged(ByVal sender As Object) Handles m_Report.ReportDataChanged
            Fill()
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            OnNodeSelected()
        End Sub

        Private Sub OnNodeSelected()
            RaiseEvent SelectedNodeChanged(Me, EventArgs.Empty)
            Dim node As CatNode = SelectedNode
            If node Is Nothing Then
                RaiseEvent NoNodeSelected()
            ElseIf node.Nodes.Count = 0 OrElse node.ID > 0 Then
                RaiseEvent EndCategorySelected(node)
            Else
                RaiseEvent ParentCategorySelected(node)
            End If
        End Sub

#Region "expanded branches"
        Private Function ExpandedPaths() As List(Of String)
            Dim l As New List(Of String)
            ' Seeded with the root nodes. Only an expanded node's children are pushed, so an
            ' expanded branch under a collapsed one is not saved.
            Dim stack As New Stack(Of TreeNode)(Nodes.Cast(Of TreeNode))
            While stack.Count > 0
                Dim n As TreeNode = stack.Pop
                If n.IsExpanded Then
                    l.Add(n.FullPath)
                    For Each c As TreeNode In n.Nodes
                        stack.Push(c)
                    Next
                End If
            End While
            Return l
        End Function

        Private ReadOnly Property SaveFilePath As String
            Get
                ' The file name is joined to the temp directory, so only the name is configured.
                Return FileServer.BuildPath(FileServer.GetTempDirectory, m_SaveFileName)
            End Get
        End Property

        Private Function LoadExpanded() As List(Of String)
            Dim l As New List(Of String)
            ' With no file name or no file, nothing is restored.
            If String.IsNullOrEmpty(m_SaveFileName) OrElse Not FileServer.FileExists(SaveFilePath) Then Return l
            Try
                ' Each line is one FullPath. On failure the error is logged and whatever was read
                ' is used.
                l.AddRange(IO.File.ReadAllLines(FileServer.GetLocalPath(SaveFilePath)))
            Catch ex As Exception
                SharedLogBase.Log(ex, LogMan.LOG_MODE.ADD)
            End Try
            Return l
        End Function

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            ' A handle recreated for a style change is skipped, so the branches are written only
            ' when the handle really goes. A write failure is logged, not thrown.
            If Not String.IsNullOrEmpty(m_SaveFileName) AndAlso Not RecreatingHandle Then
                Try
                    IO.File.WriteAllLines(FileServer.GetLocalPath(SaveFilePath), ExpandedPaths.ToArray)
                Catch ex As Exception
                    SharedLogBase.Log(ex, LogMan.LOG_MODE.ADD)
                End Try
            End If
            MyBase.OnHandleDestroyed(e)
        End Sub
#End Region
    End Class
End Namespace
