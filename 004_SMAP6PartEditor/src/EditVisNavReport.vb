' Builds the editable visual navigation report on top of the base report and adds handling for
' user-defined nodes. Category rows with a well-formed navigation code become node rows under that
' code's parent, and malformed codes are skipped. User nodes are kept as version-0 rows in the
' VisualNode table and are also tracked through VisNavHelper, so code generation and existence
' checks consult both places. Saving sends user node descriptions back through VisNavHelper,
' either for every row or for one node and each of its ancestors.
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Document.VisNavSet

'Inherits local visnavreport class and overrides the methods to form the report
Public Class EditVisNavReport
    Inherits Document.VisNavReport

    ''' <summary>
    ''' Returns Nothing for a category whose navigation code fails the VNC pattern, so callers must
    ''' accept a missing row.
    ''' </summary>
    Protected Overrides Function AddNodeRow(ByVal cat As I_Category) As VisualNodeRow
        Dim vnr As VisualNodeRow
        If VisNavHelper.VNCRegEx.IsMatch(cat.Navigation) Then
            ' The row is keyed by the parent of the navigation code, not the code itself, and gets
            ' a norm row built from the category's norm.
            vnr = AddNodeRow(-1, VisNavHelper.GetNodeParent(cat.Navigation), Base.GUIDVer.EMPTY.Version.ToInteger, AddNormRow(cat.Norma), Nothing)
        Else
            'bogus navigation code, can't do much here, just ignore it
            vnr = Nothing
        End If
        Return vnr
    End Function

    ''' <summary>
    ''' Counts up from 1 until a child code is free both in the table and in VisNavHelper; e.g. root
    ''' "4.2" with "4.2.1" taken yields "4.2.2", and an empty root yields "1" with no dot. With
    ''' bEndCodeOnly only the number is returned.
    ''' </summary>
    Public Function NewUserNode(ByVal vncRoot As String, Optional bEndCodeOnly As Boolean = False) As String
        Dim x As Integer = 1
        Dim vnc As String
        Do
            vnc = vncRoot
            If vnc.Length > 0 Then
                vnc &= "."
            End If
            vnc &= x.ToString
            If VisualNode.FindByVNCVersion(vnc, 0) Is Nothing AndAlso Not VisNavHelper.NodeExists(vnc) Then
                Exit Do
            End If
            x += 1
        Loop
        If bEndCodeOnly Then
            Return x.ToString
        End If
        Return vnc
    End Function

    'is there a user node with that vnc?
    Public Function UserNodeExists(ByVal vnc As String) As Boolean
        If HasUserNode(vnc) OrElse VisNavHelper.NodeExists(vnc) Then Return True
        Return False
    End Function

    'is there a user node with that vnc in the visual node table?
    Public Function HasUserNode(ByVal vnc As String) As Boolean
        Return VisualNode.FindByVNCVersion(vnc, 0) IsNot Nothing
    End Function

    ''' <summary>
    ''' Creates a version-0 row with an empty norm row without checking whether the node already
    ''' exists.
    ''' </summary>
    Public Function AddUserNode(ByVal vnc As String) As VisualNodeRow
        Return AddNodeRow(-1, vnc, 0, AddNormRow(Nothing), Nothing)
    End Function

    Public Sub DeleteUserNode(ByVal vnc As String)
        ' Delete is called on the lookup result directly, so a version-0 row for vnc must already
        ' be in the table.
        VisualNode.FindByVNCVersion(vnc, 0).Delete()
        VisNavHelper.DeleteUserNode(vnc)
    End Sub

    Public Sub SaveAllUserNodes()
        For Each vnr As VisualNodeRow In Me.VisualNode
            If VisNavHelper.IsUserNode(vnr.VNC) Then
                Dim desc As String = ""
                ' A failing LangDesc read is swallowed, and the code itself is then saved as the
                ' description.
                Try
                    desc = vnr.LangDesc
                Catch ex As Exception
                End Try
                If Len(desc) = 0 Then desc = vnr.VNC
                VisNavHelper.SaveUserNode(vnr.VNC, Core.DbLanguage, desc)
            End If
        Next
    End Sub

    Public Sub SaveUserNodePath(ByVal vnc As String)
        If Not VisNavHelper.IsUserNode(vnc) Then Exit Sub
        ' Walks from the node up through its parents and saves each level so the whole path is
        ' stored; the loop ends when GetNodeParent gives an empty code.
        Do While Len(vnc) > 0
            Dim vnr As VisualNodeRow = Me.VisualNode.FindByVNCVersion(vnc, 0)
            Dim desc As String = ""
            Try
                If vnr IsNot Nothing Then
                    desc = vnr.LangDesc
                End If
            Catch ex As Exception
            End Try
            If Len(desc) = 0 Then
                desc = vnc
            End If
            VisNavHelper.SaveUserNode(vnc, Core.DbLanguage, desc)
            ' When the current language is not the default one, the default language also gets the
            ' description, but only where it has no text yet.
            If Core.DbLanguage <> Settings.DefaultLanguage Then
                If Len(VisNavHelper.GetNodeText(vnc, Settings.DefaultLanguage)) = 0 Then
                    VisNavHelper.SaveUserNode(vnc, Settings.DefaultLanguage, desc)
                End If
            End If
            vnc = VisNavHelper.GetNodeParent(vnc)
        Loop
    End Sub

    Public Function GetNodeRowByVNC(ByVal vnc As String) As VisualNodeRow
        Dim vnr As VisualNodeRow
        vnr = Me.VisualNode.FindByVNCVersion(vnc, 0)
        ' Creates the user node when it is absent instead of returning Nothing for an unknown
        ' code.
        If vnr Is Nothing Then
            vnr = AddUserNode(vnc)
        End If
        Return vnr
    End Function

#Region "Overridden Fill"

    Protected Overrides Sub Fill()
        MyBase.Fill()
    End Sub

#End Region
End Class
