Imports System.Data.SqlClient
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Namespace GUIDS
''' <summary>
''' The GUID database GuidDBAuthority asks: categories by path and version with their characteristic
''' GUIDs, characteristics by name, class and unit class, custom properties by name.
''' </summary>
Public MustInherit Class GuidDBClient
    Implements IDisposable
    Public lm As LogMan

    Public MustOverride ReadOnly Property Type As GUID_DB
    Public MustOverride Function GetCatGUID(ByVal catPath As String, ByVal lang As Integer) As String
    Public MustOverride Function HasCatGUID(ByVal guidCat As String) As Boolean
    Public MustOverride Function GetCatID(ByVal guidCat As String, ByVal version As Integer) As Integer
    Public MustOverride Function GetCatProps(ByVal id_cat As Integer) As String()
    Public MustOverride Sub SetCategory(ByVal guidChar() As String, ByVal catPath As String, ByVal lang As Integer, ByVal guidCat As String, ByVal version As Integer)
    Public MustOverride Function GetPropGUID(ByVal name As String, ByVal propClass As PROP_CLASS, ByVal lang As Integer, ByVal unitClass As UNIT_CLASS) As String
    Public MustOverride Function GetPropID(ByVal guidProp As String) As Integer
    Public MustOverride Function IsStdID(ByVal id_prop As Integer) As Boolean
    Public MustOverride Sub SetProperty(ByVal name As String, ByVal lang As Integer, ByVal guidProp As String, ByVal unitClass As UNIT_CLASS, ByVal propClass As PROP_CLASS)
    Public MustOverride Function GetCustomGUID(ByVal name As String) As String
    Public MustOverride Sub SetCustom(ByVal name As String, ByVal guidCustom As String)
    Public MustOverride Sub Dispose() Implements IDisposable.Dispose
End Class

''' <summary>The GUID database on a SQL Server; the tables are made on first use. Missing names throw GuidNotFoundException.</summary>
Public Class MSSQLGuidDBClient
    Inherits GuidDBClient

    ''' <summary>
    ''' Built once by the constructor. m_Conn is opened lazily by Conn and set back to Nothing by
    ''' Dispose, so a query after Dispose opens a new connection.
    ''' </summary>
    Private ReadOnly m_ConnStr As String
    Private m_Conn As SqlConnection

    ''' <summary>
    ''' Each entry reads "name (columns)". Conn takes the text before the first space as the table
    ''' name and runs "CREATE TABLE" with the whole entry. The IDENTITY columns are filled by the
    ''' server, so SetCategory and SetProperty leave them out and read them back by guid.
    ''' </summary>
    Private Shared ReadOnly Tables As String() = {
        "guid_cat (id_cat INT IDENTITY(1,1) PRIMARY KEY, aguid NVARCHAR(40), version INT)",
        "guid_catlng (aguid NVARCHAR(40), id_lang INT, catpath NVARCHAR(255))",
        "guid_catprop (id_cat INT, aguid NVARCHAR(40))",
        "guid_prop (id_prop INT IDENTITY(1,1) PRIMARY KEY, aguid NVARCHAR(40), unitclass INT, propclass INT, std INT)",
        "guid_proplng (aguid NVARCHAR(40), id_lang INT, name NVARCHAR(255))",
        "guid_custom (name NVARCHAR(255), aguid NVARCHAR(40))"}

    ''' <summary>
    ''' An empty database name falls back to DB.Administrative.DB_PREFIX joined with
    ''' Settings.DBName. Nothing is opened here; the first query opens the connection.
    ''' </summary>
    Public Sub New(ByVal server As String, ByVal database As String, ByVal user As String, ByVal pwd As String)
        If database = "" Then database = DB.Administrative.DB_PREFIX & Settings.DBName
        m_ConnStr = DB.Administrative.ConnectionString(server, database, user, pwd)
    End Sub

    Public Overrides ReadOnly Property Type As GUID_DB
        Get
            Return GUID_DB.MsSQL
        End Get
    End Property

    ''' <summary>
    ''' The first call opens the connection and creates any table in Tables that INFORMATION_SCHEMA
    ''' does not list; later calls reuse it. m_Conn is assigned before the loop, so the Scalar and
    ''' Exec calls inside the loop reach Conn again without reopening or recursing.
    ''' </summary>
    Private Function Conn() As SqlConnection
        If m_Conn Is Nothing Then
            m_Conn = DB.Administrative.Open(m_ConnStr)
            For Each t As String In Tables
                Dim name As String = t.Substring(0, t.IndexOf(" "c))
                If CInt(Scalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @p0", name)) = 0 Then Exec("CREATE TABLE " & t)
            Next
        End If
        Return m_Conn
    End Function

    Private Function Command(ByVal sql As String, ByVal args() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, Conn())
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, args(i))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' ExecuteScalar gives Nothing for no row, and DBNull is mapped to Nothing too. Callers
    ''' therefore test a single value for "not found".
    ''' </summary>
    Private Function Scalar(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Using cmd = Command(sql, args)
            Dim o As Object = cmd.ExecuteScalar()
            Return If(IsDBNull(o), Nothing, o)
        End Using
    End Function

    Private Sub Exec(ByVal sql As String, ByVal ParamArray args() As Object)
        Using cmd = Command(sql, args)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Turns Nothing from Scalar into GuidNotFoundException, which carries the kind and the
    ''' searched key; any other value is returned as a string.
    ''' </summary>
    Private Shared Function Found(ByVal o As Object, ByVal t As GUID_TYPE, ByVal key As String) As String
        If o Is Nothing Then Throw New GuidNotFoundException(t, key)
        Return CStr(o)
    End Function

    ''' <summary>
    ''' Path and language must both match, because guid_catlng holds one path per guid and language.
    ''' </summary>
    Public Overrides Function GetCatGUID(ByVal catPath As String, ByVal lang As Integer) As String
        Return Found(Scalar("SELECT aguid FROM guid_catlng WHERE catpath = @p0 AND id_lang = @p1", catPath, lang), GUID_TYPE.CAT, catPath)
    End Function

    Public Overrides Function HasCatGUID(ByVal guidCat As String) As Boolean
        ' Only guid_catlng is counted, so a category is known once it has a path in some language.
        Return CInt(Scalar("SELECT COUNT(*) FROM guid_catlng WHERE aguid = @p0", guidCat)) > 0
    End Function

    Public Overrides Function GetCatID(ByVal guidCat As String, ByVal version As Integer) As Integer
        Dim o As Object = Scalar("SELECT id_cat FROM guid_cat WHERE aguid = @p0 AND version = @p1", guidCat, version)
        ' -1 stands for no row; the IDENTITY ids start at 1, so they are never negative.
        Return If(o Is Nothing, -1, CInt(o))
    End Function

    ''' <summary>
    ''' Lists the characteristic GUIDs stored for one category row; an unknown id gives an empty
    ''' array.
    ''' </summary>
    Public Overrides Function GetCatProps(ByVal id_cat As Integer) As String()
        Dim l As New List(Of String)
        Using cmd = Command("SELECT aguid FROM guid_catprop WHERE id_cat = @p0", {id_cat}), r = cmd.ExecuteReader()
            While r.Read()
                l.Add(r.GetString(0))
            End While
        End Using
        Return l.ToArray
    End Function

    Public Overrides Sub SetCategory(ByVal guidChar() As String, ByVal catPath As String, ByVal lang As Integer, ByVal guidCat As String, ByVal version As Integer)
        ' The category row and its characteristic list are written only when this guid and version
        ' pair is new. A repeated call keeps the first list and only replaces the path for lang. A
        ' new version of the same guid gets its own id_cat and its own list.
        If GetCatID(guidCat, version) < 0 Then
            Exec("INSERT INTO guid_cat (aguid, version) VALUES (@p0, @p1)", guidCat, version)
            ' The pair was absent before the insert, so this lookup finds the row just made and
            ' its server-assigned id.
            Dim id As Integer = GetCatID(guidCat, version)
            For Each g As String In guidChar
                Exec("INSERT INTO guid_catprop (id_cat, aguid) VALUES (@p0, @p1)", id, g)
            Next
        End If
        ' Delete then insert keeps at most one path per guid and language.
        Exec("DELETE FROM guid_catlng WHERE aguid = @p0 AND id_lang = @p1", guidCat, lang)
        Exec("INSERT INTO guid_catlng (aguid, id_lang, catpath) VALUES (@p0, @p1, @p2)", guidCat, lang, catPath)
    End Sub

    Public Overrides Function GetPropGUID(ByVal name As String, ByVal propClass As PROP_CLASS, ByVal lang As Integer, ByVal unitClass As UNIT_CLASS) As String
        ' The name is matched in one language, and class and unit class must match as well. The
        ' same name with another unit class therefore throws rather than returning another row.
        Return Found(Scalar("SELECT p.aguid FROM guid_prop p JOIN guid_proplng l ON l.aguid = p.aguid WHERE l.name = @p0 AND l.id_lang = @p1 AND p.propclass = @p2 AND p.unitclass = @p3",
                            name, lang, CInt(propClass), CInt(unitClass)), GUID_TYPE.PROP, name)
    End Function

    Public Overrides Function GetPropID(ByVal guidProp As String) As Integer
        Dim o As Object = Scalar("SELECT id_prop FROM guid_prop WHERE aguid = @p0", guidProp)
        Return If(o Is Nothing, -1, CInt(o))
    End Function

    ''' <summary>A standard characteristic is one marked so in the GUID database.</summary>
    Public Overrides Function IsStdID(ByVal id_prop As Integer) As Boolean
        ' Negative ids, such as the -1 from GetPropID, are answered without a query.
        If id_prop < 0 Then Return False
        Dim o As Object = Scalar("SELECT std FROM guid_prop WHERE id_prop = @p0", id_prop)
        ' A missing row or std = 0 gives False; SetProperty inserts std as 0.
        Return o IsNot Nothing AndAlso CInt(o) <> 0
    End Function

    Public Overrides Sub SetProperty(ByVal name As String, ByVal lang As Integer, ByVal guidProp As String, ByVal unitClass As UNIT_CLASS, ByVal propClass As PROP_CLASS)
        ' Unit class and property class are stored only when the guid is new. Later calls with
        ' other classes keep the stored ones and only replace the name for lang.
        If GetPropID(guidProp) < 0 Then Exec("INSERT INTO guid_prop (aguid, unitclass, propclass, std) VALUES (@p0, @p1, @p2, 0)", guidProp, CInt(unitClass), CInt(propClass))
        Exec("DELETE FROM guid_proplng WHERE aguid = @p0 AND id_lang = @p1", guidProp, lang)
        Exec("INSERT INTO guid_proplng (aguid, id_lang, name) VALUES (@p0, @p1, @p2)", guidProp, lang, name)
    End Sub

    Public Overrides Function GetCustomGUID(ByVal name As String) As String
        ' A missing name throws GuidNotFoundException with GUID_TYPE.PROP.
        Return Found(Scalar("SELECT aguid FROM guid_custom WHERE name = @p0", name), GUID_TYPE.PROP, name)
    End Function

    Public Overrides Sub SetCustom(ByVal name As String, ByVal guidCustom As String)
        ' Delete then insert leaves one GUID per custom name, the last one written.
        Exec("DELETE FROM guid_custom WHERE name = @p0", name)
        Exec("INSERT INTO guid_custom (name, aguid) VALUES (@p0, @p1)", name, guidCustom)
    End Sub

    ''' <summary>
    ''' Only the connection is released; the next query opens a new one through Conn and checks the
    ''' tables again.
    ''' </summary>
    Public Overrides Sub Dispose()
        If m_Conn IsNot Nothing Then m_Conn.Dispose()
        m_Conn = Nothing
    End Sub
End Class
End Namespace
