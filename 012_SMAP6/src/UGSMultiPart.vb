' A Category that creates UGSDocument items and also indexes its documents by a Guid parsed from
' GUIDVer.GUID. The Add, Clear and both Delete overrides keep DocByGuid in step with the base
' collections, so documents can be found by Guid through Item and Contains.
Imports AlleVia.Common.Streams

Public Class UGSMultiPart : Inherits SMAP6.Document.Category
    Public Overrides Function getNew() As SMAP6.Base.I_Document

        Dim Aux = New UGSDocument(Properties)
        InnerAdd(Aux)
        Return Aux

    End Function

    Protected ReadOnly DocByGuid As New Collections.Generic.Dictionary(Of Guid, SMAP6.Base.I_Document)


    Public Overrides Sub Add(value As SMAP6.Base.I_Document)
        MyBase.Add(value)
        ' The base add runs first, so a document whose Guid is already indexed is in the base
        ' collections when Dictionary.Add throws.
        DocByGuid.Add(AlleVia.Common.Streams.Guids.GuidFromString(value.GUIDVer.GUID), value)
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()
        DocByGuid.Clear()
    End Sub

    Public Overrides Sub Delete(id As Integer)
        ' The document is looked up before the base delete, because afterwards its Guid can no
        ' longer be read from DocbyID.
        If DocbyID.ContainsKey(id.ToString) Then
            DocByGuid.Remove(AlleVia.Common.Streams.Guids.GuidFromString(CType(DocbyID.Item(id.ToString), SMAP6.Base.I_Document).GUIDVer.GUID))
        End If

        MyBase.Delete(id)
    End Sub

    Public Overrides Sub Delete(Filepath As String)
        If DocbyName.ContainsKey(Filepath) Then
            DocByGuid.Remove(AlleVia.Common.Streams.Guids.GuidFromString(CType(DocbyName.Item(Filepath), SMAP6.Base.I_Document).GUIDVer.GUID))
        End If

        MyBase.Delete(Filepath)
    End Sub

    Default Public Overloads ReadOnly Property Item(guid As Guid) As SMAP6.Base.I_Document
        Get
            ' An unknown Guid throws KeyNotFoundException. Contains can be used to check first.
            Return DocByGuid.Item(guid)
        End Get
    End Property

    Public Function Contains(guid As Guid) As Boolean
        Return DocByGuid.ContainsKey(guid)
    End Function

End Class
