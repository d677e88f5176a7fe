Imports AlleVia.Common
Imports SMAP6.Document

Namespace PartFinderLib
    ''' <summary>
    ''' The part finder dialog: the documents its action's PFCore offers, one row each; the action
    ''' control (OK/Cancel) below takes the chosen one.
    ''' </summary>
    Public Class PFForm
        Inherits Form

        Public Const PF_CAPTION As String = "PartFinder"

        Private WithEvents lvDocs As New ListView
        Private m_Action As ActionSelect

        Public Sub New()
            Text = PF_CAPTION
            Size = New Size(640, 480)
            StartPosition = FormStartPosition.CenterScreen
            lvDocs.Dock = DockStyle.Fill
            lvDocs.View = View.Details
            lvDocs.FullRowSelect = True
            lvDocs.HideSelection = False
            lvDocs.MultiSelect = False
            lvDocs.Columns.Add(Singleton(Of LRS).Instance("strPartName", "Part name"), 240)
            lvDocs.Columns.Add(Singleton(Of LRS).Instance("strFilePath", "File path"), 360)
            Controls.Add(lvDocs)
        End Sub

        ''' <summary>The action the dialog serves; its control is shown below the document list.</summary>
        Public Property ActionControl As ActionSelect
            Get
                Return m_Action
            End Get
            Set(ByVal value As ActionSelect)
                ' Removing the old action first keeps at most one action control in the form.
                If m_Action IsNot Nothing Then Controls.Remove(m_Action)
                m_Action = value
                If m_Action IsNot Nothing Then
                    m_Action.Dock = DockStyle.Bottom
                    Controls.Add(m_Action)
                End If
            End Set
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' The list is rebuilt on each load, and SelectedDocument is cleared so a dialog closed
            ' without OK or Cancel reports no document.
            lvDocs.Items.Clear()
            If m_Action Is Nothing Then Return
            m_Action.SelectedDocument = Nothing
            ' Documents reads the database only on first access; later dialogs reuse that list.
            For Each d As DBDocument In m_Action.PFCore.Documents
                Dim it As ListViewItem = lvDocs.Items.Add(d.PartName)
                it.SubItems.Add(d.FilePath)
                it.Tag = d
                ' Reference identity works here because TrySelectDocument takes Candidate from
                ' this same Documents list; a document obtained elsewhere is never preselected,
                ' even with the same ID.
                If d Is m_Action.Candidate Then
                    ' Selecting the row raises SelectedIndexChanged, which sets Candidate to this
                    ' same document again.
                    it.Selected = True
                    it.EnsureVisible()
                End If
            Next
        End Sub

        Private Sub lvDocs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvDocs.SelectedIndexChanged
            ' When the selection is cleared, Candidate keeps the last chosen document, so OK still
            ' confirms that one.
            If m_Action Is Nothing OrElse lvDocs.SelectedItems.Count = 0 Then Return
            m_Action.Candidate = CType(lvDocs.SelectedItems(0).Tag, DBDocument)
        End Sub

        Private Sub lvDocs_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvDocs.DoubleClick
            ' Confirm sets the parent form's DialogResult to OK, which closes the dialog when it
            ' is shown modally.
            If m_Action IsNot Nothing AndAlso lvDocs.SelectedItems.Count > 0 Then m_Action.Confirm()
        End Sub
    End Class
End Namespace
