Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class FindManagerControl
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents txtQuery As System.Windows.Forms.TextBox
        Friend WithEvents btnFind As System.Windows.Forms.Button
        Friend WithEvents btnOptions As System.Windows.Forms.Button
        Friend WithEvents cmOptions As System.Windows.Forms.ContextMenuStrip
        Friend WithEvents mnuWholeWord As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents mnuCaseSens As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ttp As System.Windows.Forms.ToolTip

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.txtQuery = New System.Windows.Forms.TextBox()
            Me.btnFind = New System.Windows.Forms.Button()
            Me.btnOptions = New System.Windows.Forms.Button()
            Me.cmOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.mnuWholeWord = New System.Windows.Forms.ToolStripMenuItem()
            Me.mnuCaseSens = New System.Windows.Forms.ToolStripMenuItem()
            Me.ttp = New System.Windows.Forms.ToolTip(Me.components)
            Me.cmOptions.SuspendLayout()
            Me.SuspendLayout()
            '
            'txtQuery
            '
            Me.txtQuery.Dock = System.Windows.Forms.DockStyle.Fill
            Me.txtQuery.Name = "txtQuery"
            Me.txtQuery.TabIndex = 0
            '
            'btnOptions
            '
            Me.btnOptions.Dock = System.Windows.Forms.DockStyle.Right
            Me.btnOptions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btnOptions.Name = "btnOptions"
            Me.btnOptions.Size = New System.Drawing.Size(20, 24)
            Me.btnOptions.TabIndex = 1
            Me.btnOptions.Text = "▾"
            '
            'btnFind
            '
            Me.btnFind.Dock = System.Windows.Forms.DockStyle.Right
            Me.btnFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btnFind.Name = "btnFind"
            Me.btnFind.Size = New System.Drawing.Size(56, 24)
            Me.btnFind.TabIndex = 2
            Me.btnFind.Text = "Find"
            '
            'cmOptions
            '
            Me.cmOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWholeWord, Me.mnuCaseSens})
            Me.cmOptions.Name = "cmOptions"
            '
            'mnuWholeWord
            '
            Me.mnuWholeWord.CheckOnClick = True
            Me.mnuWholeWord.Name = "mnuWholeWord"
            Me.mnuWholeWord.Text = "Whole word"
            '
            'mnuCaseSens
            '
            Me.mnuCaseSens.CheckOnClick = True
            Me.mnuCaseSens.Name = "mnuCaseSens"
            Me.mnuCaseSens.Text = "Match case"
            '
            'FindManagerControl
            '
            Me.Controls.Add(Me.txtQuery)
            Me.Controls.Add(Me.btnOptions)
            Me.Controls.Add(Me.btnFind)
            Me.Name = "FindManagerControl"
            Me.Size = New System.Drawing.Size(251, 24)
            Me.cmOptions.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
