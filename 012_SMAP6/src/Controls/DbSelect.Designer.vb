Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class DbSelect
        Inherits System.Windows.Forms.UserControl

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblServer As System.Windows.Forms.Label
        Friend WithEvents txtServer As System.Windows.Forms.TextBox
        Friend WithEvents lblUser As System.Windows.Forms.Label
        Friend WithEvents txtUser As System.Windows.Forms.TextBox
        Friend WithEvents lblPwd As System.Windows.Forms.Label
        Friend WithEvents txtPwd As System.Windows.Forms.TextBox
        Friend WithEvents btnConnect As System.Windows.Forms.Button
        Friend WithEvents lblDB As System.Windows.Forms.Label
        Friend WithEvents cmbDB As System.Windows.Forms.ComboBox

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.lblServer = New System.Windows.Forms.Label()
            Me.txtServer = New System.Windows.Forms.TextBox()
            Me.lblUser = New System.Windows.Forms.Label()
            Me.txtUser = New System.Windows.Forms.TextBox()
            Me.lblPwd = New System.Windows.Forms.Label()
            Me.txtPwd = New System.Windows.Forms.TextBox()
            Me.btnConnect = New System.Windows.Forms.Button()
            Me.lblDB = New System.Windows.Forms.Label()
            Me.cmbDB = New System.Windows.Forms.ComboBox()
            Me.SuspendLayout()
            '
            'lblServer
            '
            Me.lblServer.Location = New System.Drawing.Point(8, 11)
            Me.lblServer.Name = "lblServer"
            Me.lblServer.Size = New System.Drawing.Size(90, 16)
            Me.lblServer.Text = "Server"
            '
            'txtServer
            '
            Me.txtServer.Location = New System.Drawing.Point(104, 8)
            Me.txtServer.Name = "txtServer"
            Me.txtServer.Size = New System.Drawing.Size(220, 21)
            Me.txtServer.TabIndex = 0
            '
            'lblUser
            '
            Me.lblUser.Location = New System.Drawing.Point(8, 39)
            Me.lblUser.Name = "lblUser"
            Me.lblUser.Size = New System.Drawing.Size(90, 16)
            Me.lblUser.Text = "User"
            '
            'txtUser
            '
            Me.txtUser.Location = New System.Drawing.Point(104, 36)
            Me.txtUser.Name = "txtUser"
            Me.txtUser.Size = New System.Drawing.Size(220, 21)
            Me.txtUser.TabIndex = 1
            '
            'lblPwd
            '
            Me.lblPwd.Location = New System.Drawing.Point(8, 67)
            Me.lblPwd.Name = "lblPwd"
            Me.lblPwd.Size = New System.Drawing.Size(90, 16)
            Me.lblPwd.Text = "Password"
            '
            'txtPwd
            '
            Me.txtPwd.Location = New System.Drawing.Point(104, 64)
            Me.txtPwd.Name = "txtPwd"
            Me.txtPwd.Size = New System.Drawing.Size(220, 21)
            Me.txtPwd.TabIndex = 2
            Me.txtPwd.UseSystemPasswordChar = True
            '
            'btnConnect
            '
            Me.btnConnect.Location = New System.Drawing.Point(224, 92)
            Me.btnConnect.Name = "btnConnect"
            Me.btnConnect.Size = New System.Drawing.Size(100, 24)
            Me.btnConnect.TabIndex = 3
            Me.btnConnect.Text = "Connect"
            '
            'lblDB
            '
            Me.lblDB.Location = New System.Drawing.Point(8, 127)
            Me.lblDB.Name = "lblDB"
            Me.lblDB.Size = New System.Drawing.Size(90, 16)
            Me.lblDB.Text = "Database"
            '
            'cmbDB
            '
            Me.cmbDB.Location = New System.Drawing.Point(104, 124)
            Me.cmbDB.Name = "cmbDB"
            Me.cmbDB.Size = New System.Drawing.Size(220, 21)
            Me.cmbDB.TabIndex = 4
            '
            'DbSelect
            '
            Me.Controls.Add(Me.lblServer)
            Me.Controls.Add(Me.txtServer)
            Me.Controls.Add(Me.lblUser)
            Me.Controls.Add(Me.txtUser)
            Me.Controls.Add(Me.lblPwd)
            Me.Controls.Add(Me.txtPwd)
            Me.Controls.Add(Me.btnConnect)
            Me.Controls.Add(Me.lblDB)
            Me.Controls.Add(Me.cmbDB)
            Me.Name = "DbSelect"
            Me.Size = New System.Drawing.Size(336, 156)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
    End Class
End Namespace
