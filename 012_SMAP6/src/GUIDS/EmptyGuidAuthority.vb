' Hands out no real GUIDs: as an authority of type NONE, each Assign method overwrites its ByRef
' GUID with EMPTY_GUID. The Boolean result tells whether the passed GUID was already empty, so
' False marks an input whose GUID has just been thrown away. No lookup or write is made, and the
' language, version, property and name arguments are ignored.
Imports AlleVia.Common.Streams


Namespace GUIDS
''' <summary>
''' To be used in Knowledge Importer, for eg to test imported Knowledge doc.
''' </summary>
Public Class EmptyGuidAuthority
    Inherits GuidAuthority

    ''' <summary>
    ''' Nothing to set up, since the class keeps no state of its own.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Type() As Base.GUID_AUTHORITY
        Get
            Return Base.GUID_AUTHORITY.NONE
        End Get
    End Property

    Public Overrides Function AssignCatGUID(ByVal lang As Datasets.InfoDataSet.LangInfoDataTable, ByVal guidChar() As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidCat As String) As Boolean
        ' An empty guidCat returns True, while any other value is reset to EMPTY_GUID and returns
        ' False; the three methods below follow the same pattern.
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCat) Then
            guidCat = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return True
        Else
            guidCat = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return False
        End If
    End Function

    Public Overrides Function AssignCharGUID(ByVal lang As Datasets.PropertyDataSet.LangDataTable, ByVal iProp As Integer, ByVal nPropClass As PROP_CLASS, ByVal nUnitClass As UNIT_CLASS, ByRef guidChar As String) As Boolean
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidChar) Then
            guidChar = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return True
        Else
            guidChar = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return False
        End If
    End Function

    Public Overrides Function AssignPartGUID(ByVal guidCat As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidPart As String) As Boolean
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidPart) Then
            guidPart = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return True
        Else
            guidPart = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return False
        End If
    End Function

    Public Overrides Function AssignCustomGUID(ByVal strName As String, ByRef guidCustom As String) As Boolean
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCustom) Then
            guidCustom = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return True
        Else
            guidCustom = AlleVia.Common.Streams.Guids.EMPTY_GUID
            Return False
        End If
    End Function

End Class
End Namespace
