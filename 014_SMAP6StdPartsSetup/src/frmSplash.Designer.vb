<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblPleaseWait As System.Windows.Forms.Label
    Friend WithEvents lrSplash As AlleVia.Common.LangRes
    Friend WithEvents pcbIcon As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.lblPleaseWait = New System.Windows.Forms.Label()
        Me.pcbIcon = New System.Windows.Forms.PictureBox()
        Me.lrSplash = New AlleVia.Common.LangRes(Me.components)
        CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lrSplash, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPleaseWait
        '
        Me.lblPleaseWait.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPleaseWait.Location = New System.Drawing.Point(60, 20)
        Me.lrSplash.SetLRSable(Me.lblPleaseWait, AlleVia.Common.LRSOption.[False])
        Me.lblPleaseWait.Name = "lblPleaseWait"
        Me.lblPleaseWait.Size = New System.Drawing.Size(348, 28)
        Me.lblPleaseWait.TabIndex = 0
        Me.lblPleaseWait.Text = "Searching for settings, please wait..."
        Me.lblPleaseWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pcbIcon
        '
        Me.pcbIcon.Image = CType(resources.GetObject("pcbIcon.Image"), System.Drawing.Image)
        Me.pcbIcon.Location = New System.Drawing.Point(8, 16)
        Me.lrSplash.SetLRSable(Me.pcbIcon, AlleVia.Common.LRSOption.[False])
        Me.pcbIcon.Name = "pcbIcon"
        Me.pcbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pcbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pcbIcon.TabIndex = 1
        Me.pcbIcon.TabStop = False
        '
        'lrSplash
        '
        Me.lrSplash.ControlClass = "frmSplash"
        Me.lrSplash.Namespace = "SMAP6.StdPartsSetup"
        Me.lrSplash.Parent = Me
        '
        'frmSplash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(9, 20)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(436, 68)
        Me.Controls.Add(Me.pcbIcon)
        Me.Controls.Add(Me.lblPleaseWait)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.lrSplash.SetLRSable(Me, AlleVia.Common.LRSOption.[False])
        Me.Name = "frmSplash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSplash"
        CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lrSplash, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
