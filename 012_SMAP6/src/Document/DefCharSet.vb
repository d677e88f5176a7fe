' Loads the property definitions from the merklng.xml file in the application's startup folder
' into one shared MerkLng dataset on first use, and turns its rows into I_SMAPProperty objects
' with their names per language. Read fills both shared caches together. merk, RemoveShortcuts and
' GetProp(String) call it lazily, and the other lookups go through merk. The prp table holds one
' row per property, and lng holds its names keyed by id_prop and id_lang.
Imports System.Data.OleDb
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.Config
Imports System.Windows.Forms
Namespace Document
Public Class DefCharSet
    Protected Shared m_merk As MerkLng
    Protected Shared m_shortcuts As Hashtable
    ''' <summary>
    ''' Both shared fields are set only after the whole table has been scanned. If the file read
    ''' throws, or a duplicate shortcut makes Add throw, both fields stay Nothing and the next
    ''' access retries the read.
    ''' </summary>
    Private Shared Sub Read()
        Dim m As New MerkLng
        FileServer.ReadXML(m, FileServer.BuildPath(Application.StartupPath, "merklng.xml"), XmlReadMode.Auto)
        Dim sc As New Hashtable
        For Each r As MerkLng.prpRow In m.prp
            ' Rows without a shortcut, or with "#", get no entry. "#" also keeps a row out of
            ' ReadAllDefChars.
            If Len(r.shortcut) > 0 AndAlso r.shortcut <> "#" Then
                sc.Add(r.shortcut, r.aGUID)
            End If
        Next
        m_shortcuts = sc
        m_merk = m
    End Sub
    Public Shared ReadOnly Property merk() As MerkLng
        Get
            If m_merk Is Nothing Then Read()
            Return m_merk
        End Get
    End Property
    ''' <summary>
    ''' Strips every %shortcut% token from pn, then replaces each pair of spaces by one in a single
    ''' pass. For example, "Pipe %DN% 50" becomes "Pipe  50" and then "Pipe 50". Three spaces in a
    ''' row still leave two.
    ''' </summary>
    Public Shared Function RemoveShortcuts(ByVal pn As String) As String
        If m_shortcuts Is Nothing Then Read()
        For Each s As String In m_shortcuts.Keys
            pn = pn.Replace("%" & s & "%", "")
        Next
        Return pn.Replace("  ", " ")
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown id. Unlike the GUID overload, this one does not set Unit,
    ''' CustomUnit or Label.
    ''' </summary>
    Public Shared Function GetProp(ByVal id As Integer) As I_SMAPProperty
        Dim p As New SMAPPropDef
        Dim row As MerkLng.prpRow = merk.prp.FindByid_prop(id)
        If row Is Nothing Then Return Nothing
        With row
            p.SmapType = CType(.smap_type, PROP_CLASS)
            p.UnitClass = CType(.unitclass, UNIT_CLASS)
            p.GUIDProp = .aGUID
            p.ID = .id_prop
        End With
        With merk.lng
            ' The filter is set on the table's shared DefaultView and stays in place after this
            ' call, so any other reader of merk.lng.DefaultView sees only this property's names.
            .DefaultView.RowFilter = "id_prop=" & id
            For Each v As DataRowView In .DefaultView
                With CType(v.Row, MerkLng.lngRow)
                    p.AddLangName(.name, CType(.id_lang, AlleVia.Common.Language))
                End With
            Next
        End With
        Return p
    End Function
    Public Shared Function GetProp(ByVal g As String) As I_SMAPProperty
        Dim p As New SMAPPropDef
        Dim row As MerkLng.prpRow
        If m_merk Is Nothing Then Read()
        Try
            ' Quotes are doubled so the GUID stays a literal in the filter expression. An empty
            ' result makes (0) throw, and the Catch turns that into Nothing.
            row = merk.prp.Select("aGUID='" & Replace(g, "'", "''") & "'")(0)
        Catch
            Return Nothing
        End Try
        If row Is Nothing Then Return Nothing
        With row
            p.SmapType = CType(.smap_type, PROP_CLASS)
            p.UnitClass = CType(.unitclass, UNIT_CLASS)
            p.GUIDProp = .aGUID
            p.ID = .id_prop
            ' Takes the unit from the unit class's default and clears the custom unit and label.
            p.Unit = Core.DefaultUnit(p.UnitClass)
            p.CustomUnit = ""
            p.Label = ""
        End With
        ' Uses Select rather than the shared DefaultView, so this overload leaves the view's
        ' filter untouched.
        Dim r() As DataRow = merk.lng.Select("id_prop=" & p.ID)
        For Each dr As DataRow In r
            With CType(dr, MerkLng.lngRow)
                p.AddLangName(.name, CType(.id_lang, AlleVia.Common.Language))
            End With
        Next
        Return p
    End Function

    ''' <summary>
    ''' Returns -1 when no row has the GUID. With several matches the first row's id is used.
    ''' </summary>
    Public Shared Function GetPropID(ByVal g As String) As Integer
        Dim r() As MerkLng.prpRow = merk.prp.Select("aGUID='" & Replace(g, "'", "''") & "'")
        If Not r Is Nothing AndAlso r.Length > 0 Then Return r(0).id_prop
        Return -1
    End Function
    Public Shared Function GetPropID(ByVal strName As String, ByVal lang As AlleVia.Common.Language) As Integer
        Dim r() As MerkLng.lngRow = merk.lng.Select("name='" & Replace(strName, "'", "''") & "' AND id_lang=" & lang)
        If Not r Is Nothing AndAlso r.Length > 0 Then Return r(0).id_prop
        Return -1
    End Function
    ''' <summary>
    ''' Builds each property through GetProp(Integer), so each added entry carries its language
    ''' names.
    ''' </summary>
    Public Shared Sub ReadAllDefChars(ByRef pa As I_PropArray)
        For Each r As MerkLng.prpRow In merk.prp
            If Not r.shortcut = "#" Then pa.Add(GetProp(r.id_prop))
        Next
    End Sub
End Class
End Namespace
