' Builds a tree of visual navigation nodes from a CatDict of categories and serves it as an
' I_Report. Setting DataSource hooks the source's DataChange event to Rebind, which raises the
' load events around Fill. Fill resets the node table and optionally loads or saves the norm
' selection as XML in the temp directory. It then adds one node per category, creating missing
' parent and grouping nodes on the way. Norm rows act as a filter: a category whose norm row is
' not selected gets no node.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports SMAP6.Base

Namespace Document
Public Class VisNavReport
    Inherits VisNavSet
    Implements I_Report
    ''' <summary>
    ''' Maps a navigation code to True when more than one category uses it. Those categories are
    ''' then grouped under a virtual node.
    ''' </summary>
    Protected htHasVirtualByVNC As New Hashtable
    Protected mNormSettingFileName As String = ""
    Protected mRootVisualNode As VisualNodeRow
    Protected mDS As CatDict
    ''' <summary>
    ''' One shared comparer instance serves both GetSortedChildNodes and NodeComparer.
    ''' </summary>
    Protected Shared nodeCmp As New NodeLevelComparer

#Region "Properties"
    <DefaultValue("")> _
    Public Property NormSettingFileName() As String
        Get
            Return mNormSettingFileName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                mNormSettingFileName = ""
            Else
                mNormSettingFileName = value
            End If
        End Set
    End Property
    Public ReadOnly Property RootVisualNode() As VisualNodeRow
        Get
            Return mRootVisualNode
        End Get
    End Property

    Public Shared ReadOnly Property NodeComparer() As IComparer
        Get
            Return nodeCmp
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        SetRootNode()
    End Sub
#End Region

#Region "Functions"
    Protected Function HasVirtualParentNode(ByVal VNC As String) As Boolean
        Return htHasVirtualByVNC.Contains(VNC) AndAlso CBool(htHasVirtualByVNC(VNC))
    End Function
    Protected Function UseNormFilter() As Boolean
        ' A non-empty file name turns on norm filtering and its XML persistence.
        Return mNormSettingFileName > ""
    End Function

    ''' <summary>
    ''' Negative category ids mark nodes with no category of their own: EMPTY for plain ancestor
    ''' nodes and VIRTUAL for grouping nodes.
    ''' </summary>
    Public Enum IDCatEnum
        EMPTY = -1
        VIRTUAL = -2
    End Enum
    Protected Overridable Sub Fill()
        Dim file As String
        ' Per instance, the first Fill with filtering on reads the saved norm selection and every
        ' later Fill writes it back. Read and write errors are ignored.
        Static updateNorm As Boolean
        VisualNode.BeginLoadData()
        VisualNode.Clear()
        VisualNode.EndLoadData()
        htHasVirtualByVNC.Clear()
        If UseNormFilter Then
            file = FileServer.BuildPath(FileServer.GetTempDirectory, mNormSettingFileName)
            If updateNorm Then
                Try
                    FileServer.WriteXML(Me, file, XmlWriteMode.IgnoreSchema)
                Catch ex As Exception

                End Try
            Else
                If FileServer.FileExists(file) Then
                    Try
                        FileServer.ReadXML(Me, file, XmlReadMode.IgnoreSchema)
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' Every norm row is marked invalid so AddNormRow can refresh the name and validity of
            ' the norms that are still in use.
            For Each rowNORM As NormRow In Norm
                rowNORM.IsValid = False
            Next
            updateNorm = True
        End If
        ' The node table was just cleared, so a fresh root row is added before any category nodes.
        SetRootNode()
        If mDS Is Nothing Then Return
        For Each c As I_Category In mDS
            ' The first sighting of a navigation code stores False and any later one stores True.
            ' For example, two categories with code X leave X mapped to True.
            htHasVirtualByVNC(c.Navigation) = htHasVirtualByVNC.Contains(c.Navigation)
        Next
        For Each c As I_Category In mDS
            AddNodeRow(c)
        Next
    End Sub
    Protected Overridable Sub SetRootNode()
        mRootVisualNode = VisualNode.NewVisualNodeRow
        VisualNode.AddVisualNodeRow(mRootVisualNode)
    End Sub
    Protected Overridable Function AddNodeRow(ByVal cat As I_Category) As VisualNodeRow
        ' Categories whose navigation code does not match the VNC pattern are left out of the
        ' tree.
        If Not VisNavHelper.VNCRegEx.IsMatch(cat.Navigation) Then
            Return Nothing
        End If
        Return AddNodeRow(cat.ID, cat.Navigation, cat.GUIDVer.Version.ToInteger, _
                          AddNormRow(CType(cat.Norma, AlleVia.Common.Streams.NORM_ID)), GetLastCat(cat.Branch))

    End Function
    Protected Overridable Function AddNodeRow(ByVal ID_cat As Integer, ByVal VNC As String, ByVal version As Integer, _
                                              ByVal rowNorm As NormRow, Optional ByVal text As String = Nothing) As VisualNodeRow
        ' A norm that is not selected filters out the node and, by returning Nothing, the whole
        ' branch.
        If Not rowNorm.IsSelected Then Return Nothing
        Dim node As VisualNodeRow
        ' Nodes are unique by code and version, so repeated calls for ancestors reuse the existing
        ' row and the recursion stops there.
        node = VisualNode.FindByVNCVersion(VNC, version)
        If Not node Is Nothing Then
            Return node
        End If
        Dim rowParent As VisualNodeRow
        ' A real category with a shared code hangs under a virtual node with the same code and
        ' empty version. That virtual node's id is not positive, so it takes the next step to an
        ' EMPTY node at the parent code.
        If ID_cat > 0 AndAlso HasVirtualParentNode(VNC) Then
            rowParent = AddNodeRow(IDCatEnum.VIRTUAL, VNC, GUIDVer.EMPTY.Version.ToInteger, rowNorm, text)
        Else
            rowParent = AddNodeRow(IDCatEnum.EMPTY, VisNavHelper.GetNodeParent(VNC), GUIDVer.EMPTY.Version.ToInteger, rowNorm)
        End If
        If text Is Nothing Then
            text = GetNodeText(VNC)
        End If
        Return VisualNode.AddVisualNodeRow(ID_cat, VNC, text, version, rowParent, rowNorm)
    End Function
    Protected Overridable Function GetNodeText(ByVal VNC As String) As String
        Return VisNavHelper.GetNodeText(VNC)
    End Function
    Protected Overridable Function AddNormRow(ByVal normID As AlleVia.Common.Streams.NORM_ID) As NormRow
        Dim rowNorm As NormRow = Norm.FindByID(normID)
        If rowNorm Is Nothing Then
            Return Norm.AddNormRow(normID, AlleVia.Common.Streams.StreamHeader.NormToString(normID), True, True)
        Else
            ' A row loaded from the saved XML is invalid until first used. Using it renames it
            ' from the norm id and validates it without changing its selection.
            If Not rowNorm.IsValid Then
                rowNorm.Name = AlleVia.Common.Streams.StreamHeader.NormToString(normID)
                rowNorm.IsValid = True
            End If
            Return rowNorm
        End If
    End Function

    Public Shared Function GetNodeBitmap(ByVal rowNode As VisualNodeRow) As Bitmap
        If rowNode Is Nothing Then Return Nothing
        Dim imagePath As String = VisNavHelper.FindNodeImagePath(rowNode.VNC, False)
        If imagePath Is Nothing Then Return Nothing
        Return FileServer.ReadBitmap(imagePath)
    End Function

#End Region

#Region "I_Report Members"
    Public Event BeginLoadData() Implements I_Report.BeginLoadData

    Public Event EndLoadData() Implements I_Report.EndLoadData

    Public Event ReportDataChanged(ByVal Sender As System.Object) Implements I_Report.ReportDataChanged

    Public Property DataSource() As I_Reportable Implements I_Report.DataSource
        Get
            Return mDS
        End Get
        Set(ByVal Value As I_Reportable)
            ' The handler is moved from the old source to the new one, and Rebind runs in between,
            ' so the tree always reflects the current source. Values that are not a CatDict fail
            ' the cast.
            If Not mDS Is Nothing Then
                RemoveHandler mDS.DataChange, AddressOf Rebind
            End If
            mDS = CType(Value, CatDict)
            Rebind()
            If Not mDS Is Nothing Then
                AddHandler mDS.DataChange, AddressOf Rebind
            End If
        End Set
    End Property

    Public ReadOnly Property DAfilter() As Base.DocAttribList Implements _
       I_Report.DAfilter
        Get
        End Get
    End Property

    Public ReadOnly Property Pfilter() As Base.PropertyIDList Implements _
       I_Report.Pfilter
        Get
        End Get
    End Property

    Public Overridable Sub Rebind() Implements I_Report.Rebind
        RaiseEvent BeginLoadData()
        Fill()
        RaiseEvent EndLoadData()
        RaiseEvent ReportDataChanged(Me)
    End Sub

#End Region

#Region "NodeLevelComparer"
    Public Class NodeLevelComparer : Implements IComparer
        ''' <summary>
        ''' Nodes sort by ascending level order and, within a level, by descending version, so newer
        ''' versions come first.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim nodeX As VisualNodeRow = DirectCast(x, VisualNodeRow)
            Dim nodeY As VisualNodeRow = DirectCast(y, VisualNodeRow)
            Dim levelX As Integer = VisNavHelper.GetNodeLevelOrder(nodeX.VNC)
            Dim levelY As Integer = VisNavHelper.GetNodeLevelOrder(nodeY.VNC)
            If levelX = levelY Then
                Return nodeY.Version.CompareTo(nodeX.Version)
            Else
                Return levelX.CompareTo(levelY)
            End If
        End Function
    End Class
#End Region

    Public Function GetSortedChildNodes(ByVal parentNode As VisualNodeRow) As VisualNodeRow()
        If parentNode Is Nothing Then
            Return New VisualNodeRow() {}
        Else
            ' Children come from the parent's relation and are sorted in place with the level and
            ' version comparer.
            Dim rowsChild() As VisualNodeRow = parentNode.GetVisualNodeRows()
            Array.Sort(rowsChild, nodeCmp)
            Return rowsChild
        End If
    End Function

    Public Function HasVirtualParentNode(ByVal rowNode As VisualNodeRow) As Boolean
        Return HasVirtualParentNode(rowNode.VNC)
    End Function

End Class
End Namespace
