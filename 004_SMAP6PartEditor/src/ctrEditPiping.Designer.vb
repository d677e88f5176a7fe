<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrEditPiping
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents chkPiping As System.Windows.Forms.CheckBox
    Friend WithEvents nudCSCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCSCount As System.Windows.Forms.Label
    Friend WithEvents lblCoordSystem As System.Windows.Forms.Label
    Friend WithEvents cmbCS As System.Windows.Forms.ComboBox
    Friend WithEvents lrEditPiping As AlleVia.Common.LangRes
    Friend WithEvents btnShowHelp As SMAP6.Base.Controls.ToolTip.Button
    Friend WithEvents lblPartType As System.Windows.Forms.Label
    Friend WithEvents cmbPartType As System.Windows.Forms.ComboBox
    Friend WithEvents tlpPartType As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbPT2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPT1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDot1 As System.Windows.Forms.Label
    Friend WithEvents cmbPT3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDot2 As System.Windows.Forms.Label
    Friend WithEvents fxgPiping As fxgEditPiping

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrEditPiping))
        Me.chkPiping = New System.Windows.Forms.CheckBox()
        Me.nudCSCount = New System.Windows.Forms.NumericUpDown()
        Me.lblCSCount = New System.Windows.Forms.Label()
        Me.lblCoordSystem = New System.Windows.Forms.Label()
        Me.cmbCS = New System.Windows.Forms.ComboBox()
        Me.lrEditPiping = New AlleVia.Common.LangRes(Me.components)
        Me.btnShowHelp = New SMAP6.Base.Controls.ToolTip.Button()
        Me.fxgPiping = New SMAP6.PartEditor.fxgEditPiping()
        Me.lblPartType = New System.Windows.Forms.Label()
        Me.cmbPartType = New System.Windows.Forms.ComboBox()
        Me.tlpPartType = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbPT2 = New System.Windows.Forms.ComboBox()
        Me.cmbPT1 = New System.Windows.Forms.ComboBox()
        Me.lblDot1 = New System.Windows.Forms.Label()
        Me.cmbPT3 = New System.Windows.Forms.ComboBox()
        Me.lblDot2 = New System.Windows.Forms.Label()
        CType(Me.nudCSCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lrEditPiping, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fxgPiping, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpPartType.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkPiping
        '
        Me.chkPiping.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPiping.Location = New System.Drawing.Point(8, 7)
        Me.lrEditPiping.SetLRSable(Me.chkPiping, AlleVia.Common.LRSOption.LRSable)
        Me.chkPiping.Name = "chkPiping"
        Me.chkPiping.Size = New System.Drawing.Size(376, 21)
        Me.chkPiping.TabIndex = 17
        Me.chkPiping.Text = "Piping enabled"
        '
        'nudCSCount
        '
        Me.nudCSCount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudCSCount.Location = New System.Drawing.Point(389, 29)
        Me.lrEditPiping.SetLRSable(Me.nudCSCount, AlleVia.Common.LRSOption.LRSable)
        Me.nudCSCount.Name = "nudCSCount"
        Me.nudCSCount.ReadOnly = True
        Me.nudCSCount.Size = New System.Drawing.Size(52, 20)
        Me.nudCSCount.TabIndex = 16
        Me.nudCSCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCSCount
        '
        Me.lblCSCount.Location = New System.Drawing.Point(304, 32)
        Me.lrEditPiping.SetLRSable(Me.lblCSCount, AlleVia.Common.LRSOption.LRSable)
        Me.lblCSCount.Name = "lblCSCount"
        Me.lblCSCount.Size = New System.Drawing.Size(80, 16)
        Me.lblCSCount.TabIndex = 15
        Me.lblCSCount.Text = "CS pairs:"
        '
        'lblCoordSystem
        '
        Me.lblCoordSystem.Location = New System.Drawing.Point(8, 32)
        Me.lrEditPiping.SetLRSable(Me.lblCoordSystem, AlleVia.Common.LRSOption.LRSable)
        Me.lblCoordSystem.Name = "lblCoordSystem"
        Me.lblCoordSystem.Size = New System.Drawing.Size(132, 16)
        Me.lblCoordSystem.TabIndex = 14
        Me.lblCoordSystem.Text = "Coordinate system:"
        '
        'cmbCS
        '
        Me.cmbCS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCS.Enabled = False
        Me.cmbCS.Location = New System.Drawing.Point(144, 28)
        Me.lrEditPiping.SetLRSable(Me.cmbCS, AlleVia.Common.LRSOption.Enableable)
        Me.cmbCS.Name = "cmbCS"
        Me.cmbCS.Size = New System.Drawing.Size(152, 21)
        Me.cmbCS.TabIndex = 13
        '
        'lrEditPiping
        '
        Me.lrEditPiping.CallInEndInit = False
        Me.lrEditPiping.ControlClass = "ctrEditPiping"
        Me.lrEditPiping.Namespace = "SMAP6.PartEditor"
        Me.lrEditPiping.Parent = Me
        '
        'btnShowHelp
        '
        Me.btnShowHelp.Image = My.Resources.Resources.Info_16
        Me.btnShowHelp.Location = New System.Drawing.Point(419, 2)
        Me.lrEditPiping.SetLRSable(Me.btnShowHelp, AlleVia.Common.LRSOption.NotLRSable)
        Me.btnShowHelp.Name = "btnShowHelp"
        Me.btnShowHelp.Size = New System.Drawing.Size(24, 24)
        Me.btnShowHelp.TabIndex = 19
        Me.btnShowHelp.ToolTipText = Nothing
        Me.btnShowHelp.UseVisualStyleBackColor = True
        '
        'fxgPiping
        '
        Me.fxgPiping.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fxgPiping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fxgPiping.BackColor = System.Drawing.Color.AliceBlue
        Me.fxgPiping.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fxgPiping.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:124;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fxgPiping.ExtendLastCol = True
        Me.fxgPiping.Location = New System.Drawing.Point(0, 85)
        Me.lrEditPiping.SetLRSable(Me.fxgPiping, AlleVia.Common.LRSOption.LRSable)
        Me.fxgPiping.Name = "fxgPiping"
        Me.fxgPiping.Rows.Count = 1
        Me.fxgPiping.Rows.DefaultSize = 17
        Me.fxgPiping.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fxgPiping.Size = New System.Drawing.Size(448, 183)
        Me.fxgPiping.StyleInfo = resources.GetString("fxgPiping.StyleInfo")
        Me.fxgPiping.TabIndex = 18
        '
        'lblPartType
        '
        Me.lblPartType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPartType.Location = New System.Drawing.Point(8, 60)
        Me.lrEditPiping.SetLRSable(Me.lblPartType, AlleVia.Common.LRSOption.LRSable)
        Me.lblPartType.Name = "lblPartType"
        Me.lblPartType.Size = New System.Drawing.Size(132, 16)
        Me.lblPartType.TabIndex = 22
        Me.lblPartType.Text = "Part Type:"
        '
        'cmbPartType
        '
        Me.cmbPartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPartType.Enabled = False
        Me.cmbPartType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbPartType.ItemHeight = 13
        Me.cmbPartType.Location = New System.Drawing.Point(144, 56)
        Me.lrEditPiping.SetLRSable(Me.cmbPartType, AlleVia.Common.LRSOption.Enableable)
        Me.cmbPartType.Name = "cmbPartType"
        Me.cmbPartType.Size = New System.Drawing.Size(152, 21)
        Me.cmbPartType.TabIndex = 21
        '
        'tlpPartType
        '
        Me.tlpPartType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpPartType.ColumnCount = 5
        Me.tlpPartType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpPartType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.tlpPartType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlpPartType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.tlpPartType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlpPartType.Controls.Add(Me.cmbPT2, 2, 0)
        Me.tlpPartType.Controls.Add(Me.cmbPT1, 0, 0)
        Me.tlpPartType.Controls.Add(Me.lblDot1, 1, 0)
        Me.tlpPartType.Controls.Add(Me.cmbPT3, 4, 0)
        Me.tlpPartType.Controls.Add(Me.lblDot2, 3, 0)
        Me.tlpPartType.Enabled = False
        Me.tlpPartType.Location = New System.Drawing.Point(11, 84)
        Me.lrEditPiping.SetLRSable(Me.tlpPartType, AlleVia.Common.LRSOption.LRSable)
        Me.tlpPartType.Name = "tlpPartType"
        Me.tlpPartType.RowCount = 1
        Me.tlpPartType.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPartType.Size = New System.Drawing.Size(430, 27)
        Me.tlpPartType.TabIndex = 23
        Me.tlpPartType.Visible = False
        '
        'cmbPT2
        '
        Me.cmbPT2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPT2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPT2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbPT2.ItemHeight = 13
        Me.cmbPT2.Location = New System.Drawing.Point(151, 3)
        Me.lrEditPiping.SetLRSable(Me.cmbPT2, AlleVia.Common.LRSOption.Enableable)
        Me.cmbPT2.Name = "cmbPT2"
        Me.cmbPT2.Size = New System.Drawing.Size(127, 21)
        Me.cmbPT2.TabIndex = 24
        '
        'cmbPT1
        '
        Me.cmbPT1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPT1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPT1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbPT1.ItemHeight = 13
        Me.cmbPT1.Location = New System.Drawing.Point(3, 3)
        Me.lrEditPiping.SetLRSable(Me.cmbPT1, AlleVia.Common.LRSOption.Enableable)
        Me.cmbPT1.Name = "cmbPT1"
        Me.cmbPT1.Size = New System.Drawing.Size(127, 21)
        Me.cmbPT1.TabIndex = 15
        '
        'lblDot1
        '
        Me.lblDot1.AutoSize = True
        Me.lblDot1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDot1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDot1.Location = New System.Drawing.Point(136, 0)
        Me.lrEditPiping.SetLRSable(Me.lblDot1, AlleVia.Common.LRSOption.LRSable)
        Me.lblDot1.Name = "lblDot1"
        Me.lblDot1.Size = New System.Drawing.Size(9, 27)
        Me.lblDot1.TabIndex = 22
        Me.lblDot1.Text = "."
        Me.lblDot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbPT3
        '
        Me.cmbPT3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPT3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPT3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbPT3.ItemHeight = 13
        Me.cmbPT3.Location = New System.Drawing.Point(299, 3)
        Me.lrEditPiping.SetLRSable(Me.cmbPT3, AlleVia.Common.LRSOption.Enableable)
        Me.cmbPT3.Name = "cmbPT3"
        Me.cmbPT3.Size = New System.Drawing.Size(128, 21)
        Me.cmbPT3.TabIndex = 25
        '
        'lblDot2
        '
        Me.lblDot2.AutoSize = True
        Me.lblDot2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDot2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDot2.Location = New System.Drawing.Point(284, 0)
        Me.lrEditPiping.SetLRSable(Me.lblDot2, AlleVia.Common.LRSOption.LRSable)
        Me.lblDot2.Name = "lblDot2"
        Me.lblDot2.Size = New System.Drawing.Size(9, 27)
        Me.lblDot2.TabIndex = 23
        Me.lblDot2.Text = "."
        Me.lblDot2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctrEditPiping
        '
        Me.Controls.Add(Me.tlpPartType)
        Me.Controls.Add(Me.lblPartType)
        Me.Controls.Add(Me.cmbPartType)
        Me.Controls.Add(Me.btnShowHelp)
        Me.Controls.Add(Me.fxgPiping)
        Me.Controls.Add(Me.chkPiping)
        Me.Controls.Add(Me.nudCSCount)
        Me.Controls.Add(Me.lblCSCount)
        Me.Controls.Add(Me.lblCoordSystem)
        Me.Controls.Add(Me.cmbCS)
        Me.lrEditPiping.SetLRSable(Me, AlleVia.Common.LRSOption.LRSable)
        Me.Name = "ctrEditPiping"
        Me.Size = New System.Drawing.Size(448, 268)
        CType(Me.nudCSCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lrEditPiping, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fxgPiping, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpPartType.ResumeLayout(False)
        Me.tlpPartType.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
