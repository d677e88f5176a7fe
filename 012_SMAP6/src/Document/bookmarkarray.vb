' Keeps a list of bookmarked file paths in a BookMarkSet dataset, stored as XML in the temp
' directory, and rebuilds the inherited document collection from it. The add, remove and clear
' methods edit the bookmark rows first and then call DB_Load. DB_Load clears the collection and
' reloads each bookmarked document from the database, filtered by DocTerm and GUIDArray. LoadFile
' reads the rows and then calls DB_Load, while SaveFile writes only the rows.
Imports AlleVia.Common.Streams

Namespace Document
Public Class BookmarkArray
   Inherits MultiDocArray
#Region "Variables"
   ''' <summary>
   ''' DB_Load adds a clause to this caller-supplied term for each document and then removes it
   ''' again, so the term ends up with the same clauses it started with.
   ''' </summary>
   Private m_DocTerm As SMAP6.Base.DocDNFTerm
   Private m_guidA() As String

   Private srcName As String
   Private srcPath As String
   Private dsBookmark As BookMarkSet
#End Region
   Public Property DocTerm() As SMAP6.Base.DocDNFTerm
      Get
         Return m_DocTerm
      End Get
      Set(ByVal Value As SMAP6.Base.DocDNFTerm)
         m_DocTerm = Value
      End Set
   End Property
#Region "Construction"
   Public Sub New(ByVal online As Boolean)
      MyBase.new(online)
      dsBookmark = New BookMarkSet

      srcName = DOC_SRC_NAME
      ' The path is always the temp directory joined with the file name; the SourceFileName setter
      ' recomputes it the same way.
      srcPath = SMAP6.Base.FileServer.BuildPath(SMAP6.Base.FileServer.GetTempDirectory, DOC_SRC_NAME)
   End Sub
   ''' <summary>Definiert ist die GUIDArray als Property. Bookmarks, deren Dokumente in der GUID-Voreinstellung nicht enthalten sind, werden nicht geladen.</summary>
   Public Property GUIDArray() As String()
      Get
         Return m_guidA
      End Get
      Set(ByVal Value As String())
         m_guidA = Value
      End Set
   End Property
   ''' <summary>
   ''' A row whose path is still in the database is read by that path. Otherwise the document is
   ''' looked up by its file name without extension; if found and shown, the row's FilePath is
   ''' updated to the document's current path.
   ''' </summary>
   Public Sub DB_Load()
      Clear()
      If m_guidA IsNot Nothing AndAlso m_guidA.Length > 0 Then
         ' BinarySearch below needs a sorted array. Array.Sort works in place, so the array the
         ' caller passed to GUIDArray gets reordered.
         System.Array.Sort(m_guidA)
      End If
      Dim db_doc As DBDocument
      Dim new_db_doc As DBDocument
      Dim c As SMAP6.Base.DocClause
      Dim isShown As Boolean
      For Each row As BookMarkSet.BookmarkRow In dsBookmark.Bookmark
         isShown = False
         If SMAP6.Base.DB.DBDoc.Get_DocID_By_FilePath(row.FilePath) > 0 Then
            db_doc = New DBDocument
            db_doc.DB_Read(row.FilePath)
            If db_doc.ID > 0 Then
               ' Adding "ID equals this document" to DocTerm makes bmkShow test the filter for
               ' this one document. A DocTerm that is Nothing or empty shows every document.
               c = New SMAP6.Base.DocClause(SMAP6.Base.DOCATTRIB.ID_Doc, SMAP6.Base.Comparation.Equal, db_doc.ID)
               If DocTerm IsNot Nothing AndAlso DocTerm.Count > 0 Then
                  DocTerm.Add(c)
                  isShown = SMAP6.Base.DB.DBDoc.bmkShow(DocTerm)
                  DocTerm.Remove(c)
               Else
                  isShown = True
               End If
               ' The GUID check only applies to documents with a non-empty GUID and when GUIDArray
               ' is set. An empty but non-Nothing array hides every document that has a GUID.
               If db_doc.GUIDVer.GUID <> AlleVia.Common.Streams.Guids.EMPTY_GUID And m_guidA IsNot Nothing Then
                  If Array.BinarySearch(m_guidA, db_doc.GUIDVer.GUID) < 0 Then
                     isShown = False
                  End If
               End If
               If isShown Then
                  ' db_doc is only used for the checks. A new instance for the document's category
                  ' is created, fully read and added, and the check instance is disposed.
                  new_db_doc = getNew(db_doc.ID_Cat)
                  new_db_doc.DB_Read(row.FilePath)
                  new_db_doc.DB_ReadAll()
                  Add(new_db_doc)
               End If
               db_doc.Dispose(): db_doc = Nothing
               c = Nothing
            End If
         Else
            ' "#" means nothing was found. If the lookup throws, the value stays "#" and the row
            ' is skipped.
            Dim orgFN As String = "#"
            Try
               orgFN = SMAP6.Base.DB.DBDoc.GetDocByFilename(SMAP6.Base.FileServer.GetFileNameWithoutExtension(row.FilePath))
            Catch ex As Exception
            End Try
            If orgFN <> "#" Then
               db_doc = New DBDocument
               db_doc.DB_Read(orgFN)
               If db_doc.ID > 0 Then
                  c = New SMAP6.Base.DocClause(SMAP6.Base.DOCATTRIB.ID_Doc, SMAP6.Base.Comparation.Equal, db_doc.ID)
                  If DocTerm IsNot Nothing AndAlso DocTerm.Count > 0 Then
                     DocTerm.Add(c)
                     isShown = SMAP6.Base.DB.DBDoc.bmkShow(DocTerm)
                     DocTerm.Remove(c)
                  Else
                     isShown = True
                  End If
                  If db_doc.GUIDVer.GUID <> AlleVia.Common.Streams.Guids.EMPTY_GUID And m_guidA IsNot Nothing Then
                     If Array.BinarySearch(m_guidA, db_doc.GUIDVer.GUID) < 0 Then
                        isShown = False
                     End If
                  End If
                  If isShown Then
                     new_db_doc = getNew(db_doc.ID_Cat)
                     new_db_doc.DB_Read(db_doc.FilePath)
                     new_db_doc.DB_ReadAll()
                     Add(new_db_doc)
                     ' This rewrites the row to the resolved path, so a later SaveFile stores the
                     ' corrected location.
                     row.FilePath = db_doc.FilePath
                  End If
                  c = Nothing
               End If
               db_doc.Dispose(): db_doc = Nothing
            End If
         End If
      Next
      ' Raised once, after the whole collection has been rebuilt.
      onDataChange()
   End Sub
#End Region

#Region "Change Bookmark"
   Public Sub AddBookmarks(ByVal docs() As DBDocument)
      For Each doc As DBDocument In docs
         AddBookmark(doc)
      Next
      DB_Load()
   End Sub

   Public Sub AddBookmarks(ByVal docs As DBDocArray)
      For Each entry As DictionaryEntry In docs
         AddBookmark(DirectCast(entry.Value, DBDocument))
      Next
      DB_Load()
   End Sub
   ''' <summary>
   ''' Rows are keyed by file path, so a document that is already bookmarked is not added twice.
   ''' </summary>
   Protected Sub AddBookmark(ByVal doc As DBDocument)
      If dsBookmark.Bookmark.FindByFilePath(doc.FilePath) Is Nothing Then
         dsBookmark.Bookmark.AddBookmarkRow(doc.FilePath)
      End If
   End Sub

   Public Sub RemoveBookmarks(ByVal docIDs() As Integer)
      For Each docID As Integer In docIDs
         ' docID is used as a key into the current collection, and the row is matched through that
         ' document's FilePath.
         Dim row As BookMarkSet.BookmarkRow = dsBookmark.Bookmark.FindByFilePath(Me(docID).FilePath)
         If row IsNot Nothing Then
            dsBookmark.Bookmark.RemoveBookmarkRow(row)
         End If
      Next
      DB_Load()
   End Sub
   Public Sub ClearBookmarks()
      dsBookmark.Clear()
      DB_Load()
   End Sub
#End Region
#Region "File_IO"
   Public Sub LoadFile(Optional ByVal ErrFileList As System.Collections.Specialized.StringCollection = Nothing)
      ' If the file is missing, the current rows are kept and the collection is still reloaded.
      If SMAP6.Base.FileServer.FileExists(srcPath) Then
         dsBookmark.Clear()
         Try
            SMAP6.Base.FileServer.ReadXML(dsBookmark, srcPath, System.Data.XmlReadMode.IgnoreSchema)
         Catch ex As Exception
            ' On a read error the rows are emptied and DB_Load is skipped, so the collection keeps
            ' what it held before.
            dsBookmark.Clear()
            If ErrFileList IsNot Nothing Then
               ErrFileList.Add(String.Format("'{0}': {1}", srcPath, ex.Message))
            End If
            Exit Sub
         End Try
      End If
      DB_Load()
   End Sub
   Public Sub SaveFile(Optional ByVal ErrFileList As System.Collections.Specialized.StringCollection = Nothing)
      Try
         ' Errors are never thrown to the caller; they are only recorded when ErrFileList is
         ' given.
         SMAP6.Base.FileServer.WriteXML(dsBookmark, srcPath, System.Data.XmlWriteMode.IgnoreSchema)
      Catch ex As Exception
         If ErrFileList IsNot Nothing Then
            ErrFileList.Add(String.Format("'{0}': {1}", srcPath, ex.Message))
         End If
      End Try
   End Sub

   <System.ComponentModel.DefaultValue("document.bmk")> _
   Public Property SourceFileName() As String
      Get
         Return srcName
      End Get
      Set(ByVal Value As String)
         ' Nothing is stored as an empty string, and the path is rebuilt on every set.
         If Value Is Nothing Then
            srcName = ""
         Else
            srcName = Value
         End If
         srcPath = SMAP6.Base.FileServer.BuildPath(SMAP6.Base.FileServer.GetTempDirectory, srcName)
      End Set
   End Property
#End Region
End Class
End Namespace
