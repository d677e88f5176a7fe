Partial Public Class frmVisNav
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lrVisNav As AlleVia.Common.LangRes

    Friend WithEvents ctrVisNav As SMAP6.PartEditor.EditVisNavControl
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grbEndCat As System.Windows.Forms.GroupBox
    Friend WithEvents pbxEndCat As System.Windows.Forms.PictureBox
    Friend WithEvents txtCatSpec As System.Windows.Forms.TextBox
    Friend WithEvents lblCatSpec As System.Windows.Forms.Label
    Friend WithEvents lblEndImage As System.Windows.Forms.Label
    Friend WithEvents txtEndImage As System.Windows.Forms.TextBox
    Friend WithEvents btnEndImage As System.Windows.Forms.Button
    Friend WithEvents lblVisNavCat As System.Windows.Forms.Label
    Friend WithEvents txtVisNavCatEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtVisNavCatParent As System.Windows.Forms.TextBox
    Friend WithEvents lblEndDot As System.Windows.Forms.Label
    Friend WithEvents grbParentCat As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVisNav))
        Me.ctrVisNav = New SMAP6.PartEditor.EditVisNavControl
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.grbEndCat = New System.Windows.Forms.GroupBox
        Me.txtVisNavCatParent = New System.Windows.Forms.TextBox
        Me.lblVisNavCat = New System.Windows.Forms.Label
        Me.txtVisNavCatEnd = New System.Windows.Forms.TextBox
        Me.btnEndImage = New System.Windows.Forms.Button
        Me.lblEndImage = New System.Windows.Forms.Label
        Me.txtEndImage = New System.Windows.Forms.TextBox
        Me.lblCatSpec = New System.Windows.Forms.Label
        Me.txtCatSpec = New System.Windows.Forms.TextBox
        Me.pbxEndCat = New System.Windows.Forms.PictureBox
        Me.lblEndDot = New System.Windows.Forms.Label
        Me.grbParentCat = New System.Windows.Forms.GroupBox
        Me.lrVisNav = New AlleVia.Common.LangRes(Me.components)
        Me.grbEndCat.SuspendLayout()
        CType(Me.pbxEndCat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grbParentCat.SuspendLayout()
        CType(Me.lrVisNav, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctrVisNav
        '
        Me.ctrVisNav.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ctrVisNav.CurrentLevelVNC = Nothing
        Me.ctrVisNav.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctrVisNav.Location = New System.Drawing.Point(8, 21)
        Me.lrVisNav.SetLRSable(Me.ctrVisNav, AlleVia.Common.LRSOption.LRSEnable)
        Me.ctrVisNav.Name = "ctrVisNav"
        Me.ctrVisNav.Size = New System.Drawing.Size(468, 151)
        Me.ctrVisNav.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(352, 336)
        Me.lrVisNav.SetLRSable(Me.btnOK, AlleVia.Common.LRSOption.LRSEnable)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(128, 28)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(216, 336)
        Me.lrVisNav.SetLRSable(Me.btnCancel, AlleVia.Common.LRSOption.LRSEnable)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(128, 28)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'grbEndCat
        '
        Me.grbEndCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbEndCat.Controls.Add(Me.txtVisNavCatParent)
        Me.grbEndCat.Controls.Add(Me.lblVisNavCat)
        Me.grbEndCat.Controls.Add(Me.txtVisNavCatEnd)
        Me.grbEndCat.Controls.Add(Me.btnEndImage)
        Me.grbEndCat.Controls.Add(Me.lblEndImage)
        Me.grbEndCat.Controls.Add(Me.txtEndImage)
        Me.grbEndCat.Controls.Add(Me.lblCatSpec)
        Me.grbEndCat.Controls.Add(Me.txtCatSpec)
        Me.grbEndCat.Controls.Add(Me.pbxEndCat)
        Me.grbEndCat.Controls.Add(Me.lblEndDot)
        Me.grbEndCat.Location = New System.Drawing.Point(4, 188)
        Me.lrVisNav.SetLRSable(Me.grbEndCat, AlleVia.Common.LRSOption.LRSEnable)
        Me.grbEndCat.Name = "grbEndCat"
        Me.grbEndCat.Size = New System.Drawing.Size(484, 140)
        Me.grbEndCat.TabIndex = 7
        Me.grbEndCat.TabStop = False
        Me.grbEndCat.Text = "End category"
        '
        'txtVisNavCatParent
        '
        Me.txtVisNavCatParent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVisNavCatParent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVisNavCatParent.Location = New System.Drawing.Point(320, 20)
        Me.lrVisNav.SetLRSable(Me.txtVisNavCatParent, AlleVia.Common.LRSOption.LRSCanExpandX)
        Me.txtVisNavCatParent.Name = "txtVisNavCatParent"
        Me.txtVisNavCatParent.ReadOnly = True
        Me.txtVisNavCatParent.Size = New System.Drawing.Size(84, 21)
        Me.txtVisNavCatParent.TabIndex = 25
        Me.txtVisNavCatParent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblVisNavCat
        '
        Me.lblVisNavCat.Location = New System.Drawing.Point(148, 24)
        Me.lrVisNav.SetLRSable(Me.lblVisNavCat, AlleVia.Common.LRSOption.LRSEnable)
        Me.lblVisNavCat.Name = "lblVisNavCat"
        Me.lblVisNavCat.Size = New System.Drawing.Size(168, 16)
        Me.lblVisNavCat.TabIndex = 24
        Me.lblVisNavCat.Text = "Visual navigation code:"
        '
        'txtVisNavCatEnd
        '
        Me.txtVisNavCatEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVisNavCatEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVisNavCatEnd.Location = New System.Drawing.Point(412, 20)
        Me.lrVisNav.SetLRSable(Me.txtVisNavCatEnd, AlleVia.Common.LRSOption.LRSCanExpandX)
        Me.txtVisNavCatEnd.Name = "txtVisNavCatEnd"
        Me.txtVisNavCatEnd.Size = New System.Drawing.Size(60, 21)
        Me.txtVisNavCatEnd.TabIndex = 23
        '
        'btnEndImage
        '
        Me.btnEndImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEndImage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEndImage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnEndImage.Location = New System.Drawing.Point(448, 110)
        Me.lrVisNav.SetLRSable(Me.btnEndImage, AlleVia.Common.LRSOption.LRSEnable)
        Me.btnEndImage.Name = "btnEndImage"
        Me.btnEndImage.Size = New System.Drawing.Size(24, 21)
        Me.btnEndImage.TabIndex = 22
        Me.btnEndImage.Text = ".."
        Me.btnEndImage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblEndImage
        '
        Me.lblEndImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEndImage.Location = New System.Drawing.Point(148, 94)
        Me.lrVisNav.SetLRSable(Me.lblEndImage, AlleVia.Common.LRSOption.LRSEnable)
        Me.lblEndImage.Name = "lblEndImage"
        Me.lblEndImage.Size = New System.Drawing.Size(320, 16)
        Me.lblEndImage.TabIndex = 4
        Me.lblEndImage.Text = "Category thumbnail:"
        '
        'txtEndImage
        '
        Me.txtEndImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndImage.Location = New System.Drawing.Point(140, 110)
        Me.lrVisNav.SetLRSable(Me.txtEndImage, AlleVia.Common.LRSOption.LRSCanExpandX)
        Me.txtEndImage.Name = "txtEndImage"
        Me.txtEndImage.ReadOnly = True
        Me.txtEndImage.Size = New System.Drawing.Size(312, 21)
        Me.txtEndImage.TabIndex = 3
        '
        'lblCatSpec
        '
        Me.lblCatSpec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCatSpec.Location = New System.Drawing.Point(148, 50)
        Me.lrVisNav.SetLRSable(Me.lblCatSpec, AlleVia.Common.LRSOption.LRSEnable)
        Me.lblCatSpec.Name = "lblCatSpec"
        Me.lblCatSpec.Size = New System.Drawing.Size(320, 16)
        Me.lblCatSpec.TabIndex = 2
        Me.lblCatSpec.Text = "Category name:"
        '
        'txtCatSpec
        '
        Me.txtCatSpec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCatSpec.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCatSpec.Location = New System.Drawing.Point(140, 66)
        Me.lrVisNav.SetLRSable(Me.txtCatSpec, AlleVia.Common.LRSOption.LRSCanExpandX)
        Me.txtCatSpec.Name = "txtCatSpec"
        Me.txtCatSpec.ReadOnly = True
        Me.txtCatSpec.Size = New System.Drawing.Size(332, 21)
        Me.txtCatSpec.TabIndex = 1
        '
        'pbxEndCat
        '
        Me.pbxEndCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbxEndCat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbxEndCat.Location = New System.Drawing.Point(8, 27)
        Me.lrVisNav.SetLRSable(Me.pbxEndCat, AlleVia.Common.LRSOption.LRSEnable)
        Me.pbxEndCat.Name = "pbxEndCat"
        Me.pbxEndCat.Size = New System.Drawing.Size(124, 105)
        Me.pbxEndCat.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxEndCat.TabIndex = 0
        Me.pbxEndCat.TabStop = False
        '
        'lblEndDot
        '
        Me.lblEndDot.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEndDot.Location = New System.Drawing.Point(404, 24)
        Me.lrVisNav.SetLRSable(Me.lblEndDot, AlleVia.Common.LRSOption.LRSEnable)
        Me.lblEndDot.Name = "lblEndDot"
        Me.lblEndDot.Size = New System.Drawing.Size(10, 16)
        Me.lblEndDot.TabIndex = 26
        Me.lblEndDot.Text = "."
        '
        'grbParentCat
        '
        Me.grbParentCat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbParentCat.Controls.Add(Me.ctrVisNav)
        Me.grbParentCat.Location = New System.Drawing.Point(4, 4)
        Me.lrVisNav.SetLRSable(Me.grbParentCat, AlleVia.Common.LRSOption.LRSEnable)
        Me.grbParentCat.Name = "grbParentCat"
        Me.grbParentCat.Size = New System.Drawing.Size(484, 180)
        Me.grbParentCat.TabIndex = 8
        Me.grbParentCat.TabStop = False
        Me.grbParentCat.Text = "Parent category"
        '
        'lrVisNav
        '
        Me.lrVisNav.ControlClass = "frmVisNav"
        Me.lrVisNav.Namespace = "SMAP6.PartEditor"
        Me.lrVisNav.Parent = Me
        '
        'frmVisNav
        '
        Me.ClientSize = New System.Drawing.Size(492, 373)
        Me.Controls.Add(Me.grbParentCat)
        Me.Controls.Add(Me.grbEndCat)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.lrVisNav.SetLRSable(Me, AlleVia.Common.LRSOption.LRSEnable)
        Me.MinimumSize = New System.Drawing.Size(500, 400)
        Me.Name = "frmVisNav"
        Me.Text = "Visual navigation category"
        Me.TopMost = True
        Me.grbEndCat.ResumeLayout(False)
        Me.grbEndCat.PerformLayout()
        CType(Me.pbxEndCat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbParentCat.ResumeLayout(False)
        CType(Me.lrVisNav, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
