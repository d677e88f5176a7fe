Imports System.Text.RegularExpressions
Imports AlleVia.Common

Namespace Controls
    ''' <summary>
    ''' Search box of a list: the first search for a text raises FindFirst, searching the same text
    ''' again raises FindNext while FindFirst found something. Options: whole word, match case.
    ''' </summary>
    Partial Public Class FindManagerControl
        Public Class FindEventArgs
            Inherits EventArgs
            Public ReadOnly query As String
            Public ReadOnly wholeWord As Boolean
            Public ReadOnly caseSens As Boolean
            ''' <summary>Set by a FindNext handler to go on with the next group of results.</summary>
            Public skipGroup As Boolean
            ''' <summary>Set by the FindFirst handler: how many results there are.</summary>
            Public resultsFound As Integer

            Public Sub New(ByVal query As String, ByVal wholeWord As Boolean, ByVal caseSens As Boolean)
                Me.query = query
                Me.wholeWord = wholeWord
                Me.caseSens = caseSens
            End Sub
        End Class

        Public Event FindFirst(ByVal sender As Object, ByVal e As FindEventArgs)
        Public Event FindNext(ByVal sender As Object, ByVal e As FindEventArgs)

        Private m_Last As FindEventArgs

        Public Sub New()
            InitializeComponent()
            btnFind.Text = Singleton(Of LRS).Instance("strFind", "Find")
            mnuWholeWord.Text = Singleton(Of LRS).Instance("strWholeWord", "Whole word")
            mnuCaseSens.Text = Singleton(Of LRS).Instance("strMatchCase", "Match case")
        End Sub

        ''' <summary>
        ''' The expression that matches the query as plain text: with wholeWord only where no word
        ''' character stands before or after it, with caseSens only in the same case.
        ''' </summary>
        Public Shared Function GetRegEx(ByVal query As String, ByVal wholeWord As Boolean, ByVal caseSens As Boolean) As Regex
            Dim pattern As String = Regex.Escape(If(query, String.Empty))
            If wholeWord Then pattern = "(?<!\w)" & pattern & "(?!\w)"
            Return New Regex(pattern, If(caseSens, RegexOptions.None, RegexOptions.IgnoreCase))
        End Function

        Private Sub Find()
            Dim e As New FindEventArgs(txtQuery.Text, mnuWholeWord.Checked, mnuCaseSens.Checked)
            If e.query.Length = 0 Then Return
            If m_Last IsNot Nothing AndAlso m_Last.resultsFound > 0 AndAlso m_Last.query = e.query AndAlso
               m_Last.wholeWord = e.wholeWord AndAlso m_Last.caseSens = e.caseSens Then
                e.resultsFound = m_Last.resultsFound
                RaiseEvent FindNext(Me, e)
            Else
                RaiseEvent FindFirst(Me, e)
                m_Last = e
                txtQuery.BackColor = If(e.resultsFound > 0, SystemColors.Window, Color.MistyRose)
                ttp.SetToolTip(txtQuery, String.Format(Singleton(Of LRS).Instance("strFound", "{0} found"), e.resultsFound))
            End If
        End Sub

        Private Sub btnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFind.Click
            Find()
        End Sub

        Private Sub txtQuery_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtQuery.KeyDown
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                Find()
            End If
        End Sub

        Private Sub txtQuery_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtQuery.TextChanged
            txtQuery.BackColor = SystemColors.Window
        End Sub

        Private Sub btnOptions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOptions.Click
            cmOptions.Show(btnOptions, 0, btnOptions.Height)
        End Sub
    End Class
End Namespace
