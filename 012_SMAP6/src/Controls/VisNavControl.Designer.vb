Namespace Controls
    Partial Class VisNavControl
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Protected WithEvents paNavig As System.Windows.Forms.Panel
        Protected WithEvents txNavig As System.Windows.Forms.TextBox
        Protected WithEvents ddcNorms As SMAP6.Controls.DropDownControl
        Protected WithEvents btnLevelUp As SMAP6.Base.Controls.ToolTip.Button
        Protected WithEvents btnLevelTop As SMAP6.Base.Controls.ToolTip.Button
        Protected WithEvents paVisual As System.Windows.Forms.Panel
        Protected WithEvents lvLevel As SMAP6.Controls.LevelListView
        Protected WithEvents imView As System.Windows.Forms.ImageList
        Protected WithEvents imSigns As System.Windows.Forms.ImageList
        Protected WithEvents imBackground As System.Windows.Forms.ImageList
        Protected WithEvents cmNorms As System.Windows.Forms.ContextMenu
        Protected WithEvents dvNorm As System.Data.DataView
        Protected WithEvents lrVisNavControl As AlleVia.Common.LangRes

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.paNavig = New System.Windows.Forms.Panel()
            Me.txNavig = New System.Windows.Forms.TextBox()
            Me.ddcNorms = New SMAP6.Controls.DropDownControl()
            Me.btnLevelUp = New SMAP6.Base.Controls.ToolTip.Button()
            Me.btnLevelTop = New SMAP6.Base.Controls.ToolTip.Button()
            Me.paVisual = New System.Windows.Forms.Panel()
            Me.lvLevel = New SMAP6.Controls.LevelListView()
            Me.imView = New System.Windows.Forms.ImageList(Me.components)
            Me.imSigns = New System.Windows.Forms.ImageList(Me.components)
            Me.imBackground = New System.Windows.Forms.ImageList(Me.components)
            Me.cmNorms = New System.Windows.Forms.ContextMenu()
            Me.dvNorm = New System.Data.DataView()
            Me.lrVisNavControl = New AlleVia.Common.LangRes(Me.components)
            CType(Me.dvNorm, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ddcNorms, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lrVisNavControl, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.paNavig.SuspendLayout()
            Me.paVisual.SuspendLayout()
            Me.SuspendLayout()
            '
            'paNavig
            '
            Me.paNavig.Controls.Add(Me.txNavig)
            Me.paNavig.Controls.Add(Me.ddcNorms)
            Me.paNavig.Controls.Add(Me.btnLevelUp)
            Me.paNavig.Controls.Add(Me.btnLevelTop)
            Me.paNavig.Dock = System.Windows.Forms.DockStyle.Top
            Me.paNavig.Name = "paNavig"
            Me.paNavig.Size = New System.Drawing.Size(368, 28)
            Me.paNavig.TabIndex = 0
            '
            'txNavig
            '
            Me.txNavig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txNavig.Location = New System.Drawing.Point(28, 3)
            Me.txNavig.Name = "txNavig"
            Me.txNavig.ReadOnly = True
            Me.txNavig.Size = New System.Drawing.Size(284, 21)
            Me.txNavig.TabIndex = 1
            '
            'ddcNorms
            '
            Me.ddcNorms.Location = New System.Drawing.Point(4, 4)
            Me.ddcNorms.Name = "ddcNorms"
            Me.ddcNorms.Size = New System.Drawing.Size(20, 20)
            Me.ddcNorms.TabIndex = 0
            '
            'btnLevelUp
            '
            Me.btnLevelUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnLevelUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btnLevelUp.Location = New System.Drawing.Point(316, 3)
            Me.btnLevelUp.Name = "btnLevelUp"
            Me.btnLevelUp.Size = New System.Drawing.Size(20, 20)
            Me.btnLevelUp.TabIndex = 2
            Me.btnLevelUp.Text = "↑"
            Me.btnLevelUp.ToolTipText = "Level up"
            '
            'btnLevelTop
            '
            Me.btnLevelTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnLevelTop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.btnLevelTop.Location = New System.Drawing.Point(340, 3)
            Me.btnLevelTop.Name = "btnLevelTop"
            Me.btnLevelTop.Size = New System.Drawing.Size(20, 20)
            Me.btnLevelTop.TabIndex = 3
            Me.btnLevelTop.Text = "⇑"
            Me.btnLevelTop.ToolTipText = "Top level"
            '
            'paVisual
            '
            Me.paVisual.Controls.Add(Me.lvLevel)
            Me.paVisual.Dock = System.Windows.Forms.DockStyle.Fill
            Me.paVisual.Name = "paVisual"
            Me.paVisual.Size = New System.Drawing.Size(368, 308)
            Me.paVisual.TabIndex = 1
            '
            'lvLevel
            '
            Me.lvLevel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lvLevel.HideSelection = False
            Me.lvLevel.LargeImageList = Me.imView
            Me.lvLevel.MultiSelect = False
            Me.lvLevel.Name = "lvLevel"
            Me.lvLevel.Size = New System.Drawing.Size(368, 308)
            Me.lvLevel.TabIndex = 0
            '
            'imView
            '
            Me.imView.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
            Me.imView.ImageSize = New System.Drawing.Size(64, 64)
            '
            'imSigns
            '
            Me.imSigns.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
            Me.imSigns.ImageSize = New System.Drawing.Size(16, 16)
            '
            'imBackground
            '
            Me.imBackground.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
            Me.imBackground.ImageSize = New System.Drawing.Size(64, 64)
            '
            'lrVisNavControl
            '
            Me.lrVisNavControl.CallInEndInit = False
            Me.lrVisNavControl.ControlClass = "VisNavControl"
            Me.lrVisNavControl.Namespace = "SMAP6.Controls"
            Me.lrVisNavControl.Parent = Me
            '
            'VisNavControl
            '
            Me.Controls.Add(Me.paVisual)
            Me.Controls.Add(Me.paNavig)
            Me.Name = "VisNavControl"
            Me.Size = New System.Drawing.Size(368, 336)
            CType(Me.dvNorm, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ddcNorms, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lrVisNavControl, System.ComponentModel.ISupportInitialize).EndInit()
            Me.paNavig.ResumeLayout(False)
            Me.paNavig.PerformLayout()
            Me.paVisual.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
