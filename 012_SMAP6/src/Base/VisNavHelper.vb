Imports System.Text.RegularExpressions
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base
    ''' <summary>
    ''' The visual navigation: a tree of codes (VNC, e.g. "S1.S2.3"; nodes with the "S" prefix are
    ''' standard nodes, the others user nodes) with a text per language and a picture per node,
    ''' kept in the Navigation folder of the standard parts folder (Navigation.xml and
    ''' &lt;code&gt;.png). Text changes wait for AcceptChanges.
    ''' </summary>
    Public NotInheritable Class VisNavHelper
        Private Const NODE_FILE As String = "Navigation.xml"
        Private Const TEMPLATE_IMAGE As String = "Template.png"
        Private Shared ReadOnly IMAGE_EXTENSIONS As String() = {"png", "jpg", "bmp", "gif"}
        Public Shared ReadOnly VNCRegEx As New Regex("\A(S?\d+\.)*S?\d+\Z", RegexOptions.IgnoreCase)
        Private Shared m_Nodes As DataTable
        Private Shared m_LoadedFrom As String

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property NavigationFolder As String
            Get
                Return FileServer.BuildPath(Settings.StandardFolder, "Navigation")
            End Get
        End Property

        ''' <summary>The picture shown for a node that has none.</summary>
        Public Shared ReadOnly Property ImageTemplatePath As String
            Get
                Return FileServer.BuildPath(NavigationFolder, TEMPLATE_IMAGE)
            End Get
        End Property

        ''' <summary>The node texts (VNC, id_lang, text) of the current standard parts folder.</summary>
        Private Shared ReadOnly Property Nodes As DataTable
            Get
                Dim file As String = FileServer.BuildPath(NavigationFolder, NODE_FILE)
                If m_Nodes Is Nothing OrElse m_LoadedFrom <> file Then
                    Dim ds As New DataSet("VisNav")
                    Dim t As DataTable = ds.Tables.Add("Node")
                    t.Columns.Add("VNC", GetType(String))
                    t.Columns.Add("id_lang", GetType(Integer))
                    t.Columns.Add("text", GetType(String))
                    t.PrimaryKey = {t.Columns("VNC"), t.Columns("id_lang")}
                    If FileServer.FileExists(file) Then FileServer.ReadXML(ds, file, XmlReadMode.IgnoreSchema)
                    ds.AcceptChanges()
                    m_Nodes = t
                    m_LoadedFrom = file
                End If
                Return m_Nodes
            End Get
        End Property

        Public Shared Function IsValidVNC(ByVal vnc As String) As Boolean
            Return vnc IsNot Nothing AndAlso StreamHeader.IsValidVNC(vnc)
        End Function

        ''' <summary>A user node: a valid code whose last node has no "S" prefix.</summary>
        Public Shared Function IsUserNode(ByVal vnc As String) As Boolean
            Return IsValidVNC(vnc) AndAlso StreamHeader.IsUserNode(vnc)
        End Function

        ''' <summary>"S1.S2.3" gives "S1.S2"; a top node gives "".</summary>
        Public Shared Function GetNodeParent(ByVal vnc As String) As String
            Return StreamHeader.GetNodeParent(vnc)
        End Function

        ''' <summary>"S1.S2.3" gives "3".</summary>
        Public Shared Function GetNodeEnd(ByVal vnc As String) As String
            Return vnc.Substring(vnc.LastIndexOf(StreamHeader.VNC_SEPARATOR) + 1)
        End Function

        ''' <summary>The depth of the node: "S1" is 1, "S1.S2.3" is 3.</summary>
        Public Shared Function GetNodeLevelOrder(ByVal vnc As String) As Integer
            If String.IsNullOrEmpty(vnc) Then Return 0
            Return vnc.Split(StreamHeader.VNC_SEPARATOR).Length
        End Function

        ''' <summary>A code for a new user node below the parent, one above the highest there.</summary>
        Public Shared Function NewEndUserNode(ByVal parent As String) As String
            Dim last As Integer = StreamHeader.VNC_FIRST_USER_CODE - 1
            For Each r As DataRow In Nodes.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                Dim vnc As String = CStr(r("VNC"))
                If GetNodeParent(vnc).Equals(parent, StringComparison.OrdinalIgnoreCase) AndAlso IsUserNode(vnc) Then
                    last = Math.Max(last, StreamHeader.GetLastNodeValue(vnc))
                End If
            Next
            Return CStr(last + 1)
        End Function

        Public Shared Function NodeExists(ByVal vnc As String) As Boolean
            Return NodeRows(vnc).Length > 0 OrElse FindNodeImagePath(vnc, False) IsNot Nothing
        End Function

        Private Shared Function NodeRows(ByVal vnc As String) As DataRow()
            Return Nodes.Select("VNC = '" & vnc.Replace("'", "''") & "'")
        End Function

        ''' <summary>The node's text in lang (the database language when none is given); "" when it has none.</summary>
        Public Shared Function GetNodeText(ByVal vnc As String, Optional ByVal lang As Language = Language.Empty) As String
            If lang = Language.Empty Then lang = Core.DbLanguage
            Dim r As DataRow = Nodes.Rows.Find(New Object() {vnc, CInt(lang)})
            If r Is Nothing Then Return String.Empty
            Return CStr(r("text"))
        End Function

        Public Shared Sub SaveUserNode(ByVal vnc As String, ByVal lang As Language, ByVal text As String)
            Dim r As DataRow = Nodes.Rows.Find(New Object() {vnc, CInt(lang)})
            If r Is Nothing Then
                Nodes.Rows.Add(vnc, CInt(lang), text)
            Else
                r("text") = text
            End If
        End Sub

        Public Shared Sub DeleteUserNode(ByVal vnc As String)
            For Each r As DataRow In NodeRows(vnc)
                r.Delete()
            Next
        End Sub

        ''' <summary>The texts of the nodes along the code, joined by "\"; a node without text shows the category's own name (last) or its code.</summary>
        Public Shared Function GetVisNavPath(ByVal vnc As String, ByVal catPath As String, ByVal lang As Language) As String
            Dim parts As New List(Of String)
            Dim code As String = String.Empty
            Dim codes As String() = vnc.Split(StreamHeader.VNC_SEPARATOR)
            For i As Integer = 0 To codes.Length - 1
                code = If(i = 0, codes(i), code & StreamHeader.VNC_SEPARATOR & codes(i))
                Dim t As String = GetNodeText(code, lang)
                If t.Length = 0 Then t = If(i = codes.Length - 1 AndAlso Not String.IsNullOrEmpty(catPath), Core.GetLastCat(catPath), codes(i))
                parts.Add(t)
            Next
            Return String.Join("\", parts.ToArray)
        End Function

        ''' <summary>Writes the changed texts into the Navigation folder.</summary>
        Public Shared Sub AcceptChanges()
            If Nodes.DataSet.HasChanges Then
                FileServer.WriteXML(Nodes.DataSet, m_LoadedFrom, XmlWriteMode.IgnoreSchema)
            End If
            Nodes.DataSet.AcceptChanges()
        End Sub

        Public Shared Sub RejectChanges()
            Nodes.DataSet.RejectChanges()
        End Sub

#Region "pictures"
        Public Shared Function GetNodeImagePath(ByVal vnc As String, ByVal ext As String) As String
            Return FileServer.BuildPath(NavigationFolder, FileServer.AddExtension(vnc, ext))
        End Function

        ''' <summary>The node's picture (with bParents the nearest parent's when it has none); Nothing when there is none.</summary>
        Public Shared Function FindNodeImagePath(ByVal vnc As String, ByVal bParents As Boolean) As String
            Do While Not String.IsNullOrEmpty(vnc)
                For Each ext As String In IMAGE_EXTENSIONS
                    Dim p As String = GetNodeImagePath(vnc, ext)
                    If FileServer.FileExists(p) Then Return p
                Next
                If Not bParents Then Exit Do
                vnc = GetNodeParent(vnc)
            Loop
            Return Nothing
        End Function

        ''' <summary>Asks for a picture file; "" when cancelled.</summary>
        Public Shared Function BrowseForVisNavImage(ByVal initial As String, ByVal owner As IWin32Window) As String
            Using dlg As New OpenFileDialog
                dlg.Filter = Singleton(Of LRS).Instance("strImageFiles", "Images") & "|*." & String.Join(";*.", IMAGE_EXTENSIONS)
                If FileServer.FileExists(initial) Then dlg.FileName = FileServer.GetLocalPath(initial)
                If dlg.ShowDialog(owner) <> DialogResult.OK Then Return String.Empty
                Return dlg.FileName
            End Using
        End Function

        ''' <summary>
        ''' Makes the picture the node's one (copied into the Navigation folder). A node that has a
        ''' picture keeps it unless bOverwrite or the user agrees; False when it is kept.
        ''' </summary>
        Public Shared Function ChangeImage(ByVal path As String, ByVal vnc As String, ByVal bOverwrite As Boolean) As Boolean
            If String.IsNullOrEmpty(path) OrElse Not FileServer.FileExists(path) Then Return True
            Dim old As String = FindNodeImagePath(vnc, False)
            If old IsNot Nothing AndAlso String.Equals(FileServer.GetLocalPath(old), FileServer.GetLocalPath(path), StringComparison.OrdinalIgnoreCase) Then Return True
            If old IsNot Nothing AndAlso Not bOverwrite Then
                If MsgBox(Singleton(Of LRS).Instance("strOverwriteImage", "The category already has a picture. Replace it?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, LogMan.strApp) <> MsgBoxResult.Yes Then Return False
            End If
            If old IsNot Nothing Then FileServer.DeleteFile(old, True)
            FileServer.Copy(path, GetNodeImagePath(vnc, FileServer.GetExtensionName(path).ToLower), True)
            Return True
        End Function
#End Region
    End Class
End Namespace
