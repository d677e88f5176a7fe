Namespace Document
Partial Class frmSmartImp
    Inherits frmQuestion

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GrpList As System.Windows.Forms.GroupBox
    Friend WithEvents lbFiles As System.Windows.Forms.ListBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GrpList = New System.Windows.Forms.GroupBox
        Me.lbFiles = New System.Windows.Forms.ListBox
        Me.GrpList.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(466, 44)
        '
        'btnYesAll
        '
        Me.btnYesAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnYesAll.Location = New System.Drawing.Point(128, 300)
        Me.btnYesAll.Name = "btnYesAll"
        '
        'grpFile
        '
        Me.grpFile.Name = "grpFile"
        Me.grpFile.Size = New System.Drawing.Size(472, 40)
        '
        'grpWarn
        '
        Me.grpWarn.Name = "grpWarn"
        Me.grpWarn.Size = New System.Drawing.Size(472, 64)
        '
        'btnYes
        '
        Me.btnYes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnYes.Location = New System.Drawing.Point(360, 300)
        Me.btnYes.Name = "btnYes"
        '
        'btnNo
        '
        Me.btnNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNo.Location = New System.Drawing.Point(248, 300)
        Me.btnNo.Name = "btnNo"
        '
        'btnNoall
        '
        Me.btnNoall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNoall.Location = New System.Drawing.Point(16, 300)
        Me.btnNoall.Name = "btnNoall"
        '
        'GrpList
        '
        Me.GrpList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpList.Controls.Add(Me.lbFiles)
        Me.GrpList.Location = New System.Drawing.Point(8, 128)
        Me.GrpList.Name = "GrpList"
        Me.GrpList.Size = New System.Drawing.Size(472, 156)
        Me.GrpList.TabIndex = 0
        Me.GrpList.TabStop = False
        '
        'lbFiles
        '
        Me.lbFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFiles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbFiles.IntegralHeight = False
        Me.lbFiles.Location = New System.Drawing.Point(8, 26)
        Me.lbFiles.Name = "lbFiles"
        Me.lbFiles.Size = New System.Drawing.Size(456, 122)
        Me.lbFiles.Sorted = True
        Me.lbFiles.TabIndex = 0
        '
        'frmSmartImp
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(490, 344)
        Me.Controls.Add(Me.GrpList)
        Me.MinimumSize = New System.Drawing.Size(496, 376)
        Me.Name = "frmSmartImp"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Match of more files..."
        Me.Controls.SetChildIndex(Me.GrpList, 0)
        Me.Controls.SetChildIndex(Me.btnYes, 0)
        Me.Controls.SetChildIndex(Me.btnYesAll, 0)
        Me.Controls.SetChildIndex(Me.btnNo, 0)
        Me.Controls.SetChildIndex(Me.btnNoall, 0)
        Me.Controls.SetChildIndex(Me.grpWarn, 0)
        Me.Controls.SetChildIndex(Me.grpFile, 0)
        Me.GrpList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
