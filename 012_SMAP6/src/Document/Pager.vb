' Pages through the documents that match a DBFilter, keeping only the current page in a
' MultiDocArray. When the filter raises AfterUpdate or DB_LoadWithFilter is called,
' onFilterChanged drops the old temp tables and resets the count. DBDoc.ProcessFilter then builds
' a filter temp table and DBDoc.Loadpager builds a sort temp table from it, after which Page is
' set to StartPage. Setting Page works out a record offset and calls DBDoc.pg_LoadPage on the sort
' table, then raises DataChange, PageChanged and the first/last page events. Count can only be set
' to a nonzero value while _DuringLoad is true, a flag that onFilterChanged and clear manage.
' ValsDict stores I_Value objects keyed by their property id as a string.
Imports SMAP6.Base.DB
Namespace Document

    Public Class Pager
        Implements Base.I_Pager, Base.I_Reportable, Base.I_Filtrable, IDisposable, Base.I_DocEnumerable


#Region "IDisposable Support"

        ''' <summary>
        ''' Unhooks the filter so a later AfterUpdate no longer reloads this pager, then drops any
        ''' temp tables it still holds.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not m_Filter Is Nothing Then
                RemoveHandler m_Filter.AfterUpdate, AddressOf onFilterChanged
            End If
            deleteTempTbls()
            _is_disposed = True
        End Sub

#End Region

        Public Loaded As Boolean = False
        Private m_StartPage As Integer = 1

        ''' <summary>
        ''' Names of the database temp tables built by onFilterChanged; an empty string means no
        ''' table exists, and deleteTempTbls resets both to empty.
        ''' </summary>
        Private _TempTableFilter As String = ""
        Private _TempTableSort As String = ""


        Protected m_Count As Integer
        Protected m_DocPerPage As Integer
        Protected m_PageCount As Integer
        Protected m_Page As Integer


        Protected m_Filter As Base.DBFilter
        Protected m_PagerType As Base.I_Pager.PagerSortType
        Protected m_SortOrderAsc As Boolean
        ''' <summary>
        ''' A value of -1 means no document-attribute sort. SortBYDOC and SortByID_Prop clear each
        ''' other, so at most one sort key is set through them.
        ''' </summary>
        Protected m_SortDocAtt As Base.DOCATTRIB = CType(-1, Base.DOCATTRIB)
        Protected m_SortIDP As Base.PagerSortIDInfo = Nothing

        ''' <summary>
        ''' Set once a page has been loaded through Page, and reset by onFilterChanged before the
        ''' start page is loaded.
        ''' </summary>
        Private _PageLoaded As Boolean = False '// just the initial flag of loaded page
        ''' <summary>
        ''' Gates the Count setter: a nonzero count is accepted only while this is true.
        ''' </summary>
        Private _DuringLoad As Boolean = False
        Private _is_disposed As Boolean

        Protected m_Data As Base.I_SMAPDocArray


        Public Event OnFirstPage() Implements Base.I_Pager.OnFirstPage

        Public Event OnLastPage() Implements Base.I_Pager.OnLastPage

        Public Event PageChanged() Implements Base.I_Pager.PageChanged

        ''' <summary>
        ''' Loading mode specification
        ''' </summary>
        Property PagerType() As Base.I_Pager.PagerSortType Implements Base.I_Pager.PagerType
            Get
                Return m_PagerType
            End Get
            Set(Value As Base.I_Pager.PagerSortType)
                If Value <> m_PagerType Then
                    m_PagerType = Value
                    If Loaded Then
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property Data() As Base.I_SMAPDocArray Implements Base.I_Pager.Data
            Get
                If m_Data Is Nothing Then
                    ' Created on first access. Its DataChange is re-raised as this pager's
                    ' DataChange, so listeners of the pager also hear of changes made inside the
                    ' array.
                    m_Data = New MultiDocArray(True)

                    AddHandler m_Data.DataChange, AddressOf on_m_dataChanged

                End If
                Return m_Data

            End Get
        End Property

        Protected Sub on_m_dataChanged()
            RaiseEvent DataChange()
        End Sub


        ''' <summary>
        ''' Total amount of docs, returns the nummer of docs that match the filter - in pager mode
        ''' </summary>
        Public Property Count() As Integer Implements Base.I_Pager.Count
            Get
                Return m_Count
            End Get
            Set(ByVal Value As Integer)
                ' Zero is always accepted and also sets PageCount to 0; clear relies on this.
                If Value = 0 Then
                    m_Count = Value
                    PageCount = 0
                    Return
                End If

                If Me._DuringLoad Then
                    m_Count = Value
                    If m_DocPerPage = 0 Then
                        Throw New Exception("DocPerPage property cannot be zero")
                    End If
                    ' Ceiling division, for example 25 documents at 10 per page gives 25 \ 10 = 2
                    ' with remainder 5, so 3 pages.
                    PageCount = m_Count \ m_DocPerPage
                    If m_Count Mod m_DocPerPage > 0 Then
                        PageCount += 1
                    End If
                Else
                    Throw New Exception("Cannot change COUNT property ")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get the number of displayed documents per Page Number
        ''' </summary>
        Property DocPerPage() As Integer Implements Base.I_Pager.DocPerPage
            Get
                Return m_DocPerPage
            End Get
            Set(ByVal Value As Integer)
                m_DocPerPage = Value
                ' Value is used as a Boolean here, so PageCount is recomputed only when there are
                ' documents and the new size is nonzero. A zero size leaves PageCount unchanged.
                If Count > 0 AndAlso Value Then
                    PageCount = m_Count \ m_DocPerPage

                    If m_Count Mod m_DocPerPage > 0 Then
                        PageCount += 1
                    End If

                End If
            End Set
        End Property

        Public Sub FirstPage() Implements Base.I_Pager.FirstPage
            Page = 1
        End Sub

        Public Sub LastPage() Implements Base.I_Pager.LastPage
            Page = PageCount
        End Sub
        ''' <summary>
        ''' Past the last page the Page setter throws ArgumentException, which is swallowed, so the
        ''' pager stays where it is. PrevPage does the same below page 1.
        ''' </summary>
        Public Sub NextPage() Implements Base.I_Pager.NextPage
            Try
                Page += 1
            Catch ex As System.ArgumentException

            End Try
        End Sub
        Public Sub PrevPage() Implements Base.I_Pager.PrevPage
            Try
                Page -= 1
            Catch ex As ArgumentException

            End Try
        End Sub

        ''' <summary>
        ''' LOAD page number (1-based)
        ''' </summary>
        Public Property Page() As Integer Implements Base.I_Pager.Page
            Get
                Return m_Page
            End Get
            Set(value As Integer)

                ' With no documents, any requested value gives page 0, and both OnFirstPage and
                ' OnLastPage fire along with DataChange.
                If Count = 0 Then
                    m_Page = 0

                    RaiseEvent OnFirstPage()
                    RaiseEvent OnLastPage()
                    RaiseEvent DataChange()


                ElseIf value > PageCount Then
                    Throw New System.ArgumentException("Page number cannot exceed number of pages")
                ElseIf value < 1 Then
                    Throw New System.ArgumentException("Page number cannot be lower than 1")
                Else
                    m_Page = value

                    ' The previous page's documents are removed before the new page is read into
                    ' Data.
                    Data.Clear()

                    'this sub receives the absolute first record, unconsidering sortattib asc/desc 

                    'Validate that are specified properties to sort by

                    Dim start As Integer
                    ' With a sort key and descending order, pages are counted back from the end of
                    ' the sort table. For example, with Count 25 and 10 per page, page 1 loads 10
                    ' records from offset 15 and page 2 loads 10 from offset 5. Page 3 gives start
                    ' -5, so it loads 10 + (-5) = 5 records from offset 0.
                    If (Not SortByID_Prop Is Nothing) Or (Not SortBYDOC = -1) Then
                        If SortOrderASC = False Then

                            start = Count - (m_Page * m_DocPerPage)
                            Dim num_records As Integer

                            If start < 1 Then
                                num_records = m_DocPerPage + start
                                start = 0
                            Else
                                num_records = m_DocPerPage
                            End If
                            DBDoc.pg_LoadPage(Me, _TempTableSort, start, num_records)

                        Else
                            start = ((m_Page - 1) * m_DocPerPage)
                            DBDoc.pg_LoadPage(Me, _TempTableSort, start, m_DocPerPage)
                        End If
                    Else
                        ' Without a sort key, offsets run forward, so page 3 at 10 per page starts
                        ' at offset 20.
                        start = ((m_Page - 1) * m_DocPerPage)
                        DBDoc.pg_LoadPage(Me, _TempTableSort, start, m_DocPerPage)
                    End If

                    RaiseEvent DataChange()
                    RaiseEvent PageChanged()

                    ' On a single page both OnFirstPage and OnLastPage fire.
                    If value = 1 Then
                        RaiseEvent OnFirstPage()
                    End If
                    If value = PageCount Then
                        RaiseEvent OnLastPage()
                    End If


                    _PageLoaded = True

                End If
            End Set
        End Property

        Public Property PageCount() As Integer
            Get
                Return m_PageCount
            End Get
            Set(ByVal Value As Integer)
                m_PageCount = Value
            End Set
        End Property

        Public Sub LoadAllPages() Implements Base.I_Pager.LoadAllPages
            ' Count is used as a Boolean. Making the page size equal to Count gives one page
            ' holding every matching document, which is then loaded.
            If Count Then
                Me.DocPerPage = Count
                Page = 1
            End If
        End Sub

        Public Event DataChange() Implements Base.I_Reportable.DataChange

        Friend Sub Fill(ByRef DT As DataTable, ByVal Pfilter As Base.PropertyIDList, Dfilter As Base.DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer) Implements Base.I_Reportable.Fill
            ' Delegates to the page's MultiDocArray, so only documents of the current page are
            ' filled into DT.
            CType(Data, MultiDocArray).Fill(DT, Pfilter, Dfilter, FilterChanged, units, RemoveC, SortCOl)
        End Sub


        Friend Sub DB_LoadWithFilter()
            ' Runs the same full reload as a filter update.
            onFilterChanged()
        End Sub
        Private Sub DB_LoadWithFilter_i() Implements Base.I_Filtrable.DB_LoadWithFilter
            DB_LoadWithFilter()
        End Sub
        ''' <summary>
        ''' set the DBFilter of current pager , load new docs according toit
        ''' </summary>
        Property Filter() As Base.DBFilter Implements Base.I_Filtrable.Filter
            Get
                ' A default filter is created on first access and subscribed, so later updates to
                ' it reload the pager.
                If m_Filter Is Nothing Then
                    m_Filter = New Base.DBFilter()
                    AddHandler m_Filter.AfterUpdate, AddressOf onFilterChanged

                End If

                Return m_Filter
            End Get
            Set(ByVal Value As Base.DBFilter)
                ' The old filter is unhooked before the new one is hooked, so an update to the old
                ' filter no longer reloads this pager.
                If Not m_Filter Is Nothing Then
                    RemoveHandler m_Filter.AfterUpdate, AddressOf onFilterChanged

                End If
                m_Filter = Nothing

                Me.m_Filter = Value
                AddHandler m_Filter.AfterUpdate, AddressOf onFilterChanged

            End Set
        End Property

        ''' <summary>
        ''' Order matters here: clear drops the old tables and sets Count to 0, and only then is
        ''' _DuringLoad raised so that the load can set Count. If either temp table name comes back
        ''' empty, Loaded stays false and no page is loaded.
        ''' </summary>
        Public Sub onFilterChanged()

            'drop the previous temp tables
            clear()
            _DuringLoad = True
            Loaded = False
            _TempTableFilter = DBDoc.ProcessFilter(Filter)
            If _TempTableFilter <> "" Then

                _TempTableSort = DBDoc.Loadpager(Me, _TempTableFilter)

                If _TempTableSort <> "" Then
                    Loaded = True
                    _PageLoaded = False
                    ' _DuringLoad is cleared before Page is set, so Count is fixed again once
                    ' paging starts.
                    _DuringLoad = False
                    ' StartPage is clamped to PageCount, so a stored start page beyond the new
                    ' result still lands on the last page.
                    Page = StartPage
                End If
            End If

        End Sub

        Property SortOrderASC() As Boolean Implements Base.I_Pager.SortOrderASC
            Get
                Return m_SortOrderAsc
            End Get
            Set(ByVal Value As Boolean)

                m_SortOrderAsc = Value
            End Set
        End Property


        Property SortBYDOC() As Base.DOCATTRIB Implements Base.I_Pager.SortBYDOC
            Get
                Return m_SortDocAtt
            End Get
            Set(ByVal Value As Base.DOCATTRIB)

                ' Choosing a document attribute drops any property sort, and DOCPATH is stored as
                ' FILEPATH.
                m_SortIDP = Nothing
                m_SortDocAtt = Value
                If Value = Base.DOCATTRIB.DOCPATH Then
                    m_SortDocAtt = Base.DOCATTRIB.FILEPATH
                End If

            End Set
        End Property

        Property SortByID_Prop() As Base.PagerSortIDInfo Implements Base.I_Pager.SortByID_Prop
            Get
                Return m_SortIDP
            End Get
            Set(ByVal Value As Base.PagerSortIDInfo)
                ' Choosing a property sort drops the document-attribute sort by setting it to -1.
                m_SortDocAtt = -1
                m_SortIDP = Value

            End Set
        End Property


        Public Sub EventRememberStart()

            ' Forwards directly to m_Data, the array created by the Data property.
            m_Data.EventRememberStart()
        End Sub
        Public Sub EventRememberEnd()

            m_Data.EventRememberEnd()

        End Sub

        Public Sub clear() Implements Base.I_Pager.clear
            deleteTempTbls()
            Data.Clear()
            ' Count = 0 takes the early-return path in its setter, which also sets PageCount to 0.
            ' _DuringLoad is left false afterwards.
            _DuringLoad = True
            Count = 0
            _DuringLoad = False
        End Sub


        Property StartPage() As Integer Implements Base.I_Pager.StartPage
            Set(value As Integer)
                m_StartPage = value
            End Set
            Get
                ' For example, a stored start page of 5 with 3 pages returns 3. With no pages it
                ' returns 0.
                If m_StartPage <= PageCount Then
                    Return m_StartPage
                Else
                    Return PageCount
                End If
            End Get
        End Property

        Private Sub deleteTempTbls()

            If _TempTableFilter <> "" Then
                Base.DB.Administrative.DropTempTable(_TempTableFilter)
            End If
            ' The sort table can have the same name as the filter table, and in that case it is
            ' not dropped a second time.
            If _TempTableSort <> "" And _TempTableSort <> _TempTableFilter Then
                Base.DB.Administrative.DropTempTable(_TempTableSort)
            End If
            _TempTableFilter = ""
            _TempTableSort = ""

        End Sub


        ''' <summary>
        ''' Lookups reach only the documents of the currently loaded page.
        ''' </summary>
        Public ReadOnly Property Item(ByVal id As Integer) As Base.I_Document Implements Base.I_DocEnumerable.Item
            Get
                Return Data.Item(id)
            End Get
        End Property
        Public ReadOnly Property Item(ByVal Filepath As String) As Base.I_Document Implements Base.I_DocEnumerable.Item
            Get
                Return Data.Item(Filepath)
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Data.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' Keys are property ids turned into strings. Adding a second value with the same ID_Prop
    ''' throws, and reading a missing id returns Nothing.
    ''' </summary>
    Public Class ValsDict : Inherits Collections.DictionaryBase
        Implements Base.I_ValArray

        Default Public ReadOnly Property Item(id_prop As Integer) As Base.I_Value Implements Base.I_ValArray.Item
            Get
                Return CType(Dictionary.Item(id_prop.ToString), Base.I_Value)
            End Get

        End Property


        ReadOnly Property Keys As ICollection Implements Base.I_ValArray.Keys
            Get
                Return Dictionary.Keys
            End Get
        End Property
        ReadOnly Property Values As ICollection Implements Base.I_ValArray.Values
            Get
                Return Dictionary.Values
            End Get
        End Property


        Public Sub Add(value As Base.I_Value) Implements Base.I_ValArray.Add
            Dictionary.Add(value.ID_Prop.ToString, value)

        End Sub


        Public Function Contains(id_prop As Integer) As Boolean Implements Base.I_ValArray.Contains
            Return Dictionary.Contains(id_prop.ToString)
        End Function

        Public Sub Delete(id_prop As Integer) Implements Base.I_ValArray.Delete
            Dictionary.Remove(id_prop.ToString)

        End Sub

        ''' <summary>
        ''' Returns a new ValueDef without adding it to the dictionary.
        ''' </summary>
        Public Overloads Function getNew() As Base.I_Value Implements Base.I_ValArray.getNew
            Return New ValueDef
        End Function
        ''' <summary>
        ''' Concatenates each stored value's ToString between braces, in the dictionary's own order.
        ''' </summary>
        Public Overrides Function ToString() As String Implements Base.I_ValArray.ToString
            Dim output As String = "{ PropertyValsDict : " & vbCrLf
            Dim val As DictionaryEntry

            For Each val In Me

                output += val.Value.ToString
            Next

            Return output & " } " & vbCrLf
        End Function

        Public Overloads Sub Clear() Implements Base.I_ValArray.Clear
            MyBase.Clear()
        End Sub

    End Class


End Namespace
