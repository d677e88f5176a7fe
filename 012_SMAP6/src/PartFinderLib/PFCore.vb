Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Document

Namespace PartFinderLib
    ''' <summary>
    ''' The part finder's data: the documents of the database the user may pick from (those whose
    ''' GUID the filter names, all when there is no filter) and the look-up of a part file's
    ''' document in the database.
    ''' </summary>
    Public Class PFCore
        ''' <summary>The licence the part finder runs under (taken by the program that shows it).</summary>
        Public Shared License As Licensing.LicenseClient

        ''' <summary>GUIDs of the documents offered; Nothing or empty offers every document.</summary>
        Public DocGUIDFilter As String()

        Private ReadOnly m_Documents As New List(Of DBDocument)
        Private m_Evaluated As Boolean

        ''' <summary>The documents offered, by part name; evaluated on first use.</summary>
        Public ReadOnly Property Documents As List(Of DBDocument)
            Get
                If Not m_Evaluated Then EvalDocByFilter()
                Return m_Documents
            End Get
        End Property

        ''' <summary>Reads the documents that pass DocGUIDFilter from the database.</summary>
        Public Sub EvalDocByFilter()
            m_Documents.Clear()
            m_Evaluated = True
            Dim rows As String(,) = DBDoc.GetDocs(DocGUIDFilter, Nothing, "PartName")
            If rows Is Nothing Then Return
            For i As Integer = 0 To rows.GetUpperBound(0)
                Dim id As Integer = DBDoc.Get_DocID_By_GUIDVer(rows(i, 5), CInt(rows(i, 6)))
                If id > 0 Then m_Documents.Add(New StdDocument(id))
            Next
        End Sub

        ''' <summary>
        ''' The database document of a document read from a part file (same GUID and version);
        ''' Nothing when doc is Nothing or the database holds none.
        ''' </summary>
        Public Shared Function FindDocument(ByVal doc As DBDocument) As DBDocument
            If doc Is Nothing OrElse doc.GUIDVer Is Nothing Then Return Nothing
            Dim id As Integer = DBDoc.Get_DocID_By_GUIDVer(doc.GUIDVer)
            If id <= 0 Then Return Nothing
            Return New StdDocument(id)
        End Function
    End Class
End Namespace
