Imports SMAP6.Base
Imports AlleVia.Common.Streams

Namespace Document
    ''' <summary>
    ''' The property definitions of the database, shared by all documents: every property
    ''' (Properties) and the characteristics of every category (CatProp). Both load on first use
    ''' and reload themselves when the database changes.
    ''' </summary>
    Public NotInheritable Class DBCache
        Private Shared m_Properties As PropsDictEvents
        Private Shared m_CatProp As CatPropDictEvent
        Private Shared m_UseDB As Boolean = True

        Public Shared Event UseDBChanged()

        Public Shared ReadOnly Property Properties As PropsDictEvents
            Get
                If m_Properties Is Nothing Then m_Properties = New PropsDictEvents
                Return m_Properties
            End Get
        End Property

        Public Shared ReadOnly Property CatProp As CatPropDictEvent
            Get
                If m_CatProp Is Nothing Then m_CatProp = New CatPropDictEvent
                Return m_CatProp
            End Get
        End Property

        ''' <summary>Without a database both caches stay empty.</summary>
        Public Shared Property UseDB As Boolean
            Get
                Return m_UseDB
            End Get
            Set(value As Boolean)
                If value = m_UseDB Then Return
                m_UseDB = value
                RaiseEvent UseDBChanged()
            End Set
        End Property
    End Class

    ''' <summary>The definitions of the standard properties (file, CAD and virtual ones) and the row template of documents.</summary>
    Public NotInheritable Class Cache
        Private Shared m_Std As StdPropsDict
        Private Shared m_dsDoc As dsDoc

        Public Shared ReadOnly Property StdProperties As StdPropsDict
            Get
                If m_Std Is Nothing Then m_Std = New StdPropsDict
                Return m_Std
            End Get
        End Property

        Public Shared ReadOnly Property dsDocR As dsDoc.DocDataTable
            Get
                If m_dsDoc Is Nothing Then m_dsDoc = New dsDoc
                Return m_dsDoc.Doc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Standard property ids as Core numbers them: FILE_ID from FileStartPos, CAD_ID from
    ''' Core.PropCadStart, VIRTUAL_ID from VirtualStartPos.
    ''' </summary>
    Public Class StdPropsDict
        Inherits PropsDict

        Public Sub New()
            For Each fid As FILE_ID In [Enum].GetValues(GetType(FILE_ID))
                If fid > FILE_ID.EMPTY AndAlso fid < FILE_ID.MAX Then AddStd(FileStartPos + fid, PropMan.StdName(fid), PROP_CLASS.STANDARD)
            Next
            For Each cid As CAD_ID In [Enum].GetValues(GetType(CAD_ID))
                If cid > CAD_ID.EMPTY AndAlso Not Contains(CadID(cid)) Then AddStd(CadID(cid), PropMan.CadName(cid), PROP_CLASS.CAD)
            Next
            For Each vid As VIRTUAL_ID In [Enum].GetValues(GetType(VIRTUAL_ID))
                If Not Contains(VirtualStartPos + vid) Then AddStd(VirtualStartPos + vid, vid.ToString, PROP_CLASS.VIRTUAL)
            Next
        End Sub

        Private Sub AddStd(ByVal id As Integer, ByVal name As String, ByVal pc As PROP_CLASS)
            Dim p As New PropDef With {.ID = id, .Name = name, .SmapType = pc, .UnitClass = UNIT_CLASS.TEXT}
            Add(p)
        End Sub

        Public ReadOnly Property FileStartPos As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property VirtualStartPos As Integer
            Get
                Return Core.PropVirtualStart
            End Get
        End Property

        Public ReadOnly Property CadID(ByVal cid As CAD_ID) As Integer
            Get
                Return Core.PropCadStart + cid
            End Get
        End Property
    End Class
End Namespace
