<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.CntxtMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateAndAddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DontChangeGeneratedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DontChangeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.grbCats = New System.Windows.Forms.GroupBox()
        Me.lblNew = New System.Windows.Forms.Label()
        Me.lblNewParts = New System.Windows.Forms.Label()
        Me.lblCountAll = New System.Windows.Forms.Label()
        Me.lblVer = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblAll = New System.Windows.Forms.Label()
        Me.tvwCats = New System.Windows.Forms.TreeView()
        Me.imgCategories = New System.Windows.Forms.ImageList(Me.components)
        Me.grbParts = New System.Windows.Forms.GroupBox()
        Me.flxDocs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grbInfo = New System.Windows.Forms.GroupBox()
        Me.lblDescription = New System.Windows.Forms.TextBox()
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder()
        Me.cmdUpdate = New C1.Win.C1Command.C1Command()
        Me.cmdAddUpdate = New C1.Win.C1Command.C1Command()
        Me.cmdRemove = New C1.Win.C1Command.C1Command()
        Me.cmdDontChangeGenerated = New C1.Win.C1Command.C1Command()
        Me.cmdDontChange = New C1.Win.C1Command.C1Command()
        Me.imgActions = New System.Windows.Forms.ImageList(Me.components)
        Me.findManager = New SMAP6.Controls.FindManagerControl()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar()
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink()
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink()
        Me.imgParts = New System.Windows.Forms.ImageList(Me.components)
        Me.tvwToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lrMain = New AlleVia.Common.LangRes(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.CntxtMenuStrip.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.grbCats.SuspendLayout()
        Me.grbParts.SuspendLayout()
        CType(Me.flxDocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.grbInfo.SuspendLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1ToolBar1.SuspendLayout()
        CType(Me.lrMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CntxtMenuStrip
        '
        Me.CntxtMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UpdateToolStripMenuItem, Me.UpdateAndAddToolStripMenuItem, Me.RemoveToolStripMenuItem, Me.DontChangeGeneratedToolStripMenuItem, Me.DontChangeToolStripMenuItem})
        Me.lrMain.SetLRSable(Me.CntxtMenuStrip, CType(1, Short))
        Me.CntxtMenuStrip.Name = "CntxtMenuStrip"
        Me.CntxtMenuStrip.Size = New System.Drawing.Size(267, 114)
        '
        'UpdateToolStripMenuItem
        '
        Me.lrMain.SetLRSable(Me.UpdateToolStripMenuItem, CType(1, Short))
        Me.UpdateToolStripMenuItem.Name = "UpdateToolStripMenuItem"
        Me.UpdateToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.UpdateToolStripMenuItem.Text = "Update"
        '
        'UpdateAndAddToolStripMenuItem
        '
        Me.lrMain.SetLRSable(Me.UpdateAndAddToolStripMenuItem, CType(1, Short))
        Me.UpdateAndAddToolStripMenuItem.Name = "UpdateAndAddToolStripMenuItem"
        Me.UpdateAndAddToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.UpdateAndAddToolStripMenuItem.Text = "Add and update"
        '
        'RemoveToolStripMenuItem
        '
        Me.lrMain.SetLRSable(Me.RemoveToolStripMenuItem, CType(1, Short))
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.RemoveToolStripMenuItem.Text = "Remove"
        '
        'DontChangeGeneratedToolStripMenuItem
        '
        Me.lrMain.SetLRSable(Me.DontChangeGeneratedToolStripMenuItem, CType(1, Short))
        Me.DontChangeGeneratedToolStripMenuItem.Name = "DontChangeGeneratedToolStripMenuItem"
        Me.DontChangeGeneratedToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.DontChangeGeneratedToolStripMenuItem.Text = "## Cancel action for generated parts"
        '
        'DontChangeToolStripMenuItem
        '
        Me.lrMain.SetLRSable(Me.DontChangeToolStripMenuItem, CType(1, Short))
        Me.DontChangeToolStripMenuItem.Name = "DontChangeToolStripMenuItem"
        Me.DontChangeToolStripMenuItem.Size = New System.Drawing.Size(266, 22)
        Me.DontChangeToolStripMenuItem.Text = "Don't change"
        '
        'SplitContainer
        '
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.SplitContainer, CType(1, Short))
        Me.SplitContainer.Name = "SplitContainer"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.grbCats)
        Me.lrMain.SetLRSable(Me.SplitContainer.Panel1, CType(1, Short))
        Me.SplitContainer.Panel1MinSize = 184
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.grbParts)
        Me.lrMain.SetLRSable(Me.SplitContainer.Panel2, CType(1, Short))
        Me.SplitContainer.Size = New System.Drawing.Size(616, 290)
        Me.SplitContainer.SplitterDistance = 184
        Me.SplitContainer.TabIndex = 7
        '
        'grbCats
        '
        Me.grbCats.Controls.Add(Me.lblNew)
        Me.grbCats.Controls.Add(Me.lblNewParts)
        Me.grbCats.Controls.Add(Me.lblCountAll)
        Me.grbCats.Controls.Add(Me.lblVer)
        Me.grbCats.Controls.Add(Me.lblVersion)
        Me.grbCats.Controls.Add(Me.lblAll)
        Me.grbCats.Controls.Add(Me.tvwCats)
        Me.grbCats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grbCats.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.grbCats, CType(1, Short))
        Me.grbCats.Name = "grbCats"
        Me.grbCats.Size = New System.Drawing.Size(184, 290)
        Me.grbCats.TabIndex = 1
        Me.grbCats.TabStop = False
        Me.grbCats.Text = "xCategories"
        '
        'lblNew
        '
        Me.lblNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNew.AutoSize = True
        Me.lblNew.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNew.Location = New System.Drawing.Point(136, 271)
        Me.lrMain.SetLRSable(Me.lblNew, CType(1, Short))
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(42, 14)
        Me.lblNew.TabIndex = 9
        Me.lblNew.Text = "C3"
        Me.lblNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNewParts
        '
        Me.lblNewParts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNewParts.BackColor = System.Drawing.Color.Transparent
        Me.lblNewParts.Location = New System.Drawing.Point(4, 270)
        Me.lrMain.SetLRSable(Me.lblNewParts, CType(1, Short))
        Me.lblNewParts.Name = "lblNewParts"
        Me.lblNewParts.Size = New System.Drawing.Size(128, 14)
        Me.lblNewParts.TabIndex = 11
        Me.lblNewParts.Text = "xNew parts:"
        Me.lblNewParts.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCountAll
        '
        Me.lblCountAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCountAll.BackColor = System.Drawing.Color.Transparent
        Me.lblCountAll.Location = New System.Drawing.Point(4, 248)
        Me.lrMain.SetLRSable(Me.lblCountAll, CType(1, Short))
        Me.lblCountAll.Name = "lblCountAll"
        Me.lblCountAll.Size = New System.Drawing.Size(128, 14)
        Me.lblCountAll.TabIndex = 11
        Me.lblCountAll.Text = "xDelivery content:"
        Me.lblCountAll.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVer
        '
        Me.lblVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVer.AutoSize = True
        Me.lblVer.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVer.Location = New System.Drawing.Point(136, 227)
        Me.lrMain.SetLRSable(Me.lblVer, CType(1, Short))
        Me.lblVer.Name = "lblVer"
        Me.lblVer.Size = New System.Drawing.Size(42, 14)
        Me.lblVer.TabIndex = 9
        Me.lblVer.Text = "C1"
        Me.lblVer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVersion.Location = New System.Drawing.Point(4, 226)
        Me.lrMain.SetLRSable(Me.lblVersion, CType(1, Short))
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(128, 14)
        Me.lblVersion.TabIndex = 9
        Me.lblVersion.Text = "xDel.version:"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAll
        '
        Me.lblAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAll.AutoSize = True
        Me.lblAll.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblAll.Location = New System.Drawing.Point(136, 249)
        Me.lrMain.SetLRSable(Me.lblAll, CType(1, Short))
        Me.lblAll.Name = "lblAll"
        Me.lblAll.Size = New System.Drawing.Size(42, 14)
        Me.lblAll.TabIndex = 9
        Me.lblAll.Text = "C2"
        Me.lblAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tvwCats
        '
        Me.tvwCats.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvwCats.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwCats.ContextMenuStrip = Me.CntxtMenuStrip
        Me.tvwCats.FullRowSelect = True
        Me.tvwCats.HideSelection = False
        Me.tvwCats.ImageIndex = 2
        Me.tvwCats.ImageList = Me.imgCategories
        Me.tvwCats.Location = New System.Drawing.Point(8, 20)
        Me.lrMain.SetLRSable(Me.tvwCats, CType(1, Short))
        Me.tvwCats.Name = "tvwCats"
        Me.tvwCats.SelectedImageIndex = 0
        Me.tvwCats.Size = New System.Drawing.Size(168, 200)
        Me.tvwCats.TabIndex = 1
        '
        'imgCategories
        '
        Me.imgCategories.ImageStream = CType(resources.GetObject("imgCategories.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrMain.SetLRSable(Me.imgCategories, CType(1, Short))
        Me.imgCategories.TransparentColor = System.Drawing.SystemColors.Control
        Me.imgCategories.Images.SetKeyName(0, "GroupLevel_1.ico")
        Me.imgCategories.Images.SetKeyName(1, "GroupLevel_2.ico")
        Me.imgCategories.Images.SetKeyName(2, "GroupLevel_2.ico")
        Me.imgCategories.Images.SetKeyName(3, "GroupLevel_8.ico")
        Me.imgCategories.Images.SetKeyName(4, "GroupLevel_7.ico")
        Me.imgCategories.Images.SetKeyName(5, "GroupLevel_3.ico")
        Me.imgCategories.Images.SetKeyName(6, "GroupLevel_6.ico")
        Me.imgCategories.Images.SetKeyName(7, "GroupLevel_5.ico")
        Me.imgCategories.Images.SetKeyName(8, "GroupLevel_4.ico")
        '
        'grbParts
        '
        Me.grbParts.Controls.Add(Me.flxDocs)
        Me.grbParts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grbParts.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.grbParts, CType(1, Short))
        Me.grbParts.Name = "grbParts"
        Me.grbParts.Size = New System.Drawing.Size(428, 290)
        Me.grbParts.TabIndex = 6
        Me.grbParts.TabStop = False
        Me.grbParts.Text = "xParts"
        '
        'flxDocs
        '
        Me.flxDocs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.flxDocs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flxDocs.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.flxDocs.ColumnInfo = resources.GetString("flxDocs.ColumnInfo")
        Me.flxDocs.ExtendLastCol = True
        Me.flxDocs.Location = New System.Drawing.Point(8, 20)
        Me.lrMain.SetLRSable(Me.flxDocs, CType(1, Short))
        Me.flxDocs.Name = "flxDocs"
        Me.flxDocs.Rows.Count = 1
        Me.flxDocs.Rows.DefaultSize = 18
        Me.flxDocs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flxDocs.Size = New System.Drawing.Size(416, 260)
        Me.flxDocs.StyleInfo = resources.GetString("flxDocs.StyleInfo")
        Me.flxDocs.TabIndex = 6
        '
        'pnlMain
        '
        Me.pnlMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMain.Controls.Add(Me.SplitContainer)
        Me.pnlMain.Location = New System.Drawing.Point(8, 36)
        Me.lrMain.SetLRSable(Me.pnlMain, CType(1, Short))
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(616, 290)
        Me.pnlMain.TabIndex = 7
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(222, 408)
        Me.lrMain.SetLRSable(Me.btnCancel, CType(1, Short))
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(128, 28)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "xCancel"
        '
        'grbInfo
        '
        Me.grbInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbInfo.Controls.Add(Me.lblDescription)
        Me.grbInfo.Location = New System.Drawing.Point(8, 332)
        Me.lrMain.SetLRSable(Me.grbInfo, CType(1, Short))
        Me.grbInfo.Name = "grbInfo"
        Me.grbInfo.Size = New System.Drawing.Size(616, 70)
        Me.grbInfo.TabIndex = 11
        Me.grbInfo.TabStop = False
        Me.grbInfo.Text = "xInstructions"
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblDescription.Location = New System.Drawing.Point(10, 15)
        Me.lrMain.SetLRSable(Me.lblDescription, CType(2, Short))
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(600, 48)
        Me.lblDescription.TabIndex = 11
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        Me.lblDescription.ReadOnly = True
        Me.lblDescription.Multiline = True
        Me.lblDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Commands.Add(Me.cmdUpdate)
        Me.C1CommandHolder1.Commands.Add(Me.cmdAddUpdate)
        Me.C1CommandHolder1.Commands.Add(Me.cmdRemove)
        Me.C1CommandHolder1.Commands.Add(Me.cmdDontChangeGenerated)
        Me.C1CommandHolder1.Commands.Add(Me.cmdDontChange)
        Me.C1CommandHolder1.ImageList = Me.imgActions
        Me.C1CommandHolder1.ImageTransparentColor = System.Drawing.SystemColors.Control
        Me.lrMain.SetLRSable(Me.C1CommandHolder1, CType(1, Short))
        Me.C1CommandHolder1.Owner = Me
        Me.C1CommandHolder1.SmoothImages = False
        '
        'cmdUpdate
        '
        Me.cmdUpdate.ImageIndex = 0
        Me.lrMain.SetLRSable(Me.cmdUpdate, CType(1, Short))
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Text = "Update"
        '
        'cmdAddUpdate
        '
        Me.cmdAddUpdate.ImageIndex = 1
        Me.lrMain.SetLRSable(Me.cmdAddUpdate, CType(1, Short))
        Me.cmdAddUpdate.Name = "cmdAddUpdate"
        Me.cmdAddUpdate.Text = "Add and update"
        '
        'cmdRemove
        '
        Me.cmdRemove.ImageIndex = 2
        Me.lrMain.SetLRSable(Me.cmdRemove, CType(1, Short))
        Me.cmdRemove.Name = "cmdRemove"
        '
        'cmdDontChangeGenerated
        '
        Me.cmdDontChangeGenerated.ImageIndex = 3
        Me.lrMain.SetLRSable(Me.cmdDontChangeGenerated, CType(1, Short))
        Me.cmdDontChangeGenerated.Name = "cmdDontChangeGenerated"
        Me.cmdDontChangeGenerated.Text = "## Cancel actions for generated parts"
        '
        'cmdDontChange
        '
        Me.cmdDontChange.ImageIndex = 4
        Me.lrMain.SetLRSable(Me.cmdDontChange, CType(1, Short))
        Me.cmdDontChange.Name = "cmdDontChange"
        Me.cmdDontChange.Text = "Don't change"
        '
        'imgActions
        '
        Me.imgActions.ImageStream = CType(resources.GetObject("imgActions.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrMain.SetLRSable(Me.imgActions, CType(1, Short))
        Me.imgActions.TransparentColor = System.Drawing.SystemColors.Control
        Me.imgActions.Images.SetKeyName(0, "24_Command_2.ico")
        Me.imgActions.Images.SetKeyName(1, "24_Command_3.ico")
        Me.imgActions.Images.SetKeyName(2, "24_Command_1.ico")
        Me.imgActions.Images.SetKeyName(3, "Cancel4Generated_24.ico")
        Me.imgActions.Images.SetKeyName(4, "24_Command_4.ico")
        '
        'findManager
        '
        Me.findManager.BackColor = System.Drawing.SystemColors.Control
        Me.findManager.Dock = System.Windows.Forms.DockStyle.Right
        Me.findManager.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.findManager.Location = New System.Drawing.Point(381, 0)
        Me.lrMain.SetLRSable(Me.findManager, CType(1, Short))
        Me.findManager.Name = "findManager"
        Me.findManager.Size = New System.Drawing.Size(251, 24)
        Me.findManager.TabIndex = 0
        '
        'btnInstall
        '
        Me.btnInstall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInstall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInstall.Location = New System.Drawing.Point(356, 408)
        Me.lrMain.SetLRSable(Me.btnInstall, CType(1, Short))
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(128, 28)
        Me.btnInstall.TabIndex = 9
        Me.btnInstall.Text = "xInstall"
        '
        'C1ToolBar1
        '
        Me.C1ToolBar1.AccessibleName = "Tool Bar"
        Me.C1ToolBar1.AutoSize = False
        Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder1
        Me.C1ToolBar1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink1, Me.C1CommandLink3, Me.C1CommandLink5, Me.C1CommandLink2, Me.C1CommandLink4})
        Me.C1ToolBar1.Controls.Add(Me.findManager)
        Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.C1ToolBar1, CType(1, Short))
        Me.C1ToolBar1.Movable = False
        Me.C1ToolBar1.Name = "C1ToolBar1"
        Me.C1ToolBar1.Size = New System.Drawing.Size(632, 24)
        Me.C1ToolBar1.Text = "C1ToolBar1"
        Me.C1ToolBar1.VisualStyleBase = CType(8, C1.Win.C1Command.VisualStyle)
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.cmdUpdate
        Me.lrMain.SetLRSable(Me.C1CommandLink1, CType(1, Short))
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.cmdAddUpdate
        Me.lrMain.SetLRSable(Me.C1CommandLink3, CType(1, Short))
        Me.C1CommandLink3.SortOrder = 1
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.cmdRemove
        Me.lrMain.SetLRSable(Me.C1CommandLink5, CType(1, Short))
        Me.C1CommandLink5.SortOrder = 2
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.cmdDontChangeGenerated
        Me.lrMain.SetLRSable(Me.C1CommandLink2, CType(1, Short))
        Me.C1CommandLink2.SortOrder = 3
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.cmdDontChange
        Me.lrMain.SetLRSable(Me.C1CommandLink4, CType(1, Short))
        Me.C1CommandLink4.SortOrder = 4
        '
        'imgParts
        '
        Me.imgParts.ImageStream = CType(resources.GetObject("imgParts.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrMain.SetLRSable(Me.imgParts, CType(1, Short))
        Me.imgParts.TransparentColor = System.Drawing.SystemColors.Control
        Me.imgParts.Images.SetKeyName(0, "PartLevel_1.ico")
        Me.imgParts.Images.SetKeyName(1, "PartLevel_3.ico")
        Me.imgParts.Images.SetKeyName(2, "PartLevel_2.ico")
        Me.imgParts.Images.SetKeyName(3, "PartLevel_5.ico")
        Me.imgParts.Images.SetKeyName(4, "PartLevel_4.ico")
        '
        'tvwToolTip
        '
        Me.lrMain.SetLRSable(Me.tvwToolTip, CType(1, Short))
        '
        'lrMain
        '
        Me.lrMain.ControlClass = "frmMain"
        Me.lrMain.Namespace = "SMAP6.SmartInstaller"
        Me.lrMain.Parent = Me
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHelp.Location = New System.Drawing.Point(490, 408)
        Me.lrMain.SetLRSable(Me.btnHelp, CType(1, Short))
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(128, 28)
        Me.btnHelp.TabIndex = 12
        Me.btnHelp.Text = "Help"
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(632, 446)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.C1ToolBar1)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.grbInfo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.lrMain.SetLRSable(Me, CType(1, Short))
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.Text = "#Standard parts - SmartInstaller for"
        Me.CntxtMenuStrip.ResumeLayout(False)
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.grbCats.ResumeLayout(False)
        Me.grbCats.PerformLayout()
        Me.grbParts.ResumeLayout(False)
        CType(Me.flxDocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.grbInfo.ResumeLayout(False)
        Me.grbInfo.PerformLayout()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1ToolBar1.ResumeLayout(False)
        CType(Me.lrMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CntxtMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateAndAddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grbCats As System.Windows.Forms.GroupBox
    Friend WithEvents tvwCats As System.Windows.Forms.TreeView
    Friend WithEvents grbParts As System.Windows.Forms.GroupBox
    Friend WithEvents flxDocs As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents grbInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCountAll As System.Windows.Forms.Label
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents lblDescription As TextBox
    Friend WithEvents lblNewParts As System.Windows.Forms.Label
    Friend WithEvents cmdUpdate As C1.Win.C1Command.C1Command
    Friend WithEvents cmdAddUpdate As C1.Win.C1Command.C1Command
    Friend WithEvents cmdDontChange As C1.Win.C1Command.C1Command
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents lblAll As System.Windows.Forms.Label
    Friend WithEvents lblVer As System.Windows.Forms.Label
    Friend WithEvents imgParts As System.Windows.Forms.ImageList
    Friend WithEvents imgCategories As System.Windows.Forms.ImageList
    Friend WithEvents imgActions As System.Windows.Forms.ImageList
    Friend WithEvents cmdRemove As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents tvwToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lrMain As AlleVia.Common.LangRes
    Friend WithEvents cmdDontChangeGenerated As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents DontChangeGeneratedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnHelp As Button
    Friend WithEvents findManager As SMAP6.Controls.FindManagerControl
    Friend WithEvents DontChangeToolStripMenuItem As ToolStripMenuItem
End Class
