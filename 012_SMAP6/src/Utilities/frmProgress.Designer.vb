Namespace Utilities
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmProgress
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblTitle As System.Windows.Forms.Label
        Friend WithEvents lblStep As System.Windows.Forms.Label
        Friend WithEvents prb As System.Windows.Forms.ProgressBar
        Friend WithEvents txtResult As System.Windows.Forms.TextBox
        Friend WithEvents btnCancel As System.Windows.Forms.Button

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.lblTitle = New System.Windows.Forms.Label()
            Me.lblStep = New System.Windows.Forms.Label()
            Me.prb = New System.Windows.Forms.ProgressBar()
            Me.txtResult = New System.Windows.Forms.TextBox()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'lblTitle
            '
            Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
            Me.lblTitle.Location = New System.Drawing.Point(12, 9)
            Me.lblTitle.Name = "lblTitle"
            Me.lblTitle.Size = New System.Drawing.Size(400, 18)
            Me.lblTitle.TabIndex = 0
            '
            'lblStep
            '
            Me.lblStep.AutoEllipsis = True
            Me.lblStep.Location = New System.Drawing.Point(12, 31)
            Me.lblStep.Name = "lblStep"
            Me.lblStep.Size = New System.Drawing.Size(400, 18)
            Me.lblStep.TabIndex = 1
            '
            'prb
            '
            Me.prb.Location = New System.Drawing.Point(12, 53)
            Me.prb.Name = "prb"
            Me.prb.Size = New System.Drawing.Size(400, 18)
            Me.prb.TabIndex = 2
            '
            'txtResult
            '
            Me.txtResult.Location = New System.Drawing.Point(12, 79)
            Me.txtResult.Multiline = True
            Me.txtResult.Name = "txtResult"
            Me.txtResult.ReadOnly = True
            Me.txtResult.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.txtResult.Size = New System.Drawing.Size(400, 90)
            Me.txtResult.TabIndex = 3
            Me.txtResult.Visible = False
            '
            'btnCancel
            '
            Me.btnCancel.Location = New System.Drawing.Point(312, 177)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(100, 26)
            Me.btnCancel.TabIndex = 4
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.Visible = False
            '
            'frmProgress
            '
            Me.ClientSize = New System.Drawing.Size(424, 80)
            Me.ControlBox = False
            Me.Controls.Add(Me.lblTitle)
            Me.Controls.Add(Me.lblStep)
            Me.Controls.Add(Me.prb)
            Me.Controls.Add(Me.txtResult)
            Me.Controls.Add(Me.btnCancel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Name = "frmProgress"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
