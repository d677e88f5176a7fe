Partial Class EditVisNavControl
    Inherits SMAP6.Controls.VisNavControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
#Region " Component Designer generated code "
    Friend WithEvents btnNewNode As SMAP6.Base.Controls.ToolTip.Button
    Friend WithEvents btnDeleteNode As SMAP6.Base.Controls.ToolTip.Button
    Friend WithEvents btnChangePic As SMAP6.Base.Controls.ToolTip.Button
    Friend WithEvents cmEdit As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuChangePic As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteNode As System.Windows.Forms.MenuItem
    '
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditVisNavControl))
        Me.btnNewNode = New SMAP6.Base.Controls.ToolTip.Button
        Me.btnDeleteNode = New SMAP6.Base.Controls.ToolTip.Button
        Me.btnChangePic = New SMAP6.Base.Controls.ToolTip.Button
        Me.cmEdit = New System.Windows.Forms.ContextMenu
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuDeleteNode = New System.Windows.Forms.MenuItem
        Me.mnuRenameNode = New System.Windows.Forms.MenuItem
        Me.mnuChangePic = New System.Windows.Forms.MenuItem
        Me.lrEditVisNavControl = New AlleVia.Common.LangRes(Me.components)
        CType(Me.dvNorm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.paNavig.SuspendLayout()
        CType(Me.ddcNorms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.paVisual.SuspendLayout()
        CType(Me.lrEditVisNavControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imSigns
        '
        Me.imSigns.ImageStream = CType(resources.GetObject("imSigns.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrEditVisNavControl.SetLRSable(Me.imSigns, 1)
        Me.imSigns.Images.SetKeyName(0, "")
        Me.imSigns.Images.SetKeyName(1, "")
        Me.imSigns.Images.SetKeyName(2, "")
        Me.imSigns.Images.SetKeyName(3, "")
        '
        'imBackground
        '
        Me.imBackground.ImageStream = CType(resources.GetObject("imBackground.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrEditVisNavControl.SetLRSable(Me.imBackground, 1)
        Me.imBackground.Images.SetKeyName(0, "")
        '
        'btnLevelUp
        '
        Me.btnLevelUp.Location = New System.Drawing.Point(240, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.btnLevelUp, 1)
        '
        'paNavig
        '
        Me.paNavig.Controls.Add(Me.btnChangePic)
        Me.paNavig.Controls.Add(Me.btnDeleteNode)
        Me.paNavig.Controls.Add(Me.btnNewNode)
        Me.lrEditVisNavControl.SetLRSable(Me.paNavig, 1)
        Me.paNavig.Size = New System.Drawing.Size(368, 28)
        Me.paNavig.Controls.SetChildIndex(Me.txNavig, 0)
        Me.paNavig.Controls.SetChildIndex(Me.ddcNorms, 0)
        Me.paNavig.Controls.SetChildIndex(Me.btnLevelUp, 0)
        Me.paNavig.Controls.SetChildIndex(Me.btnLevelTop, 0)
        Me.paNavig.Controls.SetChildIndex(Me.btnNewNode, 0)
        Me.paNavig.Controls.SetChildIndex(Me.btnDeleteNode, 0)
        Me.paNavig.Controls.SetChildIndex(Me.btnChangePic, 0)
        '
        'imView
        '
        Me.lrEditVisNavControl.SetLRSable(Me.imView, 1)
        '
        'txNavig
        '
        Me.txNavig.Location = New System.Drawing.Point(4, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.txNavig, 2)
        Me.txNavig.Size = New System.Drawing.Size(232, 21)
        '
        'dvNorm
        '
        Me.lrEditVisNavControl.SetLRSable(Me.dvNorm, 1)
        '
        'ddcNorms
        '
        Me.ddcNorms.Button.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ddcNorms.Button.Location = New System.Drawing.Point(0, 0)
        Me.ddcNorms.Button.Name = "btnButton"
        Me.ddcNorms.Button.Size = New System.Drawing.Size(20, 20)
        Me.ddcNorms.Button.TabIndex = 0
        Me.ddcNorms.Button.ToolTipText = Nothing
        Me.ddcNorms.Button.Visible = False
        Me.ddcNorms.DropDown.Appearance = System.Windows.Forms.Appearance.Button
        Me.ddcNorms.DropDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ddcNorms.DropDown.Enabled = False
        Me.ddcNorms.DropDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ddcNorms.DropDown.ImageIndex = 3
        Me.ddcNorms.DropDown.ImageList = Me.imSigns
        Me.ddcNorms.DropDown.Location = New System.Drawing.Point(0, 0)
        Me.ddcNorms.DropDown.Name = "btnDropDown"
        Me.ddcNorms.DropDown.Size = New System.Drawing.Size(20, 20)
        Me.ddcNorms.DropDown.TabIndex = 1
        Me.ddcNorms.DropDown.ToolTipText = "Change current norm selection:"
        Me.ddcNorms.Location = New System.Drawing.Point(28, 4)
        Me.lrEditVisNavControl.SetLRSable(Me.ddcNorms, 1)
        Me.ddcNorms.Visible = False
        '
        'btnLevelTop
        '
        Me.btnLevelTop.Location = New System.Drawing.Point(264, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.btnLevelTop, 1)
        '
        'paVisual
        '
        Me.lrEditVisNavControl.SetLRSable(Me.paVisual, 1)
        Me.paVisual.Size = New System.Drawing.Size(368, 308)
        '
        'lvLevel
        '
        Me.lvLevel.ContextMenu = Me.cmEdit
        Me.lvLevel.LabelEdit = True
        Me.lrEditVisNavControl.SetLRSable(Me.lvLevel, 1)
        Me.lvLevel.Size = New System.Drawing.Size(368, 304)
        '
        'cmNorms
        '
        Me.lrEditVisNavControl.SetLRSable(Me.cmNorms, 1)
        '
        'btnNewNode
        '
        Me.btnNewNode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNewNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNewNode.Image = CType(resources.GetObject("btnNewNode.Image"), System.Drawing.Image)
        Me.btnNewNode.Location = New System.Drawing.Point(292, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.btnNewNode, 1)
        Me.btnNewNode.Name = "btnNewNode"
        Me.btnNewNode.Size = New System.Drawing.Size(20, 20)
        Me.btnNewNode.TabIndex = 4
        Me.btnNewNode.ToolTipText = "New category"
        '
        'btnDeleteNode
        '
        Me.btnDeleteNode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteNode.Enabled = False
        Me.btnDeleteNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDeleteNode.Image = CType(resources.GetObject("btnDeleteNode.Image"), System.Drawing.Image)
        Me.btnDeleteNode.Location = New System.Drawing.Point(316, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.btnDeleteNode, 1)
        Me.btnDeleteNode.Name = "btnDeleteNode"
        Me.btnDeleteNode.Size = New System.Drawing.Size(20, 20)
        Me.btnDeleteNode.TabIndex = 5
        Me.btnDeleteNode.ToolTipText = "Delete category"
        '
        'btnChangePic
        '
        Me.btnChangePic.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChangePic.Enabled = False
        Me.btnChangePic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChangePic.Image = CType(resources.GetObject("btnChangePic.Image"), System.Drawing.Image)
        Me.btnChangePic.Location = New System.Drawing.Point(340, 3)
        Me.lrEditVisNavControl.SetLRSable(Me.btnChangePic, 1)
        Me.btnChangePic.Name = "btnChangePic"
        Me.btnChangePic.Size = New System.Drawing.Size(20, 20)
        Me.btnChangePic.TabIndex = 6
        Me.btnChangePic.ToolTipText = "Change picture ..."
        '
        'cmEdit
        '
        Me.cmEdit.Name = "cmEdit"
        Me.lrEditVisNavControl.SetLRSable(Me.cmEdit, 1)
        Me.cmEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAdd, Me.mnuDeleteNode, Me.mnuRenameNode, Me.mnuChangePic})
        '
        'mnuAdd
        '
        Me.mnuAdd.Index = 0
        Me.lrEditVisNavControl.SetLRSable(Me.mnuAdd, 1)
        Me.mnuAdd.Shortcut = System.Windows.Forms.Shortcut.Ins
        Me.mnuAdd.Text = "Add node"
        '
        'mnuDeleteNode
        '
        Me.mnuDeleteNode.Enabled = False
        Me.mnuDeleteNode.Index = 1
        Me.lrEditVisNavControl.SetLRSable(Me.mnuDeleteNode, 1)
        Me.mnuDeleteNode.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuDeleteNode.Text = "Delete node"
        '
        'mnuRenameNode
        '
        Me.mnuRenameNode.Enabled = False
        Me.mnuRenameNode.Index = 2
        Me.lrEditVisNavControl.SetLRSable(Me.mnuRenameNode, 1)
        Me.mnuRenameNode.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mnuRenameNode.Text = "Rename node"
        '
        'mnuChangePic
        '
        Me.mnuChangePic.Enabled = False
        Me.mnuChangePic.Index = 3
        Me.lrEditVisNavControl.SetLRSable(Me.mnuChangePic, 1)
        Me.mnuChangePic.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mnuChangePic.Text = "Change picture..."
        '
        'lrEditVisNavControl
        '
        Me.lrEditVisNavControl.CallInEndInit = False
        Me.lrEditVisNavControl.ControlClass = "EditVisNavControl"
        Me.lrEditVisNavControl.Namespace = "SMAP6.PartEditor"
        Me.lrEditVisNavControl.Parent = Me
        Me.lrEditVisNavControl.SetLRSable(Me, 1)
        '
        'EditVisNavControl
        '
        Me.Name = "EditVisNavControl"
        Me.Size = New System.Drawing.Size(368, 336)
        CType(Me.dvNorm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.paNavig.ResumeLayout(False)
        CType(Me.ddcNorms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.paVisual.ResumeLayout(False)
        CType(Me.lrEditVisNavControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents lrEditVisNavControl As AlleVia.Common.LangRes
    Friend WithEvents mnuRenameNode As System.Windows.Forms.MenuItem

End Class
