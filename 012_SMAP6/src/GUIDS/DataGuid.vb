' Chooses and drives the component that assigns GUIDs to SMAP characteristics, catalogs and parts.
' DataGuide pairs a GUID authority with an optional GUID database client, both picked from
' Settings or from constructor arguments. The client must be set first, because the DB and DBFILE
' authorities are built around it. The Assign methods wrap plain names and languages into dataset
' tables and forward them to the authority, returning False when there is none. GuidAuthority is
' the abstract base: its AssignGUIDs walks a SMAPInfo's properties, then its catalog, then its
' parts, and it exposes new-name events that DataGuide answers by asking the user in spec mode.
Imports System.Windows.Forms
Imports AlleVia.Base
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.Common.Streams.Datasets
Imports SMAP6.Base
Imports SMAP6.Common
Imports SMAP6.Document
Imports System.Data
Imports System.Data.SqlClient

Namespace GUIDS
''' <summary>
''' Holds the authority and the client for one session; Dispose releases both.
''' </summary>
Public Class DataGuide
    Inherits SMAP6.Base.SharedLogBase
    Implements IDisposable

#Region "Properties"
    ''' <summary>
    ''' WithEvents lets the handlers at the end of the class receive this authority's events;
    ''' assigning a new object moves the subscription to it.
    ''' </summary>
    Public WithEvents ga As GuidAuthority
    Public gdbc As GuidDBClient

    ''' <summary>
    ''' Returns -1 cast to the enum when no authority exists.
    ''' </summary>
    Public Property Authority As Base.GUID_AUTHORITY
        Get
            If ga Is Nothing Then Return CType(-1, Base.GUID_AUTHORITY)
            Return ga.Type
        End Get
        Set(ByVal value As SMAP6.Base.GUID_AUTHORITY)
            ' DB and DBFILE authorities receive the current gdbc, so Client must already be set;
            ' an unknown value throws before ga is touched.
            Select Case value
                Case Base.GUID_AUTHORITY.EMPTY
                    ga = New EmptyGuidAuthority
                Case Base.GUID_AUTHORITY.MY
                    ga = New MyGuidAuthority
                Case Base.GUID_AUTHORITY.DB
                    ga = New GuidDBAuthority(gdbc, False)
                Case Base.GUID_AUTHORITY.DBFILE
                    ga = New SmapDBAuthority(gdbc)
                Case Else
                    Throw New NotSupportedException("ga=" & value.ToString)
            End Select
            ' The authority logs through the same LogMan as this object.
            If ga IsNot Nothing Then
                ga.lm = lm
            End If
        End Set
    End Property

    Public Property Client As SMAP6.Base.GUID_DB
        Get
            If gdbc Is Nothing Then Return CType(-1, Base.GUID_DB)
            Return gdbc.Type
        End Get
        Set(ByVal value As SMAP6.Base.GUID_DB)
            ' Setting -1 disposes and drops the client, and MsSQL disposes any previous client and
            ' opens a new one from Settings; other database types throw.
            Select Case value
                Case CType(-1, Base.GUID_DB)
                    If gdbc IsNot Nothing Then gdbc.Dispose()
                    gdbc = Nothing
                Case Base.GUID_DB.MsSQL
                    If gdbc IsNot Nothing Then gdbc.Dispose()
                    gdbc = New MSSQLGuidDBClient(Settings.DBServer, Settings.GUIDDBName, Settings.DBServerUser, Settings.DBServerPwd)

                Case Else
                    Throw New NotSupportedException("gdbc=" & value.ToString)
            End Select
            If gdbc IsNot Nothing Then
                gdbc.lm = lm
            End If
        End Set
    End Property

    Protected Shared m_dg As DataGuide
    ''' <summary>
    ''' Created on first access with the default constructor, which reads both choices from
    ''' Settings.
    ''' </summary>
    Public Shared ReadOnly Property dg As DataGuide
        Get
            If m_dg Is Nothing Then m_dg = New DataGuide
            Return m_dg
        End Get
    End Property

    ''' <summary>
    ''' When True, the event handlers below refuse new catalog names and characteristics unless the
    ''' user confirms.
    ''' </summary>
    Public bSpecMode As Boolean = False

#End Region

#Region "Constructor & Destructor"
    Public Sub New()
        ' Client is assigned before Authority in each constructor because the DB authorities
        ' capture gdbc when they are created.
        Client = Settings.GUIDDBType
        Authority = Settings.GUIDAuthorityMode

    End Sub

    Public Sub New(ByVal gat As Base.GUID_AUTHORITY)
        Client = Settings.GUIDDBType
        Authority = gat
    End Sub

    Public Sub New(ByVal gat As Base.GUID_AUTHORITY, ByVal gdb As SMAP6.Base.GUID_DB)
        Client = gdb
        Authority = gat
    End Sub

    ''' <summary>
    ''' Uses a client supplied by the caller instead of creating one; Dispose still disposes it.
    ''' </summary>
    Public Sub New(ByVal gat As Base.GUID_AUTHORITY, ByVal gdbc As GuidDBClient)
        Me.gdbc = gdbc
        Authority = gat
    End Sub

    Public Sub New(ByVal gat As Base.GUID_AUTHORITY, ByVal gdb As Base.GUID_DB, _
                    ByVal gdbDataBase As String, _
                    Optional ByVal gdbServer As String = "", _
                    Optional ByVal gdbLogin As String = "", _
                    Optional ByVal gdbPassword As String = "")

        ' DB and DBFILE fall out of the Select into the throw, MY returns after creating its
        ' authority, and every other value jumps past the throw to EmptyGa.
        Select Case gat
            Case Base.GUID_AUTHORITY.DB, Base.GUID_AUTHORITY.DBFILE
            Case Base.GUID_AUTHORITY.MY
                ga = New MyGuidAuthority
                Exit Sub
            Case Else
                GoTo EmptyGa
        End Select

        Throw New NotSupportedException("gdbc=" & Client.ToString)
EmptyGa:
        ga = New EmptyGuidAuthority
    End Sub

    ''' <summary>
    ''' Disposes the authority before the client that DB authorities were built with, and clears
    ''' both fields so a second call does nothing.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
        If ga IsNot Nothing Then
            ga.Dispose()
            ga = Nothing
        End If
        If gdbc IsNot Nothing Then
            gdbc.Dispose()
            gdbc = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Names the authority and its source, e.g. MY followed by Settings.GUIDServer, or DB followed
    ''' by user:database@server for Oracle and MsSQL clients; other cases return only the authority
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = Authority.ToString
        Select Case Authority
            Case Base.GUID_AUTHORITY.MY
                s &= " " & Settings.GUIDServer
            Case Base.GUID_AUTHORITY.DB
                Select Case Client
                    Case Base.GUID_DB.Oracle, Base.GUID_DB.MsSQL
                        s &= " " & Settings.GUIDUserName & ":" & Settings.GUIDDBName & "@" & Settings.GUIDServer
                End Select

            Case Base.GUID_AUTHORITY.DBFILE

                Select Case Settings.DBType
                    Case SMAP6.Base.DB.Executive.DBType.Oracle, SMAP6.Base.DB.Executive.DBType.MsSQL
                        s &= " " & Settings.DBName & "@" & Settings.DBServer
                End Select
        End Select
        Return s
    End Function

#End Region

#Region "Interface"
    ''' <summary>
    ''' Forwards with search mode off, so mismatches are logged rather than thrown; bWritePartGUID
    ''' stays set on the authority for later calls.
    ''' </summary>
    Public Function AssignGUIDs(ByRef si As SMAPInfo, ByVal lm As SMAP6.Base.LogMan, Optional ByVal bWritePartGUID As Boolean = True) As Boolean
        If ga Is Nothing Then Return False
        ga.bWritePartGUID = bWritePartGUID
        Return ga.AssignGUIDs(si, lm, False)
    End Function


    Public Function AssignCustomGUID(ByVal strName As String, ByRef guidCustom As String) As Boolean
        If ga Is Nothing Then Return False
        Return ga.AssignCustomGUID(strName, guidCustom)
    End Function

    ''' <summary>
    ''' names is indexed by the positions of langs, so it needs at least as many entries, and empty
    ''' names are skipped. Every row is filed under property index 0, which matches the index passed
    ''' on.
    ''' </summary>
    Public Function AssignCharGUID(ByVal names() As String, ByVal langs() As Integer, ByVal nPropClass As PROP_CLASS, ByVal nUnitClass As UNIT_CLASS, ByRef guidChar As String) As Boolean
        If ga Is Nothing Then Return False
        Dim Lang As New PropertyDataSet.LangDataTable
        For i As Integer = 0 To langs.Length - 1
            If Len(names(i)) > 0 Then
                Lang.AddLangRow(0, langs(i), names(i))
            End If
        Next
        Return ga.AssignCharGUID(Lang, 0, nPropClass, nUnitClass, guidChar)
    End Function

    ''' <summary>
    ''' Filters languages the same way as AssignCharGUID, with an empty third column in each row;
    ''' partVer is wrapped in a SmapVersion.
    ''' </summary>
    Public Function AssignCatGUID(ByVal names() As String, ByVal langs() As Integer, ByVal guidChar() As String, ByVal partVer As Integer, ByRef guidCat As String) As Boolean
        If ga Is Nothing Then Return False
        Dim Lang As New InfoDataSet.LangInfoDataTable
        For i As Integer = 0 To langs.Length - 1
            If Len(names(i)) > 0 Then
                Lang.AddLangInfoRow(langs(i), names(i), "")
            End If
        Next
        Return ga.AssignCatGUID(Lang, guidChar, New AlleVia.Common.SmapVersion(partVer), guidCat)
    End Function

    Public Function AssignPartGUID(ByVal guidCat As String, ByVal partVer As Integer, ByRef guidPart As String) As Boolean
        If ga Is Nothing Then Return False
        Return ga.AssignPartGUID(guidCat, New SmapVersion(partVer), guidPart)
    End Function

    ''' <summary>
    ''' In spec mode a new catalog name is refused unless the user answers Yes to the localized
    ''' question; outside spec mode Cancel keeps its default False.
    ''' </summary>
    Private Sub ga_NewCatNameEvent(ByVal e As GuidAuthority.CatNameEventArgs) Handles ga.NewCatNameEvent
        If bSpecMode Then
            e.Cancel = True
            Dim strText As String = Singleton(Of LRS).Instance("guidAllowNewCatName", "#<guidAllowNewCatName>") & " '" & e.strCat & "' [" & CStr(e.guidCat) & "]"
            If lm.Log(strText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, SMAP6.Base.LogMan.LOG_MODE.ALL, Nothing) = MsgBoxResult.Yes Then e.Cancel = False
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation rule as for catalog names, applied to a new characteristic.
    ''' </summary>
    Private Sub ga_NewCharEvent(ByVal e As GuidAuthority.NewCharEventArgs) Handles ga.NewCharEvent
        If bSpecMode Then
            e.Cancel = True
            Dim strText As String = Singleton(Of LRS).Instance("guidAllowNewChar", "#<guidAllowNewChar>") & " '" & e.strChar & "'"
            If lm.Log(strText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, SMAP6.Base.LogMan.LOG_MODE.ALL, Nothing) = MsgBoxResult.Yes Then e.Cancel = False
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Base for GUID sources: subclasses decide how each GUID is found or created, while AssignGUIDs
''' fixes the order of the calls and the error handling.
''' </summary>
Public MustInherit Class GuidAuthority
    Inherits SMAP6.Base.SharedLogBase
    Implements IDisposable

#Region "Properties"
    Public MustOverride ReadOnly Property Type As Base.GUID_AUTHORITY
    ''' <summary>
    ''' Set by AssignGUIDs for each run; when True, CheckAndAssign throws on mismatches instead of
    ''' logging them.
    ''' </summary>
    Protected bSearchMode As Boolean = False
    ''' <summary>
    ''' Set by DataGuide.AssignGUIDs before each run.
    ''' </summary>
    Friend bWritePartGUID As Boolean = True


    Public Event NewCatNameEvent(ByVal e As GuidAuthority.CatNameEventArgs)
    ''' <summary>
    ''' Lets subclasses raise NewCatNameEvent; handlers report their decision through Cancel.
    ''' </summary>
    Protected Sub NewCatName(ByVal e As CatNameEventArgs)
        RaiseEvent NewCatNameEvent(e)
    End Sub
    Public Class CatNameEventArgs
        Inherits EventArgs
        Public Cancel As Boolean = False
        Public strCat As String
        Public guidCat As String
        Public Sub New(ByVal strCat As String, ByVal guidCat As String)
            Me.strCat = strCat
            Me.guidCat = guidCat
        End Sub
    End Class

    Public Event NewCharEvent(ByVal e As GuidAuthority.NewCharEventArgs)
    Protected Sub NewChar(ByVal e As NewCharEventArgs)
        RaiseEvent NewCharEvent(e)
    End Sub
    Public Class NewCharEventArgs
        Inherits EventArgs
        Public Cancel As Boolean = False
        Public strChar As String
        Public Sub New(ByVal strChar As String)
            Me.strChar = strChar
        End Sub
    End Class

#End Region

#Region "Constructor & Destructor"
    Protected Sub New()
    End Sub
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
    End Sub
#End Region

    Public MustOverride Function AssignCharGUID( _
    ByVal lang As AlleVia.Common.Streams.Datasets.PropertyDataSet.LangDataTable _
    , ByVal iProp As Integer _
    , ByVal nPropClass As PROP_CLASS _
    , ByVal nUnitClass As UNIT_CLASS _
    , ByRef guidChar As String) As Boolean

    Public MustOverride Function AssignCatGUID( _
    ByVal lang As AlleVia.Common.Streams.Datasets.InfoDataSet.LangInfoDataTable _
    , ByVal guidChar() As String _
    , ByVal partVer As SmapVersion _
    , ByRef guidCat As String) As Boolean

    Public MustOverride Function AssignPartGUID(ByVal guidCat As String, ByVal partVer As SmapVersion, ByRef guidPart As String) As Boolean
    Public MustOverride Function AssignCustomGUID(ByVal strName As String, ByRef guidCustom As String) As Boolean

#Region "Assign GUIDs"

    ''' <summary>
    ''' Fills in the property, catalog and part GUIDs of si in that order, because the catalog call
    ''' needs the collected characteristic GUIDs. A failed assignment sets the result to False, but
    ''' the remaining ones still run.
    ''' </summary>
    Public Overridable Function AssignGUIDs(ByRef si As SMAPInfo, ByVal lm As SMAP6.Base.LogMan, Optional ByVal bSearchMode As Boolean = False) As Boolean

        Dim ok As Boolean = True

        Me.bSearchMode = bSearchMode

        ' The caller's LogMan is used only during this run; Finally restores the previous one even
        ' when an exception escapes.
        Dim lmOld As SMAP6.Base.LogMan = Me.lm
        Me.lm = lm
        Try
            'Read char definitions
            Dim guidChar(si.pm.nPropSum - 1) As String
            Dim i As Integer, guid As String

            For i = 0 To si.pm.nPropSum - 1
                guid = si.pm.guidProp(i)
                Streams.Guids.CheckGuid(guid)
                guidChar(i) = si.pm.guidProp(i)
                ' The current GUID is passed ByRef so the override can replace it, and the result
                ' is then written back with setGuidProp.
                If Not AssignCharGUID(si.pm.pds.Lang, i, si.pm.nPropClass(i), si.pm.nUnitClass(i), guidChar(i)) Then ok = False
                si.pm.setGuidProp(i, guidChar(i))
            Next i

            'Read catalog info
            Streams.Guids.CheckGuid(si.stream.SH.guidCat)
            ' SH.guidCat is passed ByRef so the stream's catalog GUID can be replaced.
            If Not AssignCatGUID(si.ids.LangInfo, guidChar, si.stream.SH.PartVersion, si.stream.SH.guidCat) Then ok = False

            'Read part guid
            Select Case si.nStreamType
                Case STREAM_TYPE.SINGLESTREAM
                    Streams.Guids.CheckGuid(si.ss.SD.guidPart)
                    If Not AssignPartGUID(si.stream.SH.guidCat, si.stream.SH.PartVersion, si.ss.SD.guidPart) Then ok = False
                Case STREAM_TYPE.MULTISTREAM
                    Dim icat As Integer
                    ' Each part of a multistream gets its own part GUID under the same catalog and
                    ' version.
                    For icat = 0 To si.ms.nPartCount - 1
                        Streams.Guids.CheckGuid(si.ms.SD(icat).guidPart)
                        If Not AssignPartGUID(si.stream.SH.guidCat, si.stream.SH.PartVersion, si.ms.SD(icat).guidPart) Then ok = False
                    Next
            End Select

        Catch ex1 As ChangeCatNameGuidException
            ' These three exception types always reach the caller, whatever the search mode.
            Throw ex1
        Catch ex2 As NewCatNameException
            Throw ex2
        Catch ex3 As GuidNotFoundException
            Throw ex3

        Catch ex As Exception
            ' Other errors reach the caller only in search mode; otherwise they are logged and the
            ' run reports False.
            If bSearchMode Then Throw ex
            lm.Log(ex, SMAP6.Base.LogMan.LOG_MODE.ALL)
            ok = False
        Finally
            Me.lm = lmOld
        End Try

        Return ok

    End Function

    ''' <summary>
    ''' Compares the old and new GUID by value. If they are equal it returns True and leaves og
    ''' alone; otherwise og is overwritten with ng and False is returned. An empty og logs a
    ''' NewGuidException, and a different og logs a GuidMismatchException or, in search mode, throws
    ''' it before og changes; PROP_VALID_VAL_GUID cases are never logged.
    ''' </summary>
    Protected Overridable Function CheckAndAssign(ByRef og As String, ByVal ng As String, ByVal gt As Streams.GUID_TYPE, Optional ByVal err As String = "") As Boolean
        If Streams.Guids.GuidFromString(og).Equals(Streams.Guids.GuidFromString(ng)) Then Return True
        If Streams.Guids.IsEmptyGuid(og) Then
            If gt <> Streams.GUID_TYPE.PROP_VALID_VAL_GUID Then
                SMAP6.Base.SharedLogBase.Log(New NewGuidException(gt, ng & "; " & err))
            End If
        Else
            Dim ex As New GuidMismatchException(gt, og & " >> " & ng & "; " & err)
            If bSearchMode Then Throw ex
            If gt <> Streams.GUID_TYPE.PROP_VALID_VAL_GUID Then
                SMAP6.Base.SharedLogBase.Log(ex)
            End If
        End If
        og = ng
        Return False
    End Function


#End Region

End Class

End Namespace
