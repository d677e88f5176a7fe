Imports AlleVia.Common
Imports SMAP6.Document

Namespace PartFinderLib
    ''' <summary>
    ''' The action of the part finder dialog that picks one document: OK takes the document chosen
    ''' in the dialog as SelectedDocument, Cancel leaves none.
    ''' </summary>
    Public Class ActionSelect
        Inherits UserControl

        Private WithEvents btnOK As New Button
        Private WithEvents btnCancel As New Button
        Private m_Core As New PFCore
        Private m_SelectedDocument As DBDocument

        ''' <summary>The document chosen in the dialog (or preselected), not yet confirmed.</summary>
        Friend Candidate As DBDocument

        Public Sub New()
            btnOK.Text = Singleton(Of LRS).Instance("strOK", "OK")
            btnCancel.Text = Singleton(Of LRS).Instance("strCancel", "Cancel")
            btnOK.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            btnCancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Height = btnOK.Height + 12
            btnCancel.Location = New Point(Width - btnCancel.Width - 6, 6)
            btnOK.Location = New Point(btnCancel.Left - btnOK.Width - 6, 6)
            Controls.Add(btnOK)
            Controls.Add(btnCancel)
        End Sub

        Public ReadOnly Property PFCore As PFCore
            Get
                Return m_Core
            End Get
        End Property

        ''' <summary>GUIDs of the documents offered (see PFCore.DocGUIDFilter).</summary>
        Public Property DocGUIDFilter As String()
            Get
                Return m_Core.DocGUIDFilter
            End Get
            Set(ByVal value As String())
                m_Core.DocGUIDFilter = value
            End Set
        End Property

        ''' <summary>The document confirmed with OK in the last dialog; Nothing when it was cancelled.</summary>
        Public Property SelectedDocument As DBDocument
            Get
                Return m_SelectedDocument
            End Get
            Friend Set(ByVal value As DBDocument)
                m_SelectedDocument = value
            End Set
        End Property

        ''' <summary>Preselects doc in the dialog when it is among the documents offered.</summary>
        Public Function TrySelectDocument(ByVal doc As DBDocument) As Boolean
            If doc Is Nothing Then Return False
            For Each d As DBDocument In m_Core.Documents
                If d.ID = doc.ID Then
                    Candidate = d
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Sub Confirm()
            m_SelectedDocument = Candidate
            If ParentForm IsNot Nothing Then ParentForm.DialogResult = If(Candidate Is Nothing, DialogResult.Cancel, DialogResult.OK)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            Confirm()
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            m_SelectedDocument = Nothing
            If ParentForm IsNot Nothing Then ParentForm.DialogResult = DialogResult.Cancel
        End Sub
    End Class
End Namespace
