Imports AlleVia.Common.Streams
Imports SMAP6.GUIDS
Imports SMAP6.Base


Namespace GUIDS
''' <summary>
''' Keeps any non-empty GUID it is given and generates one only when empty, leaving the final check
''' and assignment to CheckAndAssign.
''' </summary>
Public Class MyGuidAuthority
    Inherits GuidAuthority

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Type() As Base.GUID_AUTHORITY
        Get
            Return Base.GUID_AUTHORITY.MY
        End Get
    End Property

    ''' <summary>
    ''' Trust the provided char guid or else generate new one.
    ''' </summary>
    ''' <remarks>1st pass = validation &amp; 2nd pass = saving!</remarks>
    ''' <returns>False for error, True for ok.</returns>
    Public Overrides Function AssignCharGUID(ByVal lang As Datasets.PropertyDataSet.LangDataTable, ByVal iProp As Integer, ByVal nPropClass As PROP_CLASS, ByVal nUnitClass As UNIT_CLASS, ByRef guidChar As String) As Boolean
        ' trust the guid that is provided
        Dim sAuthority As String
        ' Each call with an empty GUID generates a different one.
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidChar) Then
            sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
        Else
            sAuthority = guidChar
        End If
        ' The detail is "#" plus the property index, e.g. "#7", since the property has no database
        ' name here.
        Return CheckAndAssign( _
                    guidChar, _
                    sAuthority, _
                    GUID_TYPE.PROP, _
                    "#" & iProp) ' no db-def for prop name
    End Function

    ''' <summary>
    ''' 1st pass = validate
    ''' 2nd pass = save
    ''' </summary>
    Public Overrides Function AssignCatGUID(ByVal lang As Datasets.InfoDataSet.LangInfoDataTable, ByVal guidChar() As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidCat As String) As Boolean
        ' trust the guid that is provided
        Dim sAuthority As String
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCat) Then
            sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
        Else
            sAuthority = guidCat
        End If
        Return CheckAndAssign( _
                    guidCat, _
                    sAuthority, _
                    GUID_TYPE.CAT, _
                    "") ' no state
    End Function

    ''' <summary>
    ''' 1st pass = validate
    ''' 2nd pass = save
    ''' </summary>
    Public Overrides Function AssignPartGUID(ByVal guidCat As String, ByVal partVer As AlleVia.Common.SmapVersion, ByRef guidPart As String) As Boolean
        ' trust the guid that is provided
        Dim sAuthority As String
        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidPart) Then
            sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)

        Else
            sAuthority = guidPart
        End If
        Return CheckAndAssign( _
                    guidPart, _
                    sAuthority, _
                    GUID_TYPE.PART, _
                    "") ' no state
    End Function

    ''' <summary>
    ''' Same rule as the other members: a non-empty GUID is passed on as is, without any database
    ''' lookup.
    ''' </summary>
    Public Overrides Function AssignCustomGUID(ByVal strName As String, ByRef guidCustom As String) As Boolean
        ' trust the guid that is provided
        Dim sAuthority As String

        If AlleVia.Common.Streams.Guids.IsEmptyGuid(guidCustom) Then
            sAuthority = AlleVia.Common.Streams.Guids.GuidToString(System.Guid.NewGuid)
        Else
            sAuthority = guidCustom
        End If
        Return CheckAndAssign( _
                    guidCustom, _
                    sAuthority, _
                    GUID_TYPE.PART, _
                    "") ' no state
    End Function
End Class
End Namespace
