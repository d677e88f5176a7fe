Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Document
Imports SMAP6.Utilities.SMARTINSTALLER

Namespace Utilities
    Partial Public Class frmProgress
        Private m_Refused As Boolean

        ''' <summary>Every file of the last Register_SMART went into the database.</summary>
        Public Property SmartInstallerResultOK As Boolean = True

        ''' <summary>
        ''' Registers each multi-part file of a delivery into the installed database: the file's
        ''' category and parts are read from its SMAPINFO stream (Category.ReadSmapInfo) and written
        ''' (Category.Synchronize), with bOnlyGUIDs only the parts whose GUIDs the Multipar lists.
        ''' A file that can't be registered is reported and the others still go in.
        ''' </summary>
        ''' <param name="files">Multipar items, each Name the full path of the file.</param>
        ''' <param name="ddbPath">Delivery database the files come with (named in the result).</param>
        Public Sub Register_SMART(ByVal files As Collection, ByVal bOnlyGUIDs As Boolean, ByVal ddbPath As String)
            SmartInstallerResultOK = True
            NumericProgress(Text, files.Count, True)
            If Not String.IsNullOrEmpty(ddbPath) Then AddResult(ddbPath)
            Show()
            Dim i As Integer = 0
            For Each mp As Multipar In files
                i += 1
                ShowProgress(FileServer.GetFileName(mp.Name), i)
                If DialogResult = DialogResult.Abort Then
                    AddResult(Singleton(Of LRS).Instance("strSIAborted", "Cancelled; the remaining files are not registered."))
                    SmartInstallerResultOK = False
                    Exit For
                End If
                If Not RegisterMultipar(mp, bOnlyGUIDs) Then SmartInstallerResultOK = False
            Next
            Hide()
        End Sub

        Private Function RegisterMultipar(ByVal mp As Multipar, ByVal bOnlyGUIDs As Boolean) As Boolean
            Dim cat As New Category
            Dim nDocs As Integer = 0
            Dim nErrors As Integer = 0
            Dim abort As Boolean = False
            m_Refused = False
            AddHandler cat.CancelNextAbortReg, AddressOf OnRefused
            AddHandler cat.DBSynchroDone, Sub(ByRef name As String, ByRef a As Boolean, ByVal index As Integer) nDocs = index
            AddHandler cat.DBError, Sub(file As String, t As String)
                                        nErrors += 1
                                        AddResult(String.Format("{0}: {1} {2}", mp.Name, file, t))
                                    End Sub
            Try
                If Not cat.ReadSmapInfo(mp.Name, abort) Then
                    If m_Refused Then
                        AddResult(String.Format(Singleton(Of LRS).Instance("strSINotInStdFolder", "{0}: not registered, the file is not in the standard folder {1}."), mp.Name, Settings.StandardFolder))
                    Else
                        AddResult(String.Format(Singleton(Of LRS).Instance("strSINotRegistered", "{0}: not registered."), mp.Name))
                    End If
                    Return False
                End If
                If bOnlyGUIDs Then
                    Dim guids As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each g As String In mp.GUIDs
                        guids(g) = g
                    Next
                    cat.Synchronize(abort, guids)
                Else
                    cat.Synchronize(abort)
                End If
            Catch ex As NoSmapStreamException
                AddResult(String.Format(Singleton(Of LRS).Instance("strSINoSmapInfo", "{0}: not registered, the file holds no SMAPINFO stream."), mp.Name))
                Return False
            Catch ex As Exception
                AddResult(String.Format(Singleton(Of LRS).Instance("strSIError", "{0}: not registered, {1}"), mp.Name, ex.Message))
                Return False
            End Try
            AddResult(String.Format(Singleton(Of LRS).Instance("strSIRegistered", "{0}: {1} parts registered in {2}."), mp.Name, nDocs, cat.Branch))
            Return nErrors = 0
        End Function

        Private Sub OnRefused()
            m_Refused = True
        End Sub
    End Class
End Namespace
