Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmAbout
        Inherits System.Windows.Forms.Form

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Friend WithEvents pcbIcon As System.Windows.Forms.PictureBox
        Friend WithEvents lblProduct As System.Windows.Forms.Label
        Friend WithEvents lblVersion As System.Windows.Forms.Label
        Friend WithEvents txtLicenses As System.Windows.Forms.TextBox
        Friend WithEvents btnOK As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.pcbIcon = New System.Windows.Forms.PictureBox()
            Me.lblProduct = New System.Windows.Forms.Label()
            Me.lblVersion = New System.Windows.Forms.Label()
            Me.txtLicenses = New System.Windows.Forms.TextBox()
            Me.btnOK = New System.Windows.Forms.Button()
            CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'pcbIcon
            '
            Me.pcbIcon.Location = New System.Drawing.Point(12, 12)
            Me.pcbIcon.Name = "pcbIcon"
            Me.pcbIcon.Size = New System.Drawing.Size(32, 32)
            Me.pcbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            Me.pcbIcon.TabStop = False
            '
            'lblProduct
            '
            Me.lblProduct.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
            Me.lblProduct.Location = New System.Drawing.Point(56, 12)
            Me.lblProduct.Name = "lblProduct"
            Me.lblProduct.Size = New System.Drawing.Size(300, 18)
            '
            'lblVersion
            '
            Me.lblVersion.Location = New System.Drawing.Point(56, 32)
            Me.lblVersion.Name = "lblVersion"
            Me.lblVersion.Size = New System.Drawing.Size(300, 16)
            '
            'txtLicenses
            '
            Me.txtLicenses.Location = New System.Drawing.Point(12, 56)
            Me.txtLicenses.Multiline = True
            Me.txtLicenses.Name = "txtLicenses"
            Me.txtLicenses.ReadOnly = True
            Me.txtLicenses.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.txtLicenses.Size = New System.Drawing.Size(344, 100)
            Me.txtLicenses.TabIndex = 1
            '
            'btnOK
            '
            Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOK.Location = New System.Drawing.Point(256, 164)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(100, 26)
            Me.btnOK.TabIndex = 0
            Me.btnOK.Text = "OK"
            '
            'frmAbout
            '
            Me.AcceptButton = Me.btnOK
            Me.CancelButton = Me.btnOK
            Me.ClientSize = New System.Drawing.Size(368, 200)
            Me.Controls.Add(Me.pcbIcon)
            Me.Controls.Add(Me.lblProduct)
            Me.Controls.Add(Me.lblVersion)
            Me.Controls.Add(Me.txtLicenses)
            Me.Controls.Add(Me.btnOK)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmAbout"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
