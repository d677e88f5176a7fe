' Keeps one shared priority data set that is loaded on first use and reread whenever the database
' raises NewDBInfo. It exposes priority texts by ID and language and builds a report table with
' one row per priority ID. Every public member calls init first when nothing is loaded.
Imports Microsoft.VisualBasic.Strings
Namespace Document
Public Class PriorityDisp
    Private Shared prs As Base.dsPrior
    ''' <summary>
    ''' Ensures init subscribes to NewDBInfo only once, however many times it runs.
    ''' </summary>
    Private Shared handlerAdded As Boolean
    ''' <summary>
    ''' Disposes the old data set before reading a new one, so later lookups see fresh data.
    ''' </summary>
    Public Shared Sub Reload()
        If prs Is Nothing Then
            init()
        Else
            prs.Dispose()
            prs = Nothing
            init()
        End If
    End Sub
    Private Shared Sub init()
        prs = Base.DB.Administrative.ReadPriority()
        If Not handlerAdded Then
            AddHandler Base.DB.Administrative.NewDBInfo, AddressOf init
            handlerAdded = True
        End If
    End Sub
    ''' <summary>
    ''' Reads in the database language. A missing row makes the lookup throw, and the getter turns
    ''' that into "". The setter has no such guard.
    ''' </summary>
    Public Shared Property PriorityStr(ByVal id As Integer) As String
        Get
            If prs Is Nothing Then init()
            Try
                Return prs.Priority.FindByidid_lang(id, Base.DbLanguage).priority
            Catch ex As Exception
                Return ""
            End Try

        End Get
        Set(ByVal Value As String)
            If prs Is Nothing Then init()
            prs.Priority.FindByidid_lang(id, Base.DbLanguage).priority = Value

        End Set
    End Property
    ''' <summary>
    ''' Same as the single-argument form, but with an explicit language.
    ''' </summary>
    Public Shared Property PriorityStr(ByVal id As Integer, ByVal id_lang As AlleVia.Common.Language) As String
        Get
            If prs Is Nothing Then init()
            Try
                Return prs.Priority.FindByidid_lang(id, id_lang).priority
            Catch ex As Exception
                Return ""
            End Try

        End Get
        Set(ByVal Value As String)
            If prs Is Nothing Then init()
            prs.Priority.FindByidid_lang(id, id_lang).priority = Value

        End Set
    End Property
    ''' <summary>
    ''' The "id" column becomes the primary key, so Rows.Find merges every language of one ID into a
    ''' single row. For example, rows (1, language 1, "High") and (1, language 2, "Hoch") yield one
    ''' row with both language columns filled. Without multilang, only database-language rows create
    ''' rows, and other languages are skipped.
    ''' </summary>
    Public Shared Function Report(ByVal multilang As Boolean) As TableReport
        If prs Is Nothing Then init()
        report = New TableReport
        Dim dr As DataRow
        Dim dc As DataColumn
        dc = New DataColumn("id", GetType(System.Int32))
        dc.Caption = "No. "
        dc.DataType = GetType(System.Int32)
        report.Data.Columns.Add(dc)
        dc = New DataColumn("HZ")
        dc.Caption = "No. "
        dc.DataType = GetType(System.Boolean)
        report.Data.Columns.Add(dc)
        ' Keyed by the language's string form, so each language gets exactly one column.
        Dim cl As Collection = New Collection
        Dim pr As Base.dsPrior.PriorityRow
        For Each pr In prs.Priority
            If Not cl.Contains(pr.id_lang.ToString) Then
                cl.Add(pr.id_lang, pr.id_lang.ToString)
            End If
        Next
        Dim cll As AlleVia.Common.Language
        Dim langid As Integer
        If multilang Then
            For Each cll In cl
                langid = CInt(cll)
                dc = New DataColumn(langid.ToString, GetType(System.String))
                dc.Caption = AlleVia.Common.LRS.LangToSymbol(cll)
                dc.DataType = GetType(System.String)
                report.Data.Columns.Add(dc)
            Next
        Else
            langid = Base.DbLanguage
            dc = New DataColumn(langid.ToString, GetType(System.String))
            dc.Caption = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("strPriority", "#<strPriority>")
            dc.DataType = GetType(System.String)
            report.Data.Columns.Add(dc)
        End If

        ' The True argument makes this unique constraint the primary key, which Rows.Find needs.
        report.Data.Constraints.Add("prim", report.Data.Columns("id"), True)
        For Each pr In prs.Priority
            dr = report.Data.Rows.Find(pr.id)
            If dr Is Nothing Then
                If multilang Then
                    dr = report.Data.NewRow
                    dr.Item("id") = pr.id
                    dr.Item(pr.id_lang.ToString) = pr.priority
                    report.Data.Rows.Add(dr)
                ElseIf pr.id_lang = Base.DbLanguage Then
                    dr = report.Data.NewRow
                    dr.Item("id") = pr.id
                    langid = Base.DbLanguage
                    dr.Item(langid.ToString) = pr.priority
                    report.Data.Rows.Add(dr)
                End If

            Else
                If multilang Then dr.Item(pr.id_lang.ToString) = pr.priority
            End If

        Next
        Return report
    End Function

End Class
End Namespace
