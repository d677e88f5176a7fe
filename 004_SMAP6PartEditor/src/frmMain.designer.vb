Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents lrMain As AlleVia.Common.LangRes
    Friend WithEvents mnuPropSync As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents tlbPropSync As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbSep0 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tabFrameDesign As System.Windows.Forms.TabPage
    Friend WithEvents ctrFrameDesign As ctrFrameDesign
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        If Not frmHelp Is Nothing Then frmHelp.Dispose()
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents ctmAdd As System.Windows.Forms.MenuItem
    Friend WithEvents ctmDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCustomProperties As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSMAPInfo As System.Windows.Forms.MenuItem
    Friend WithEvents grbMain As System.Windows.Forms.GroupBox
    Friend WithEvents tlbMain As System.Windows.Forms.ToolBar
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSubHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents imlToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabSMAPInfo As System.Windows.Forms.TabPage
    Friend WithEvents ctmGrid As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddCustom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteCustom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddChar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteChar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCat As System.Windows.Forms.MenuItem
    Friend WithEvents tlbAddCustom As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbDeleteCustom As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbAddChar As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbDeleteChar As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbCat As System.Windows.Forms.ToolBarButton
    Friend WithEvents tabFile As System.Windows.Forms.TabPage
    Friend WithEvents tabDoc As System.Windows.Forms.TabPage
    Friend WithEvents fxgFileProps As fxgEditFileProps
    Friend WithEvents fxgChars As fxgEditCharacteristics
    Friend WithEvents tabPropItem As System.Windows.Forms.TabPage
    Friend WithEvents pgPropItem As System.Windows.Forms.PropertyGrid
    Friend WithEvents pgDoc As System.Windows.Forms.PropertyGrid
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents ctrEditHeader As ctrEditStreamHeader
    Friend WithEvents tabPiping As System.Windows.Forms.TabPage
    Friend WithEvents tabBC As System.Windows.Forms.TabPage
    Friend WithEvents ctrPiping As ctrEditPiping
    Friend WithEvents ctrBC As ctrEditBC
    Friend WithEvents btnRemoveLang As System.Windows.Forms.Button
    Friend WithEvents ttpMain As System.Windows.Forms.ToolTip
    Friend WithEvents chkCheckVersion As System.Windows.Forms.CheckBox
    Friend WithEvents mnuVisNav As System.Windows.Forms.MenuItem
    Friend WithEvents tlbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbVisNav As System.Windows.Forms.ToolBarButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.imlToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.grbMain = New System.Windows.Forms.GroupBox
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabFile = New System.Windows.Forms.TabPage
        Me.fxgFileProps = New fxgEditFileProps
        Me.tabSMAPInfo = New System.Windows.Forms.TabPage
        Me.cmbLanguage = New System.Windows.Forms.ComboBox
        Me.lblLanguage = New System.Windows.Forms.Label
        Me.chkCheckVersion = New System.Windows.Forms.CheckBox
        Me.btnRemoveLang = New System.Windows.Forms.Button
        Me.fxgChars = New fxgEditCharacteristics
        Me.ctrEditHeader = New ctrEditStreamHeader
        Me.tabPiping = New System.Windows.Forms.TabPage
        Me.ctrPiping = New ctrEditPiping
        Me.tabBC = New System.Windows.Forms.TabPage
        Me.ctrBC = New ctrEditBC
        Me.tabFrameDesign = New System.Windows.Forms.TabPage
        Me.ctrFrameDesign = New ctrFrameDesign
        Me.tabDoc = New System.Windows.Forms.TabPage
        Me.pgDoc = New System.Windows.Forms.PropertyGrid
        Me.tabPropItem = New System.Windows.Forms.TabPage
        Me.pgPropItem = New System.Windows.Forms.PropertyGrid
        Me.ctmGrid = New System.Windows.Forms.ContextMenu
        Me.ctmAdd = New System.Windows.Forms.MenuItem
        Me.ctmDelete = New System.Windows.Forms.MenuItem
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuPropSync = New System.Windows.Forms.MenuItem
        Me.mnuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuCustomProperties = New System.Windows.Forms.MenuItem
        Me.mnuAddCustom = New System.Windows.Forms.MenuItem
        Me.mnuDeleteCustom = New System.Windows.Forms.MenuItem
        Me.mnuSMAPInfo = New System.Windows.Forms.MenuItem
        Me.mnuAddChar = New System.Windows.Forms.MenuItem
        Me.mnuDeleteChar = New System.Windows.Forms.MenuItem
        Me.mnuSep = New System.Windows.Forms.MenuItem
        Me.mnuCat = New System.Windows.Forms.MenuItem
        Me.mnuVisNav = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuSubHelp = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.tlbMain = New System.Windows.Forms.ToolBar
        Me.tlbPropSync = New System.Windows.Forms.ToolBarButton
        Me.tlbSep0 = New System.Windows.Forms.ToolBarButton
        Me.tlbAddCustom = New System.Windows.Forms.ToolBarButton
        Me.tlbDeleteCustom = New System.Windows.Forms.ToolBarButton
        Me.tlbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tlbAddChar = New System.Windows.Forms.ToolBarButton
        Me.tlbDeleteChar = New System.Windows.Forms.ToolBarButton
        Me.tlbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tlbCat = New System.Windows.Forms.ToolBarButton
        Me.tlbVisNav = New System.Windows.Forms.ToolBarButton
        Me.lrMain = New AlleVia.Common.LangRes(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button
        Me.grbMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabFile.SuspendLayout()
        CType(Me.fxgFileProps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSMAPInfo.SuspendLayout()
        CType(Me.fxgChars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPiping.SuspendLayout()
        Me.tabBC.SuspendLayout()
        Me.tabFrameDesign.SuspendLayout()
        Me.tabDoc.SuspendLayout()
        Me.tabPropItem.SuspendLayout()
        CType(Me.lrMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imlToolbar
        '
        Me.imlToolbar.ImageStream = CType(resources.GetObject("imlToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrMain.SetLRSable(Me.imlToolbar, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.imlToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imlToolbar.Images.SetKeyName(0, "")
        Me.imlToolbar.Images.SetKeyName(1, "")
        Me.imlToolbar.Images.SetKeyName(2, "")
        Me.imlToolbar.Images.SetKeyName(3, "")
        Me.imlToolbar.Images.SetKeyName(4, "")
        Me.imlToolbar.Images.SetKeyName(5, "")
        Me.imlToolbar.Images.SetKeyName(6, "")
        Me.imlToolbar.Images.SetKeyName(7, "")
        Me.imlToolbar.Images.SetKeyName(8, "")
        Me.imlToolbar.Images.SetKeyName(9, "")
        '
        'grbMain
        '
        Me.grbMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbMain.Controls.Add(Me.tabMain)
        Me.grbMain.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grbMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.grbMain.Location = New System.Drawing.Point(4, 28)
        Me.lrMain.SetLRSable(Me.grbMain, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.grbMain.Name = "grbMain"
        Me.grbMain.Size = New System.Drawing.Size(484, 436)
        Me.grbMain.TabIndex = 0
        Me.grbMain.TabStop = False
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabFile)
        Me.tabMain.Controls.Add(Me.tabSMAPInfo)
        Me.tabMain.Controls.Add(Me.tabPiping)
        Me.tabMain.Controls.Add(Me.tabBC)
        Me.tabMain.Controls.Add(Me.tabFrameDesign)
        Me.tabMain.Controls.Add(Me.tabDoc)
        Me.tabMain.Controls.Add(Me.tabPropItem)
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tabMain.HotTrack = True
        Me.tabMain.ItemSize = New System.Drawing.Size(62, 18)
        Me.tabMain.Location = New System.Drawing.Point(8, 16)
        Me.lrMain.SetLRSable(Me.tabMain, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(472, 412)
        Me.tabMain.TabIndex = 0
        '
        'tabFile
        '
        Me.tabFile.Controls.Add(Me.fxgFileProps)
        Me.tabFile.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabFile, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabFile.Name = "tabFile"
        Me.tabFile.Size = New System.Drawing.Size(464, 386)
        Me.tabFile.TabIndex = 0
        Me.tabFile.Text = "File properties"
        '
        'fxgFileProps
        '
        Me.fxgFileProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fxgFileProps.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fxgFileProps.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:124;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.fxgFileProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fxgFileProps.ExtendLastCol = True
        Me.fxgFileProps.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.fxgFileProps, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.fxgFileProps.Name = "fxgFileProps"
        Me.fxgFileProps.Rows.Count = 1
        Me.fxgFileProps.Rows.DefaultSize = 18
        Me.fxgFileProps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fxgFileProps.Size = New System.Drawing.Size(464, 386)
        Me.fxgFileProps.StyleInfo = resources.GetString("fxgFileProps.StyleInfo")
        Me.fxgFileProps.TabIndex = 0
        '
        'tabSMAPInfo
        '
        Me.tabSMAPInfo.Controls.Add(Me.cmbLanguage)
        Me.tabSMAPInfo.Controls.Add(Me.lblLanguage)
        Me.tabSMAPInfo.Controls.Add(Me.chkCheckVersion)
        Me.tabSMAPInfo.Controls.Add(Me.btnRemoveLang)
        Me.tabSMAPInfo.Controls.Add(Me.fxgChars)
        Me.tabSMAPInfo.Controls.Add(Me.ctrEditHeader)
        Me.tabSMAPInfo.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabSMAPInfo, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabSMAPInfo.Name = "tabSMAPInfo"
        Me.tabSMAPInfo.Size = New System.Drawing.Size(464, 386)
        Me.tabSMAPInfo.TabIndex = 1
        Me.tabSMAPInfo.Text = "SMAPInfo"
        '
        'cmbLanguage
        '
        Me.cmbLanguage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.Enabled = False
        Me.cmbLanguage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbLanguage.ItemHeight = 13
        Me.cmbLanguage.Location = New System.Drawing.Point(120, 352)
        Me.lrMain.SetLRSable(Me.cmbLanguage, AlleVia.Common.LRSOption.LRSizableAndFontVarying)
        Me.cmbLanguage.MaxDropDownItems = 10
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(240, 21)
        Me.cmbLanguage.TabIndex = 19
        Me.cmbLanguage.Visible = False
        '
        'lblLanguage
        '
        Me.lblLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLanguage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLanguage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLanguage.Location = New System.Drawing.Point(8, 356)
        Me.lrMain.SetLRSable(Me.lblLanguage, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(104, 16)
        Me.lblLanguage.TabIndex = 18
        Me.lblLanguage.Text = "Language:"
        Me.lblLanguage.Visible = False
        '
        'chkCheckVersion
        '
        Me.chkCheckVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCheckVersion.Checked = True
        Me.chkCheckVersion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCheckVersion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkCheckVersion.Location = New System.Drawing.Point(8, 328)
        Me.lrMain.SetLRSable(Me.chkCheckVersion, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.chkCheckVersion.Name = "chkCheckVersion"
        Me.chkCheckVersion.Size = New System.Drawing.Size(448, 16)
        Me.chkCheckVersion.TabIndex = 22
        Me.chkCheckVersion.Text = "Check version"
        Me.chkCheckVersion.Visible = False
        '
        'btnRemoveLang
        '
        Me.btnRemoveLang.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveLang.Enabled = False
        Me.btnRemoveLang.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveLang.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnRemoveLang.Location = New System.Drawing.Point(372, 352)
        Me.lrMain.SetLRSable(Me.btnRemoveLang, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.btnRemoveLang.Name = "btnRemoveLang"
        Me.btnRemoveLang.Size = New System.Drawing.Size(80, 20)
        Me.btnRemoveLang.TabIndex = 21
        Me.btnRemoveLang.Text = "Remove"
        Me.btnRemoveLang.Visible = False
        '
        'fxgChars
        '
        Me.fxgChars.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fxgChars.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fxgChars.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fxgChars.ColumnInfo = "5,0,0,0,0,90,Columns:0{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:50;}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.fxgChars.ExtendLastCol = True
        Me.fxgChars.Location = New System.Drawing.Point(0, 232)
        Me.lrMain.SetLRSable(Me.fxgChars, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.fxgChars.Name = "fxgChars"
        Me.fxgChars.Rows.Count = 1
        Me.fxgChars.Rows.DefaultSize = 18
        Me.fxgChars.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fxgChars.Size = New System.Drawing.Size(464, 152)
        Me.fxgChars.StyleInfo = resources.GetString("fxgChars.StyleInfo")
        Me.fxgChars.TabIndex = 14
        '
        'ctrEditHeader
        '
        Me.ctrEditHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctrEditHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctrEditHeader.Location = New System.Drawing.Point(-4, 0)
        Me.lrMain.SetLRSable(Me.ctrEditHeader, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctrEditHeader.Name = "ctrEditHeader"
        Me.ctrEditHeader.Size = New System.Drawing.Size(472, 228)
        Me.ctrEditHeader.TabIndex = 20
        '
        'tabPiping
        '
        Me.tabPiping.Controls.Add(Me.ctrPiping)
        Me.tabPiping.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabPiping, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabPiping.Name = "tabPiping"
        Me.tabPiping.Size = New System.Drawing.Size(464, 386)
        Me.tabPiping.TabIndex = 4
        Me.tabPiping.Text = "Piping"
        '
        'ctrPiping
        '
        Me.ctrPiping.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctrPiping.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.ctrPiping, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctrPiping.Name = "ctrPiping"
        Me.ctrPiping.Size = New System.Drawing.Size(464, 386)
        Me.ctrPiping.TabIndex = 0
        '
        'tabBC
        '
        Me.tabBC.Controls.Add(Me.ctrBC)
        Me.tabBC.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabBC, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabBC.Name = "tabBC"
        Me.tabBC.Size = New System.Drawing.Size(464, 386)
        Me.tabBC.TabIndex = 5
        Me.tabBC.Text = "BC"
        '
        'ctrBC
        '
        Me.ctrBC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctrBC.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.ctrBC, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctrBC.Name = "ctrBC"
        Me.ctrBC.Size = New System.Drawing.Size(464, 386)
        Me.ctrBC.TabIndex = 0
        '
        'tabFrameDesign
        '
        Me.tabFrameDesign.Controls.Add(Me.ctrFrameDesign)
        Me.tabFrameDesign.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabFrameDesign, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabFrameDesign.Name = "tabFrameDesign"
        Me.tabFrameDesign.Size = New System.Drawing.Size(464, 386)
        Me.tabFrameDesign.TabIndex = 6
        Me.tabFrameDesign.Text = "Frame Design"
        Me.tabFrameDesign.UseVisualStyleBackColor = True
        '
        'ctrFrameDesign
        '
        Me.ctrFrameDesign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctrFrameDesign.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.ctrFrameDesign, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctrFrameDesign.Name = "ctrFrameDesign"
        Me.ctrFrameDesign.Size = New System.Drawing.Size(464, 386)
        Me.ctrFrameDesign.TabIndex = 1
        '
        'tabDoc
        '
        Me.tabDoc.Controls.Add(Me.pgDoc)
        Me.tabDoc.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabDoc, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabDoc.Name = "tabDoc"
        Me.tabDoc.Size = New System.Drawing.Size(464, 386)
        Me.tabDoc.TabIndex = 2
        Me.tabDoc.Text = "Doc"
        '
        'pgDoc
        '
        Me.pgDoc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgDoc.HelpVisible = False
        Me.pgDoc.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.pgDoc.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.pgDoc, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.pgDoc.Name = "pgDoc"
        Me.pgDoc.Size = New System.Drawing.Size(464, 386)
        Me.pgDoc.TabIndex = 0
        Me.pgDoc.ToolbarVisible = False
        '
        'tabPropItem
        '
        Me.tabPropItem.Controls.Add(Me.pgPropItem)
        Me.tabPropItem.Location = New System.Drawing.Point(4, 22)
        Me.lrMain.SetLRSable(Me.tabPropItem, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tabPropItem.Name = "tabPropItem"
        Me.tabPropItem.Size = New System.Drawing.Size(464, 386)
        Me.tabPropItem.TabIndex = 3
        Me.tabPropItem.Text = "PropItem"
        '
        'pgPropItem
        '
        Me.pgPropItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgPropItem.HelpVisible = False
        Me.pgPropItem.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.pgPropItem.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.pgPropItem, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.pgPropItem.Name = "pgPropItem"
        Me.pgPropItem.Size = New System.Drawing.Size(464, 386)
        Me.pgPropItem.TabIndex = 0
        Me.pgPropItem.ToolbarVisible = False
        '
        'ctmGrid
        '
        Me.lrMain.SetLRSable(Me.ctmGrid, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctmGrid.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ctmAdd, Me.ctmDelete})
        '
        'ctmAdd
        '
        Me.ctmAdd.Index = 0
        Me.lrMain.SetLRSable(Me.ctmAdd, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctmAdd.Text = "Add new"
        '
        'ctmDelete
        '
        Me.ctmDelete.Index = 1
        Me.lrMain.SetLRSable(Me.ctmDelete, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.ctmDelete.Text = "Delete"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(84, 471)
        Me.lrMain.SetLRSable(Me.btnCancel, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(128, 28)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnOK.Location = New System.Drawing.Point(218, 471)
        Me.lrMain.SetLRSable(Me.btnOK, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(128, 28)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'mnuMain
        '
        Me.lrMain.SetLRSable(Me.mnuMain, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuCustomProperties, Me.mnuSMAPInfo, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.lrMain.SetLRSable(Me.mnuFile, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPropSync, Me.mnuSep2, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuPropSync
        '
        Me.mnuPropSync.Index = 0
        Me.lrMain.SetLRSable(Me.mnuPropSync, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuPropSync.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
        Me.mnuPropSync.Text = "&Synchronize"
        '
        'mnuSep2
        '
        Me.mnuSep2.Index = 1
        Me.lrMain.SetLRSable(Me.mnuSep2, AlleVia.Common.LRSOption.Constant)
        Me.mnuSep2.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 2
        Me.lrMain.SetLRSable(Me.mnuExit, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuExit.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftX
        Me.mnuExit.Text = "&Exit"
        '
        'mnuCustomProperties
        '
        Me.mnuCustomProperties.Index = 1
        Me.lrMain.SetLRSable(Me.mnuCustomProperties, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuCustomProperties.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddCustom, Me.mnuDeleteCustom})
        Me.mnuCustomProperties.Text = "&Custom properties"
        '
        'mnuAddCustom
        '
        Me.mnuAddCustom.Index = 0
        Me.lrMain.SetLRSable(Me.mnuAddCustom, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuAddCustom.Shortcut = System.Windows.Forms.Shortcut.CtrlIns
        Me.mnuAddCustom.Text = "&Add new"
        '
        'mnuDeleteCustom
        '
        Me.mnuDeleteCustom.Enabled = False
        Me.mnuDeleteCustom.Index = 1
        Me.lrMain.SetLRSable(Me.mnuDeleteCustom, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuDeleteCustom.Shortcut = System.Windows.Forms.Shortcut.CtrlDel
        Me.mnuDeleteCustom.Text = "&Delete"
        '
        'mnuSMAPInfo
        '
        Me.mnuSMAPInfo.Index = 2
        Me.lrMain.SetLRSable(Me.mnuSMAPInfo, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuSMAPInfo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddChar, Me.mnuDeleteChar, Me.mnuSep, Me.mnuCat, Me.mnuVisNav})
        Me.mnuSMAPInfo.Text = "&SMAP info"
        '
        'mnuAddChar
        '
        Me.mnuAddChar.Index = 0
        Me.lrMain.SetLRSable(Me.mnuAddChar, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuAddChar.Shortcut = System.Windows.Forms.Shortcut.ShiftIns
        Me.mnuAddChar.Text = "&Add new characteristic"
        '
        'mnuDeleteChar
        '
        Me.mnuDeleteChar.Enabled = False
        Me.mnuDeleteChar.Index = 1
        Me.lrMain.SetLRSable(Me.mnuDeleteChar, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuDeleteChar.Shortcut = System.Windows.Forms.Shortcut.ShiftDel
        Me.mnuDeleteChar.Text = "&Delete characteristic"
        '
        'mnuSep
        '
        Me.mnuSep.Index = 2
        Me.lrMain.SetLRSable(Me.mnuSep, AlleVia.Common.LRSOption.Constant)
        Me.mnuSep.Text = "-"
        '
        'mnuCat
        '
        Me.mnuCat.Index = 3
        Me.lrMain.SetLRSable(Me.mnuCat, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuCat.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftC
        Me.mnuCat.Text = "&Category ..."
        '
        'mnuVisNav
        '
        Me.mnuVisNav.Index = 4
        Me.lrMain.SetLRSable(Me.mnuVisNav, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuVisNav.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftN
        Me.mnuVisNav.Text = "Visual &navigation category ..."
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 3
        Me.lrMain.SetLRSable(Me.mnuHelp, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSubHelp, Me.mnuAbout})
        Me.mnuHelp.Text = "Help"
        '
        'mnuSubHelp
        '
        Me.mnuSubHelp.Index = 0
        Me.lrMain.SetLRSable(Me.mnuSubHelp, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuSubHelp.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.mnuSubHelp.Text = "Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 1
        Me.lrMain.SetLRSable(Me.mnuAbout, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.mnuAbout.Text = "About"
        Me.mnuAbout.Visible = False
        '
        'tlbMain
        '
        Me.tlbMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tlbMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tlbPropSync, Me.tlbSep0, Me.tlbAddCustom, Me.tlbDeleteCustom, Me.tlbSep1, Me.tlbAddChar, Me.tlbDeleteChar, Me.tlbSep2, Me.tlbCat, Me.tlbVisNav})
        Me.tlbMain.ButtonSize = New System.Drawing.Size(67, 44)
        Me.tlbMain.Divider = False
        Me.tlbMain.DropDownArrows = True
        Me.tlbMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tlbMain.ImageList = Me.imlToolbar
        Me.tlbMain.Location = New System.Drawing.Point(0, 0)
        Me.lrMain.SetLRSable(Me.tlbMain, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbMain.Name = "tlbMain"
        Me.tlbMain.ShowToolTips = True
        Me.tlbMain.Size = New System.Drawing.Size(492, 34)
        Me.tlbMain.TabIndex = 10
        Me.tlbMain.Wrappable = False
        '
        'tlbPropSync
        '
        Me.tlbPropSync.ImageIndex = 0
        Me.lrMain.SetLRSable(Me.tlbPropSync, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbPropSync.Name = "tlbPropSync"
        '
        'tlbSep0
        '
        Me.lrMain.SetLRSable(Me.tlbSep0, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbSep0.Name = "tlbSep0"
        Me.tlbSep0.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbAddCustom
        '
        Me.tlbAddCustom.ImageIndex = 2
        Me.lrMain.SetLRSable(Me.tlbAddCustom, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbAddCustom.Name = "tlbAddCustom"
        Me.tlbAddCustom.ToolTipText = "Add custom properties"
        '
        'tlbDeleteCustom
        '
        Me.tlbDeleteCustom.Enabled = False
        Me.tlbDeleteCustom.ImageIndex = 3
        Me.lrMain.SetLRSable(Me.tlbDeleteCustom, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbDeleteCustom.Name = "tlbDeleteCustom"
        Me.tlbDeleteCustom.ToolTipText = "Delete custom properties"
        '
        'tlbSep1
        '
        Me.lrMain.SetLRSable(Me.tlbSep1, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbSep1.Name = "tlbSep1"
        Me.tlbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbAddChar
        '
        Me.tlbAddChar.ImageIndex = 5
        Me.lrMain.SetLRSable(Me.tlbAddChar, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbAddChar.Name = "tlbAddChar"
        Me.tlbAddChar.ToolTipText = "Add SMAP properties"
        '
        'tlbDeleteChar
        '
        Me.tlbDeleteChar.Enabled = False
        Me.tlbDeleteChar.ImageIndex = 6
        Me.lrMain.SetLRSable(Me.tlbDeleteChar, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbDeleteChar.Name = "tlbDeleteChar"
        Me.tlbDeleteChar.ToolTipText = "Delete SMAP properties"
        '
        'tlbSep2
        '
        Me.lrMain.SetLRSable(Me.tlbSep2, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbSep2.Name = "tlbSep2"
        Me.tlbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbCat
        '
        Me.tlbCat.ImageIndex = 8
        Me.lrMain.SetLRSable(Me.tlbCat, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbCat.Name = "tlbCat"
        Me.tlbCat.ToolTipText = "Select category"
        '
        'tlbVisNav
        '
        Me.tlbVisNav.ImageIndex = 9
        Me.lrMain.SetLRSable(Me.tlbVisNav, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.tlbVisNav.Name = "tlbVisNav"
        Me.tlbVisNav.ToolTipText = "Select visual naviagtion category"
        '
        'lrMain
        '
        Me.lrMain.CallInEndInit = False
        Me.lrMain.ControlClass = "frmMain"
        Me.lrMain.Namespace = "SMAP6.PartEditor"
        Me.lrMain.Parent = Me
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHelp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnHelp.Location = New System.Drawing.Point(352, 471)
        Me.lrMain.SetLRSable(Me.btnHelp, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(128, 28)
        Me.btnHelp.TabIndex = 11
        Me.btnHelp.Text = "Help"
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 512)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.tlbMain)
        Me.Controls.Add(Me.grbMain)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.lrMain.SetLRSable(Me, AlleVia.Common.LRSOption.LRSizableAndTranslatable)
        Me.Menu = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(500, 550)
        Me.Name = "frmMain"
        Me.Text = "PartEditor"
        Me.TopMost = True
        Me.grbMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabFile.ResumeLayout(False)
        CType(Me.fxgFileProps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSMAPInfo.ResumeLayout(False)
        CType(Me.fxgChars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPiping.ResumeLayout(False)
        Me.tabBC.ResumeLayout(False)
        Me.tabFrameDesign.ResumeLayout(False)
        Me.tabDoc.ResumeLayout(False)
        Me.tabPropItem.ResumeLayout(False)
        CType(Me.lrMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
