Partial Class frmAssignVNC
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblVNC As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtParent As System.Windows.Forms.TextBox
    Friend WithEvents lblDot As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lrAssignVNC As AlleVia.Common.LangRes
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        lblVNC = New System.Windows.Forms.Label
        txtEnd = New System.Windows.Forms.TextBox
        txtParent = New System.Windows.Forms.TextBox
        lblDot = New System.Windows.Forms.Label
        btnOK = New System.Windows.Forms.Button
        btnCancel = New System.Windows.Forms.Button
        lrAssignVNC = New AlleVia.Common.LangRes(components)
        CType(lrAssignVNC, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'lblVNC
        '
        lblVNC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        lblVNC.Location = New System.Drawing.Point(8, 11)
        lrAssignVNC.SetLRSable(lblVNC, AlleVia.Common.LRSOption.Trait)
        lblVNC.Name = "lblVNC"
        lblVNC.Size = New System.Drawing.Size(315, 16)
        lblVNC.TabIndex = 0
        lblVNC.Text = "Visual Navigation Code:"
        '
        'txtEnd
        '
        txtEnd.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        txtEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        txtEnd.Location = New System.Drawing.Point(250, 32)
        lrAssignVNC.SetLRSable(txtEnd, AlleVia.Common.LRSOption.Style)
        txtEnd.Name = "txtEnd"
        txtEnd.Size = New System.Drawing.Size(72, 21)
        txtEnd.TabIndex = 1
        '
        'txtParent
        '
        txtParent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        txtParent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        txtParent.Location = New System.Drawing.Point(8, 32)
        lrAssignVNC.SetLRSable(txtParent, AlleVia.Common.LRSOption.Style)
        txtParent.Name = "txtParent"
        txtParent.ReadOnly = True
        txtParent.Size = New System.Drawing.Size(234, 21)
        txtParent.TabIndex = 2
        '
        'lblDot
        '
        lblDot.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        lblDot.Location = New System.Drawing.Point(242, 36)
        lrAssignVNC.SetLRSable(lblDot, AlleVia.Common.LRSOption.Trait)
        lblDot.Name = "lblDot"
        lblDot.Size = New System.Drawing.Size(12, 16)
        lblDot.TabIndex = 3
        lblDot.Text = "."
        '
        'btnOK
        '
        btnOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnOK.Location = New System.Drawing.Point(213, 64)
        lrAssignVNC.SetLRSable(btnOK, AlleVia.Common.LRSOption.Trait)
        btnOK.Name = "btnOK"
        btnOK.Size = New System.Drawing.Size(102, 28)
        btnOK.TabIndex = 4
        btnOK.Text = "OK"
        '
        'btnCancel
        '
        btnCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnCancel.Location = New System.Drawing.Point(100, 64)
        lrAssignVNC.SetLRSable(btnCancel, AlleVia.Common.LRSOption.Trait)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New System.Drawing.Size(102, 28)
        btnCancel.TabIndex = 5
        btnCancel.Text = "Cancel"
        '
        'lrAssignVNC
        '
        lrAssignVNC.ControlClass = "frmAssignVNC"
        lrAssignVNC.Namespace = "SMAP6.PartEditor"
        lrAssignVNC.Parent = Me
        '
        'frmAssignVNC
        '
        CancelButton = btnCancel
        ClientSize = New System.Drawing.Size(334, 101)
        Controls.Add(btnOK)
        Controls.Add(btnCancel)
        Controls.Add(txtParent)
        Controls.Add(txtEnd)
        Controls.Add(lblVNC)
        Controls.Add(lblDot)
        Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        lrAssignVNC.SetLRSable(Me, AlleVia.Common.LRSOption.Trait)
        MaximumSize = New System.Drawing.Size(1000, 140)
        MinimumSize = New System.Drawing.Size(292, 140)
        Name = "frmAssignVNC"
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "Assign new Visual Navigation Code"
        CType(lrAssignVNC, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()

    End Sub

End Class
