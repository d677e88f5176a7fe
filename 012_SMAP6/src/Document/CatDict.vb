Imports System.Data
Imports System.Data.SqlClient
Imports AlleVia.Common
Imports SMAP6.Base

Namespace Document
    ''' <summary>
    ''' The categories of the database by id, named in one language (LoadedLang; 0 before the
    ''' first load). Enumerates its categories; fills the category table of TableReportCat.
    ''' </summary>
    Public Class CatDict
        Implements IEnumerable, I_Reportable, IDisposable

        ''' <summary>
        ''' Keyed by category id; DB_Load writes each loaded category under its own id, so the key
        ''' always equals the category's id.
        ''' </summary>
        Private m_Cats As New Dictionary(Of Integer, Category)
        ''' <summary>
        ''' 0 means no load has run yet; Clear sets it back to 0.
        ''' </summary>
        Private m_Lang As Language = 0

        Public Event DataChange() Implements I_Reportable.DataChange

        Public ReadOnly Property LoadedLang As Language
            Get
                Return m_Lang
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal id_cat As Integer) As Category
            Get
                Dim c As Category = Nothing
                ' TryGetValue leaves c at Nothing when the id is absent, so an unknown id returns
                ' Nothing instead of throwing.
                m_Cats.TryGetValue(id_cat, c)
                Return c
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Cats.Count
            End Get
        End Property

        Public Sub DB_Load()
            DB_Load(Core.DbLanguage)
        End Sub

        ''' <summary>Loads every category with its names in lang (the database language where it has none).</summary>
        Public Sub DB_Load(ByVal lang As Language)
            ' The ids are collected and the connection closed before any category loads itself, so
            ' no connection stays open across the per-category loads.
            Dim ids As New List(Of Integer)
            Using conn As SqlConnection = DB.Administrative.Get_Connection()
                For Each r As DataRow In DB.Administrative.Fill(conn, "SELECT id_cat FROM Categories").Rows
                    ids.Add(CInt(r(0)))
                Next
            End Using
            For Each id As Integer In ids
                Dim c As New Category
                c.DB_Load_Cat(id)
                c.GetML()
                c.Lang = lang
                ' Assigning by key replaces an entry with the same id; entries whose id has left
                ' the Categories table are not removed here.
                m_Cats(id) = c
            Next
            ' The language is recorded only after every category has loaded; an exception in the
            ' loop leaves the old LoadedLang while some entries are already replaced.
            m_Lang = lang
            RaiseEvent DataChange()
        End Sub

        Public Sub Clear()
            For Each c As Category In m_Cats.Values
                ' Each category is disposed before the dictionary drops it, so the dictionary owns
                ' its Category objects.
                c.Dispose()
            Next
            m_Cats.Clear()
            m_Lang = 0
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Yields Category values, not key/value pairs; calling DB_Load or Clear while
            ' enumerating makes the Dictionary enumerator throw.
            Return m_Cats.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' T must be a dsCatReo.CatDataTable or the CType throws InvalidCastException; only T is
        ''' read, and the table is cleared and rebuilt with one row per category.
        ''' </summary>
        Public Sub Fill(ByRef T As DataTable, ByVal Pfilter As PropertyIDList, ByVal Dfilter As DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer) Implements I_Reportable.Fill
            Dim dt As dsCatReo.CatDataTable = CType(T, dsCatReo.CatDataTable)
            dt.Clear()
            For Each c As Category In m_Cats.Values
                dt.AddCatRow(c.ID, c.Branch, c.Specification, c.GUIDCat, c.Norma, c.Catalog, c.DisplayVersion)
            Next
            ' Marks the rebuilt rows Unchanged, so the refill does not show up as pending
            ' additions in the table.
            dt.AcceptChanges()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Clear()
        End Sub
    End Class
End Namespace
