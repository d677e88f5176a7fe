Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer 'Required by the Windows Form Designer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        txtSMAPFolder = New System.Windows.Forms.TextBox()
        btnBrowseSMAPFolder = New System.Windows.Forms.Button()
        lblSMAPFolder = New System.Windows.Forms.Label()
        btnSave = New System.Windows.Forms.Button()
        btnCancel = New System.Windows.Forms.Button()
        pnlSep1 = New System.Windows.Forms.Panel()
        pnlSep2 = New System.Windows.Forms.Panel()
        lblWelcome = New System.Windows.Forms.Label()
        lblFollow = New System.Windows.Forms.Label()
        lblStep2 = New System.Windows.Forms.Label()
        lblPartsFolder = New System.Windows.Forms.Label()
        btnLoadDefaults = New System.Windows.Forms.Button()
        txtDatabase = New System.Windows.Forms.TextBox()
        lblDatabase = New System.Windows.Forms.Label()
        btnBrowseDatabase = New System.Windows.Forms.Button()
        txtPartsFolder = New System.Windows.Forms.TextBox()
        btnBrowseGenFolder = New System.Windows.Forms.Button()
        lblItemTypeTC = New System.Windows.Forms.Label()
        grpLocation = New System.Windows.Forms.GroupBox()
        pnlTC = New System.Windows.Forms.Panel()
        txtRevisionPatternTC = New System.Windows.Forms.TextBox()
        txtItemIdPatternTC = New System.Windows.Forms.TextBox()
        lblRevisionPatternTC = New System.Windows.Forms.Label()
        lblItemIdPatternTC = New System.Windows.Forms.Label()
        txtItemTypeTC = New System.Windows.Forms.TextBox()
        lblContentType = New System.Windows.Forms.Label()
        pnlContentTypes = New System.Windows.Forms.TableLayoutPanel()
        lblContentTypePart = New System.Windows.Forms.Label()
        lblContentTypeDoc = New System.Windows.Forms.Label()
        lblContentTypeRev = New System.Windows.Forms.Label()
        txtContentTypePartIXT = New System.Windows.Forms.TextBox()
        txtContentTypeRevIXT = New System.Windows.Forms.TextBox()
        txtContentTypeDocIXT = New System.Windows.Forms.TextBox()
        lblGenFolder = New System.Windows.Forms.Label()
        lblWorkingFolder = New System.Windows.Forms.Label()
        txtGenFolderFS = New System.Windows.Forms.TextBox()
        txtGenFolderIC = New System.Windows.Forms.TextBox()
        txtGenFolderIXT = New System.Windows.Forms.TextBox()
        txtWorkFolderFS = New System.Windows.Forms.TextBox()
        txtWorkFolderIC = New System.Windows.Forms.TextBox()
        txtWorkFolderIXT = New System.Windows.Forms.TextBox()
        btnBrowseWorkFolder = New System.Windows.Forms.Button()
        chkSetReleaseStatusFS = New System.Windows.Forms.CheckBox()
        btnBrowsePartsFolder = New System.Windows.Forms.Button()
        pnlStep2 = New System.Windows.Forms.Panel()
        cmbPlatform = New System.Windows.Forms.ComboBox()
        cmbProperty = New System.Windows.Forms.ComboBox()
        lblPropertyForPartName = New System.Windows.Forms.Label()
        chkAddVersion = New System.Windows.Forms.CheckBox()
        lblPlatform = New System.Windows.Forms.Label()
        lrMain = New AlleVia.Common.LangRes(components)
        btnHelp = New System.Windows.Forms.Button()
        grpLocation.SuspendLayout()
        pnlTC.SuspendLayout()
        pnlContentTypes.SuspendLayout()
        pnlStep2.SuspendLayout()
        CType(lrMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtSMAPFolder
        '
        txtSMAPFolder.BackColor = System.Drawing.SystemColors.Window
        txtSMAPFolder.ForeColor = System.Drawing.SystemColors.WindowText
        txtSMAPFolder.Location = New System.Drawing.Point(10, 157)
        lrMain.SetLRSable(txtSMAPFolder, AlleVia.Common.LRSOption.NoLRS)
        txtSMAPFolder.Name = "txtSMAPFolder"
        txtSMAPFolder.Size = New System.Drawing.Size(376, 21)
        txtSMAPFolder.TabIndex = 6
        '
        'btnBrowseSMAPFolder
        '
        btnBrowseSMAPFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnBrowseSMAPFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnBrowseSMAPFolder.Location = New System.Drawing.Point(402, 157)
        lrMain.SetLRSable(btnBrowseSMAPFolder, AlleVia.Common.LRSOption.Size)
        btnBrowseSMAPFolder.Name = "btnBrowseSMAPFolder"
        btnBrowseSMAPFolder.Size = New System.Drawing.Size(88, 22)
        btnBrowseSMAPFolder.TabIndex = 7
        btnBrowseSMAPFolder.Text = "Browse..."
        '
        'lblSMAPFolder
        '
        lblSMAPFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblSMAPFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        lblSMAPFolder.Location = New System.Drawing.Point(10, 126)
        lrMain.SetLRSable(lblSMAPFolder, AlleVia.Common.LRSOption.Size)
        lblSMAPFolder.Name = "lblSMAPFolder"
        lblSMAPFolder.Size = New System.Drawing.Size(480, 28)
        lblSMAPFolder.TabIndex = 5
        lblSMAPFolder.Text = "Step 1 - Specify the location of the Standard Parts configuration folder. It is n" &
    "ot recommended to set this path to a managed location."
        '
        'btnSave
        '
        btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnSave.Location = New System.Drawing.Point(310, 616)
        lrMain.SetLRSable(btnSave, AlleVia.Common.LRSOption.Size)
        btnSave.Name = "btnSave"
        btnSave.Size = New System.Drawing.Size(84, 22)
        btnSave.TabIndex = 0
        btnSave.Text = "Save"
        '
        'btnCancel
        '
        btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnCancel.Location = New System.Drawing.Point(216, 616)
        lrMain.SetLRSable(btnCancel, AlleVia.Common.LRSOption.Size)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New System.Drawing.Size(84, 22)
        btnCancel.TabIndex = 1
        btnCancel.Text = "Cancel"
        '
        'pnlSep1
        '
        pnlSep1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        pnlSep1.Location = New System.Drawing.Point(10, 107)
        lrMain.SetLRSable(pnlSep1, AlleVia.Common.LRSOption.Size)
        pnlSep1.Name = "pnlSep1"
        pnlSep1.Size = New System.Drawing.Size(480, 4)
        pnlSep1.TabIndex = 4
        '
        'pnlSep2
        '
        pnlSep2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        pnlSep2.Location = New System.Drawing.Point(10, 193)
        lrMain.SetLRSable(pnlSep2, AlleVia.Common.LRSOption.Size)
        pnlSep2.Name = "pnlSep2"
        pnlSep2.Size = New System.Drawing.Size(480, 4)
        pnlSep2.TabIndex = 8
        '
        'lblWelcome
        '
        lblWelcome.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        lblWelcome.Location = New System.Drawing.Point(10, 9)
        lrMain.SetLRSable(lblWelcome, AlleVia.Common.LRSOption.Size)
        lblWelcome.Name = "lblWelcome"
        lblWelcome.Size = New System.Drawing.Size(493, 87)
        lblWelcome.TabIndex = 2
        lblWelcome.Text = resources.GetString("lblWelcome.Text")
        '
        'lblFollow
        '
        lblFollow.Anchor = System.Windows.Forms.AnchorStyles.Top
        lblFollow.Location = New System.Drawing.Point(12, 88)
        lrMain.SetLRSable(lblFollow, AlleVia.Common.LRSOption.Size)
        lblFollow.Name = "lblFollow"
        lblFollow.Size = New System.Drawing.Size(480, 16)
        lblFollow.TabIndex = 3
        lblFollow.Text = "Follow the steps below."
        '
        'lblStep2
        '
        lblStep2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        lblStep2.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblStep2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        lblStep2.Location = New System.Drawing.Point(10, 3)
        lrMain.SetLRSable(lblStep2, AlleVia.Common.LRSOption.Size)
        lblStep2.Name = "lblStep2"
        lblStep2.Size = New System.Drawing.Size(384, 33)
        lblStep2.TabIndex = 0
        lblStep2.Text = "Step 2 - Set working database, locations of the Standard Parts subordinate folder" &
    "s, platform and the additional settings."
        '
        'lblPartsFolder
        '
        lblPartsFolder.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        lblPartsFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblPartsFolder.Location = New System.Drawing.Point(10, 92)
        lrMain.SetLRSable(lblPartsFolder, AlleVia.Common.LRSOption.Size)
        lblPartsFolder.Name = "lblPartsFolder"
        lblPartsFolder.Size = New System.Drawing.Size(453, 17)
        lblPartsFolder.TabIndex = 5
        lblPartsFolder.Text = "Parts folder location:"
        '
        'btnLoadDefaults
        '
        btnLoadDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnLoadDefaults.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnLoadDefaults.Location = New System.Drawing.Point(402, 10)
        lrMain.SetLRSable(btnLoadDefaults, AlleVia.Common.LRSOption.Size)
        btnLoadDefaults.Name = "btnLoadDefaults"
        btnLoadDefaults.Size = New System.Drawing.Size(88, 22)
        btnLoadDefaults.TabIndex = 1
        btnLoadDefaults.Text = "Defaults"
        '
        'txtDatabase
        '
        txtDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtDatabase.Enabled = False
        txtDatabase.Location = New System.Drawing.Point(10, 64)
        lrMain.SetLRSable(txtDatabase, AlleVia.Common.LRSOption.NoLRS)
        txtDatabase.Name = "txtDatabase"
        txtDatabase.Size = New System.Drawing.Size(376, 21)
        txtDatabase.TabIndex = 3
        '
        'lblDatabase
        '
        lblDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblDatabase.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblDatabase.Location = New System.Drawing.Point(10, 46)
        lrMain.SetLRSable(lblDatabase, AlleVia.Common.LRSOption.Size)
        lblDatabase.Name = "lblDatabase"
        lblDatabase.Size = New System.Drawing.Size(480, 15)
        lblDatabase.TabIndex = 2
        lblDatabase.Text = "Database file location:"
        '
        'btnBrowseDatabase
        '
        btnBrowseDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnBrowseDatabase.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnBrowseDatabase.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnBrowseDatabase.Location = New System.Drawing.Point(402, 64)
        lrMain.SetLRSable(btnBrowseDatabase, AlleVia.Common.LRSOption.Size)
        btnBrowseDatabase.Name = "btnBrowseDatabase"
        btnBrowseDatabase.Size = New System.Drawing.Size(88, 22)
        btnBrowseDatabase.TabIndex = 4
        btnBrowseDatabase.Text = "Browse..."
        '
        'txtPartsFolder
        '
        txtPartsFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtPartsFolder.Location = New System.Drawing.Point(10, 112)
        lrMain.SetLRSable(txtPartsFolder, AlleVia.Common.LRSOption.NoLRS)
        txtPartsFolder.Name = "txtPartsFolder"
        txtPartsFolder.Size = New System.Drawing.Size(376, 21)
        txtPartsFolder.TabIndex = 6
        '
        'btnBrowseGenFolder
        '
        btnBrowseGenFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnBrowseGenFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnBrowseGenFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnBrowseGenFolder.Location = New System.Drawing.Point(392, 101)
        lrMain.SetLRSable(btnBrowseGenFolder, AlleVia.Common.LRSOption.Size)
        btnBrowseGenFolder.Name = "btnBrowseGenFolder"
        btnBrowseGenFolder.Size = New System.Drawing.Size(88, 22)
        btnBrowseGenFolder.TabIndex = 3
        btnBrowseGenFolder.Text = "Browse..."
        '
        'lblItemTypeTC
        '
        lblItemTypeTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblItemTypeTC.AutoSize = True
        lblItemTypeTC.Location = New System.Drawing.Point(8, 4)
        lrMain.SetLRSable(lblItemTypeTC, AlleVia.Common.LRSOption.Size)
        lblItemTypeTC.Name = "lblItemTypeTC"
        lblItemTypeTC.Size = New System.Drawing.Size(60, 13)
        lblItemTypeTC.TabIndex = 0
        lblItemTypeTC.Text = "Item Type:"
        '
        'grpLocation
        '
        grpLocation.Controls.Add(pnlTC)
        grpLocation.Controls.Add(lblContentType)
        grpLocation.Controls.Add(pnlContentTypes)
        grpLocation.Controls.Add(lblGenFolder)
        grpLocation.Controls.Add(lblWorkingFolder)
        grpLocation.Controls.Add(txtGenFolderFS)
        grpLocation.Controls.Add(txtGenFolderIC)
        grpLocation.Controls.Add(txtGenFolderIXT)
        grpLocation.Controls.Add(txtWorkFolderFS)
        grpLocation.Controls.Add(txtWorkFolderIC)
        grpLocation.Controls.Add(txtWorkFolderIXT)
        grpLocation.Controls.Add(btnBrowseGenFolder)
        grpLocation.Controls.Add(btnBrowseWorkFolder)
        grpLocation.Controls.Add(chkSetReleaseStatusFS)
        grpLocation.Location = New System.Drawing.Point(10, 172)
        lrMain.SetLRSable(grpLocation, AlleVia.Common.LRSOption.Size)
        grpLocation.Name = "grpLocation"
        grpLocation.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        grpLocation.Size = New System.Drawing.Size(488, 184)
        grpLocation.TabIndex = 9
        grpLocation.TabStop = False
        '
        'pnlTC
        '
        pnlTC.Controls.Add(lblItemTypeTC)
        pnlTC.Controls.Add(txtRevisionPatternTC)
        pnlTC.Controls.Add(txtItemIdPatternTC)
        pnlTC.Controls.Add(lblRevisionPatternTC)
        pnlTC.Controls.Add(lblItemIdPatternTC)
        pnlTC.Controls.Add(txtItemTypeTC)
        pnlTC.Dock = System.Windows.Forms.DockStyle.Fill
        pnlTC.Location = New System.Drawing.Point(3, 14)
        lrMain.SetLRSable(pnlTC, AlleVia.Common.LRSOption.Size)
        pnlTC.Name = "pnlTC"
        pnlTC.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        pnlTC.Size = New System.Drawing.Size(482, 167)
        pnlTC.TabIndex = 13
        pnlTC.Visible = False
        '
        'txtRevisionPatternTC
        '
        txtRevisionPatternTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtRevisionPatternTC.Location = New System.Drawing.Point(8, 128)
        lrMain.SetLRSable(txtRevisionPatternTC, AlleVia.Common.LRSOption.NoLRS)
        txtRevisionPatternTC.Name = "txtRevisionPatternTC"
        txtRevisionPatternTC.Size = New System.Drawing.Size(330, 21)
        txtRevisionPatternTC.TabIndex = 5
        '
        'txtItemIdPatternTC
        '
        txtItemIdPatternTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtItemIdPatternTC.Location = New System.Drawing.Point(8, 76)
        lrMain.SetLRSable(txtItemIdPatternTC, AlleVia.Common.LRSOption.NoLRS)
        txtItemIdPatternTC.Name = "txtItemIdPatternTC"
        txtItemIdPatternTC.Size = New System.Drawing.Size(330, 21)
        txtItemIdPatternTC.TabIndex = 3
        '
        'lblRevisionPatternTC
        '
        lblRevisionPatternTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblRevisionPatternTC.AutoSize = True
        lblRevisionPatternTC.Location = New System.Drawing.Point(8, 108)
        lrMain.SetLRSable(lblRevisionPatternTC, AlleVia.Common.LRSOption.Size)
        lblRevisionPatternTC.Name = "lblRevisionPatternTC"
        lblRevisionPatternTC.Size = New System.Drawing.Size(139, 13)
        lblRevisionPatternTC.TabIndex = 4
        lblRevisionPatternTC.Text = "Revision pattern (optional):"
        '
        'lblItemIdPatternTC
        '
        lblItemIdPatternTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblItemIdPatternTC.AutoSize = True
        lblItemIdPatternTC.Location = New System.Drawing.Point(8, 56)
        lrMain.SetLRSable(lblItemIdPatternTC, AlleVia.Common.LRSOption.Size)
        lblItemIdPatternTC.Name = "lblItemIdPatternTC"
        lblItemIdPatternTC.Size = New System.Drawing.Size(135, 13)
        lblItemIdPatternTC.TabIndex = 2
        lblItemIdPatternTC.Text = "Item ID pattern (optional):"
        '
        'txtItemTypeTC
        '
        txtItemTypeTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtItemTypeTC.Location = New System.Drawing.Point(8, 24)
        lrMain.SetLRSable(txtItemTypeTC, AlleVia.Common.LRSOption.NoLRS)
        txtItemTypeTC.Name = "txtItemTypeTC"
        txtItemTypeTC.Size = New System.Drawing.Size(328, 21)
        txtItemTypeTC.TabIndex = 1
        '
        'lblContentType
        '
        lblContentType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblContentType.Location = New System.Drawing.Point(10, 13)
        lrMain.SetLRSable(lblContentType, AlleVia.Common.LRSOption.Size)
        lblContentType.Name = "lblContentType"
        lblContentType.Size = New System.Drawing.Size(468, 17)
        lblContentType.TabIndex = 11
        lblContentType.Text = "Content Types:"
        '
        'pnlContentTypes
        '
        pnlContentTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        pnlContentTypes.ColumnCount = 3
        pnlContentTypes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        pnlContentTypes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        pnlContentTypes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        pnlContentTypes.Controls.Add(lblContentTypePart, 0, 0)
        pnlContentTypes.Controls.Add(lblContentTypeDoc, 2, 0)
        pnlContentTypes.Controls.Add(lblContentTypeRev, 1, 0)
        pnlContentTypes.Controls.Add(txtContentTypePartIXT, 0, 1)
        pnlContentTypes.Controls.Add(txtContentTypeRevIXT, 1, 1)
        pnlContentTypes.Controls.Add(txtContentTypeDocIXT, 2, 1)
        pnlContentTypes.Location = New System.Drawing.Point(4, 29)
        lrMain.SetLRSable(pnlContentTypes, AlleVia.Common.LRSOption.Size)
        pnlContentTypes.Name = "pnlContentTypes"
        pnlContentTypes.RowCount = 2
        pnlContentTypes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlContentTypes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        pnlContentTypes.Size = New System.Drawing.Size(480, 48)
        pnlContentTypes.TabIndex = 10
        '
        'lblContentTypePart
        '
        lblContentTypePart.AutoSize = True
        lblContentTypePart.Dock = System.Windows.Forms.DockStyle.Fill
        lblContentTypePart.Location = New System.Drawing.Point(9, 3)
        lrMain.SetLRSable(lblContentTypePart, AlleVia.Common.LRSOption.Size)
        lblContentTypePart.Margin = New System.Windows.Forms.Padding(9, 3, 3, 0)
        lblContentTypePart.Name = "lblContentTypePart"
        lblContentTypePart.Size = New System.Drawing.Size(147, 17)
        lblContentTypePart.TabIndex = 3
        lblContentTypePart.Text = "Part:"
        '
        'lblContentTypeDoc
        '
        lblContentTypeDoc.AutoSize = True
        lblContentTypeDoc.Dock = System.Windows.Forms.DockStyle.Fill
        lblContentTypeDoc.Location = New System.Drawing.Point(328, 3)
        lrMain.SetLRSable(lblContentTypeDoc, AlleVia.Common.LRSOption.Size)
        lblContentTypeDoc.Margin = New System.Windows.Forms.Padding(9, 3, 3, 0)
        lblContentTypeDoc.Name = "lblContentTypeDoc"
        lblContentTypeDoc.Size = New System.Drawing.Size(149, 17)
        lblContentTypeDoc.TabIndex = 5
        lblContentTypeDoc.Text = "Document:"
        '
        'lblContentTypeRev
        '
        lblContentTypeRev.AutoSize = True
        lblContentTypeRev.Dock = System.Windows.Forms.DockStyle.Fill
        lblContentTypeRev.Location = New System.Drawing.Point(168, 3)
        lrMain.SetLRSable(lblContentTypeRev, AlleVia.Common.LRSOption.Size)
        lblContentTypeRev.Margin = New System.Windows.Forms.Padding(9, 3, 3, 0)
        lblContentTypeRev.Name = "lblContentTypeRev"
        lblContentTypeRev.Size = New System.Drawing.Size(148, 17)
        lblContentTypeRev.TabIndex = 4
        lblContentTypeRev.Text = "Revision:"
        '
        'txtContentTypePartIXT
        '
        txtContentTypePartIXT.Dock = System.Windows.Forms.DockStyle.Fill
        txtContentTypePartIXT.Location = New System.Drawing.Point(5, 23)
        lrMain.SetLRSable(txtContentTypePartIXT, AlleVia.Common.LRSOption.NoLRS)
        txtContentTypePartIXT.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        txtContentTypePartIXT.Name = "txtContentTypePartIXT"
        txtContentTypePartIXT.Size = New System.Drawing.Size(149, 21)
        txtContentTypePartIXT.TabIndex = 0
        '
        'txtContentTypeRevIXT
        '
        txtContentTypeRevIXT.Dock = System.Windows.Forms.DockStyle.Fill
        txtContentTypeRevIXT.Location = New System.Drawing.Point(164, 23)
        lrMain.SetLRSable(txtContentTypeRevIXT, AlleVia.Common.LRSOption.NoLRS)
        txtContentTypeRevIXT.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        txtContentTypeRevIXT.Name = "txtContentTypeRevIXT"
        txtContentTypeRevIXT.Size = New System.Drawing.Size(150, 21)
        txtContentTypeRevIXT.TabIndex = 1
        '
        'txtContentTypeDocIXT
        '
        txtContentTypeDocIXT.Dock = System.Windows.Forms.DockStyle.Fill
        txtContentTypeDocIXT.Location = New System.Drawing.Point(324, 23)
        lrMain.SetLRSable(txtContentTypeDocIXT, AlleVia.Common.LRSOption.NoLRS)
        txtContentTypeDocIXT.Margin = New System.Windows.Forms.Padding(5, 3, 5, 3)
        txtContentTypeDocIXT.Name = "txtContentTypeDocIXT"
        txtContentTypeDocIXT.Size = New System.Drawing.Size(151, 21)
        txtContentTypeDocIXT.TabIndex = 2
        '
        'lblGenFolder
        '
        lblGenFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblGenFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblGenFolder.Location = New System.Drawing.Point(10, 81)
        lrMain.SetLRSable(lblGenFolder, AlleVia.Common.LRSOption.Size)
        lblGenFolder.Name = "lblGenFolder"
        lblGenFolder.Size = New System.Drawing.Size(468, 17)
        lblGenFolder.TabIndex = 1
        lblGenFolder.Text = "Generated parts location:"
        '
        'lblWorkingFolder
        '
        lblWorkingFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblWorkingFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblWorkingFolder.Location = New System.Drawing.Point(10, 129)
        lrMain.SetLRSable(lblWorkingFolder, AlleVia.Common.LRSOption.Size)
        lblWorkingFolder.Name = "lblWorkingFolder"
        lblWorkingFolder.Size = New System.Drawing.Size(468, 17)
        lblWorkingFolder.TabIndex = 3
        lblWorkingFolder.Text = "Working folder location:"
        '
        'txtGenFolderFS
        '
        txtGenFolderFS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtGenFolderFS.Location = New System.Drawing.Point(9, 41)
        lrMain.SetLRSable(txtGenFolderFS, AlleVia.Common.LRSOption.NoLRS)
        txtGenFolderFS.Name = "txtGenFolderFS"
        txtGenFolderFS.Size = New System.Drawing.Size(364, 21)
        txtGenFolderFS.TabIndex = 0
        '
        'txtGenFolderIC
        '
        txtGenFolderIC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtGenFolderIC.Location = New System.Drawing.Point(9, 41)
        lrMain.SetLRSable(txtGenFolderIC, AlleVia.Common.LRSOption.NoLRS)
        txtGenFolderIC.Name = "txtGenFolderIC"
        txtGenFolderIC.Size = New System.Drawing.Size(364, 21)
        txtGenFolderIC.TabIndex = 2
        '
        'txtGenFolderIXT
        '
        txtGenFolderIXT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtGenFolderIXT.Location = New System.Drawing.Point(9, 101)
        lrMain.SetLRSable(txtGenFolderIXT, AlleVia.Common.LRSOption.NoLRS)
        txtGenFolderIXT.Name = "txtGenFolderIXT"
        txtGenFolderIXT.Size = New System.Drawing.Size(364, 21)
        txtGenFolderIXT.TabIndex = 7
        '
        'txtWorkFolderFS
        '
        txtWorkFolderFS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtWorkFolderFS.Location = New System.Drawing.Point(9, 101)
        lrMain.SetLRSable(txtWorkFolderFS, AlleVia.Common.LRSOption.NoLRS)
        txtWorkFolderFS.Name = "txtWorkFolderFS"
        txtWorkFolderFS.Size = New System.Drawing.Size(364, 21)
        txtWorkFolderFS.TabIndex = 5
        '
        'txtWorkFolderIC
        '
        txtWorkFolderIC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtWorkFolderIC.Location = New System.Drawing.Point(9, 101)
        lrMain.SetLRSable(txtWorkFolderIC, AlleVia.Common.LRSOption.NoLRS)
        txtWorkFolderIC.Name = "txtWorkFolderIC"
        txtWorkFolderIC.Size = New System.Drawing.Size(364, 21)
        txtWorkFolderIC.TabIndex = 4
        '
        'txtWorkFolderIXT
        '
        txtWorkFolderIXT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        txtWorkFolderIXT.Location = New System.Drawing.Point(9, 149)
        lrMain.SetLRSable(txtWorkFolderIXT, AlleVia.Common.LRSOption.NoLRS)
        txtWorkFolderIXT.Name = "txtWorkFolderIXT"
        txtWorkFolderIXT.Size = New System.Drawing.Size(364, 21)
        txtWorkFolderIXT.TabIndex = 8
        '
        'btnBrowseWorkFolder
        '
        btnBrowseWorkFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnBrowseWorkFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnBrowseWorkFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnBrowseWorkFolder.Location = New System.Drawing.Point(392, 149)
        lrMain.SetLRSable(btnBrowseWorkFolder, AlleVia.Common.LRSOption.Size)
        btnBrowseWorkFolder.Name = "btnBrowseWorkFolder"
        btnBrowseWorkFolder.Size = New System.Drawing.Size(88, 22)
        btnBrowseWorkFolder.TabIndex = 6
        btnBrowseWorkFolder.Text = "Browse..."
        '
        'chkSetReleaseStatusFS
        '
        chkSetReleaseStatusFS.AutoSize = True
        chkSetReleaseStatusFS.Location = New System.Drawing.Point(13, 133)
        lrMain.SetLRSable(chkSetReleaseStatusFS, AlleVia.Common.LRSOption.Size)
        chkSetReleaseStatusFS.Name = "chkSetReleaseStatusFS"
        chkSetReleaseStatusFS.Size = New System.Drawing.Size(145, 17)
        chkSetReleaseStatusFS.TabIndex = 11
        chkSetReleaseStatusFS.Text = "Release generated parts"
        chkSetReleaseStatusFS.UseVisualStyleBackColor = True
        '
        'btnBrowsePartsFolder
        '
        btnBrowsePartsFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        btnBrowsePartsFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnBrowsePartsFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        btnBrowsePartsFolder.Location = New System.Drawing.Point(402, 112)
        lrMain.SetLRSable(btnBrowsePartsFolder, AlleVia.Common.LRSOption.Size)
        btnBrowsePartsFolder.Name = "btnBrowsePartsFolder"
        btnBrowsePartsFolder.Size = New System.Drawing.Size(88, 22)
        btnBrowsePartsFolder.TabIndex = 7
        btnBrowsePartsFolder.Text = "Browse..."
        '
        'pnlStep2
        '
        pnlStep2.Controls.Add(cmbPlatform)
        pnlStep2.Controls.Add(cmbProperty)
        pnlStep2.Controls.Add(lblPropertyForPartName)
        pnlStep2.Controls.Add(chkAddVersion)
        pnlStep2.Controls.Add(lblPlatform)
        pnlStep2.Controls.Add(grpLocation)
        pnlStep2.Controls.Add(lblStep2)
        pnlStep2.Controls.Add(btnBrowseDatabase)
        pnlStep2.Controls.Add(btnBrowsePartsFolder)
        pnlStep2.Controls.Add(lblPartsFolder)
        pnlStep2.Controls.Add(btnLoadDefaults)
        pnlStep2.Controls.Add(txtPartsFolder)
        pnlStep2.Controls.Add(txtDatabase)
        pnlStep2.Controls.Add(lblDatabase)
        pnlStep2.Location = New System.Drawing.Point(0, 203)
        lrMain.SetLRSable(pnlStep2, AlleVia.Common.LRSOption.Size)
        pnlStep2.Name = "pnlStep2"
        pnlStep2.Size = New System.Drawing.Size(506, 403)
        pnlStep2.TabIndex = 9
        '
        'cmbPlatform
        '
        cmbPlatform.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cmbPlatform.FormattingEnabled = True
        cmbPlatform.Location = New System.Drawing.Point(80, 148)
        lrMain.SetLRSable(cmbPlatform, AlleVia.Common.LRSOption.NoLRS)
        cmbPlatform.Name = "cmbPlatform"
        cmbPlatform.Size = New System.Drawing.Size(264, 21)
        cmbPlatform.TabIndex = 14
        '
        'cmbProperty
        '
        cmbProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cmbProperty.DropDownWidth = 112
        cmbProperty.FormattingEnabled = True
        cmbProperty.Location = New System.Drawing.Point(392, 364)
        lrMain.SetLRSable(cmbProperty, AlleVia.Common.LRSOption.NoLRS)
        cmbProperty.MaxDropDownItems = 15
        cmbProperty.Name = "cmbProperty"
        cmbProperty.Size = New System.Drawing.Size(100, 21)
        cmbProperty.TabIndex = 12
        '
        'lblPropertyForPartName
        '
        lblPropertyForPartName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblPropertyForPartName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        lblPropertyForPartName.Location = New System.Drawing.Point(245, 358)
        lrMain.SetLRSable(lblPropertyForPartName, AlleVia.Common.LRSOption.Size)
        lblPropertyForPartName.Name = "lblPropertyForPartName"
        lblPropertyForPartName.Size = New System.Drawing.Size(143, 36)
        lblPropertyForPartName.TabIndex = 11
        lblPropertyForPartName.Text = "Write PartName in property:"
        lblPropertyForPartName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAddVersion
        '
        chkAddVersion.Checked = True
        chkAddVersion.CheckState = System.Windows.Forms.CheckState.Checked
        chkAddVersion.Location = New System.Drawing.Point(16, 358)
        lrMain.SetLRSable(chkAddVersion, AlleVia.Common.LRSOption.Size)
        chkAddVersion.Name = "chkAddVersion"
        chkAddVersion.Size = New System.Drawing.Size(202, 36)
        chkAddVersion.TabIndex = 10
        chkAddVersion.Text = "Add version to generated file name"
        chkAddVersion.UseVisualStyleBackColor = True
        '
        'lblPlatform
        '
        lblPlatform.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblPlatform.AutoSize = True
        lblPlatform.FlatStyle = System.Windows.Forms.FlatStyle.System
        lblPlatform.Location = New System.Drawing.Point(12, 152)
        lrMain.SetLRSable(lblPlatform, AlleVia.Common.LRSOption.Size)
        lblPlatform.Name = "lblPlatform"
        lblPlatform.Size = New System.Drawing.Size(65, 13)
        lblPlatform.TabIndex = 13
        lblPlatform.Text = "Store parts:"
        '
        'lrMain
        '
        lrMain.ControlClass = "frmMain"
        lrMain.Namespace = "SMAP6.StdPartsSetup"
        lrMain.Parent = Me
        '
        'btnHelp
        '
        btnHelp.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        btnHelp.Location = New System.Drawing.Point(404, 616)
        lrMain.SetLRSable(btnHelp, AlleVia.Common.LRSOption.Size)
        btnHelp.Name = "btnHelp"
        btnHelp.Size = New System.Drawing.Size(84, 22)
        btnHelp.TabIndex = 2
        btnHelp.Text = "Help"
        '
        'frmMain
        '
        ClientSize = New System.Drawing.Size(515, 645)
        Controls.Add(btnHelp)
        Controls.Add(pnlStep2)
        Controls.Add(lblFollow)
        Controls.Add(lblWelcome)
        Controls.Add(pnlSep2)
        Controls.Add(pnlSep1)
        Controls.Add(btnCancel)
        Controls.Add(btnSave)
        Controls.Add(txtSMAPFolder)
        Controls.Add(lblSMAPFolder)
        Controls.Add(btnBrowseSMAPFolder)
        Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        lrMain.SetLRSable(Me, AlleVia.Common.LRSOption.Size)
        MaximizeBox = False
        Name = "frmMain"
        Text = "Standard Parts setup"
        grpLocation.ResumeLayout(False)
        grpLocation.PerformLayout()
        pnlTC.ResumeLayout(False)
        pnlTC.PerformLayout()
        pnlContentTypes.ResumeLayout(False)
        pnlContentTypes.PerformLayout()
        pnlStep2.ResumeLayout(False)
        pnlStep2.PerformLayout()
        CType(lrMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnBrowseSMAPFolder As System.Windows.Forms.Button
    Friend WithEvents txtSMAPFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblSMAPFolder As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlSep1 As System.Windows.Forms.Panel
    Friend WithEvents pnlSep2 As System.Windows.Forms.Panel
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents lblFollow As System.Windows.Forms.Label
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lblPartsFolder As System.Windows.Forms.Label
    Friend WithEvents btnLoadDefaults As System.Windows.Forms.Button
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents btnBrowseDatabase As System.Windows.Forms.Button
    Friend WithEvents txtPartsFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseGenFolder As System.Windows.Forms.Button
    Friend WithEvents grpLocation As System.Windows.Forms.GroupBox
    Friend WithEvents lblWorkingFolder As System.Windows.Forms.Label
    Friend WithEvents btnBrowseWorkFolder As System.Windows.Forms.Button
    Friend WithEvents txtWorkFolderIC As System.Windows.Forms.TextBox
    Friend WithEvents txtGenFolderIC As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowsePartsFolder As System.Windows.Forms.Button
    Friend WithEvents lblGenFolder As System.Windows.Forms.Label
    Friend WithEvents pnlStep2 As System.Windows.Forms.Panel
    Friend WithEvents chkAddVersion As System.Windows.Forms.CheckBox
    Friend WithEvents lblItemTypeTC As System.Windows.Forms.Label
    Friend WithEvents lblPropertyForPartName As System.Windows.Forms.Label
    Friend WithEvents cmbProperty As System.Windows.Forms.ComboBox
    Friend WithEvents txtItemTypeTC As System.Windows.Forms.TextBox
    Friend WithEvents txtWorkFolderFS As System.Windows.Forms.TextBox
    Friend WithEvents txtGenFolderFS As System.Windows.Forms.TextBox
    Friend WithEvents lrMain As AlleVia.Common.LangRes
    Friend WithEvents txtGenFolderIXT As System.Windows.Forms.TextBox
    Friend WithEvents txtWorkFolderIXT As System.Windows.Forms.TextBox
    Friend WithEvents pnlContentTypes As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtContentTypePartIXT As System.Windows.Forms.TextBox
    Friend WithEvents txtContentTypeRevIXT As System.Windows.Forms.TextBox
    Friend WithEvents txtContentTypeDocIXT As System.Windows.Forms.TextBox
    Friend WithEvents lblContentTypeDoc As System.Windows.Forms.Label
    Friend WithEvents lblContentTypeRev As System.Windows.Forms.Label
    Friend WithEvents lblContentTypePart As System.Windows.Forms.Label
    Friend WithEvents lblContentType As System.Windows.Forms.Label
    Friend WithEvents lblPlatform As System.Windows.Forms.Label
    Friend WithEvents cmbPlatform As System.Windows.Forms.ComboBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents pnlTC As System.Windows.Forms.Panel
    Friend WithEvents txtRevisionPatternTC As System.Windows.Forms.TextBox
    Friend WithEvents txtItemIdPatternTC As System.Windows.Forms.TextBox
    Friend WithEvents lblRevisionPatternTC As System.Windows.Forms.Label
    Friend WithEvents lblItemIdPatternTC As System.Windows.Forms.Label
    Friend WithEvents chkSetReleaseStatusFS As System.Windows.Forms.CheckBox
End Class
