<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrFrameDesign
    Inherits System.Windows.Forms.UserControl

    'Control esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lrEditBC As AlleVia.Common.LangRes
    Friend WithEvents imlBC As System.Windows.Forms.ImageList
    Friend WithEvents lblPartType As System.Windows.Forms.Label
    Friend WithEvents btnShowHelp As SMAP6.Base.Controls.ToolTip.Button
    Friend WithEvents cmbPartType As System.Windows.Forms.ComboBox

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla tramite l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrFrameDesign))
        Me.chkEnabled = New System.Windows.Forms.CheckBox
        Me.lrEditBC = New AlleVia.Common.LangRes(Me.components)
        Me.imlBC = New System.Windows.Forms.ImageList(Me.components)
        Me.lblPartType = New System.Windows.Forms.Label
        Me.cmbPartType = New System.Windows.Forms.ComboBox
        Me.btnShowHelp = New SMAP6.Base.Controls.ToolTip.Button
        CType(Me.lrEditBC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkEnabled
        '
        Me.chkEnabled.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chkEnabled.Location = New System.Drawing.Point(8, 8)
        Me.lrEditBC.SetLRSable(Me.chkEnabled, AlleVia.Common.LRSOption.OS_Language_Specific)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(388, 20)
        Me.chkEnabled.TabIndex = 16
        Me.chkEnabled.Text = "Frame Design enabled"
        '
        'lrEditBC
        '
        Me.lrEditBC.CallInEndInit = False
        Me.lrEditBC.ControlClass = "ctrFrameDesign"
        Me.lrEditBC.Namespace = "SMAP6.PartEditor"
        Me.lrEditBC.Parent = Me
        '
        'imlBC
        '
        Me.imlBC.ImageStream = CType(resources.GetObject("imlBC.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lrEditBC.SetLRSable(Me.imlBC, AlleVia.Common.LRSOption.OS_Language_Independent)
        Me.imlBC.TransparentColor = System.Drawing.Color.Transparent
        Me.imlBC.Images.SetKeyName(0, "Info.ico")
        '
        'lblPartType
        '
        Me.lblPartType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPartType.Location = New System.Drawing.Point(8, 32)
        Me.lrEditBC.SetLRSable(Me.lblPartType, AlleVia.Common.LRSOption.OS_Language_Specific)
        Me.lblPartType.Name = "lblPartType"
        Me.lblPartType.Size = New System.Drawing.Size(132, 16)
        Me.lblPartType.TabIndex = 20
        Me.lblPartType.Text = "Part Type:"
        '
        'cmbPartType
        '
        Me.cmbPartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPartType.Enabled = False
        Me.cmbPartType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbPartType.ItemHeight = 13
        Me.cmbPartType.Location = New System.Drawing.Point(144, 28)
        Me.lrEditBC.SetLRSable(Me.cmbPartType, AlleVia.Common.LRSOption.OS_Language_Dependent)
        Me.cmbPartType.Name = "cmbPartType"
        Me.cmbPartType.Size = New System.Drawing.Size(164, 21)
        Me.cmbPartType.TabIndex = 19
        '
        'btnShowHelp
        '
        Me.btnShowHelp.Image = My.Resources.Resources.Info_16
        Me.btnShowHelp.Location = New System.Drawing.Point(419, 2)
        Me.lrEditBC.SetLRSable(Me.btnShowHelp, AlleVia.Common.LRSOption.OS_Language_Independent)
        Me.btnShowHelp.Name = "btnShowHelp"
        Me.btnShowHelp.Size = New System.Drawing.Size(24, 24)
        Me.btnShowHelp.TabIndex = 21
        Me.btnShowHelp.ToolTipText = Nothing
        Me.btnShowHelp.UseVisualStyleBackColor = True
        '
        'ctrFrameDesign
        '
        Me.Controls.Add(Me.btnShowHelp)
        Me.Controls.Add(Me.lblPartType)
        Me.Controls.Add(Me.cmbPartType)
        Me.Controls.Add(Me.chkEnabled)
        Me.lrEditBC.SetLRSable(Me, AlleVia.Common.LRSOption.OS_Language_Specific)
        Me.Name = "ctrFrameDesign"
        Me.Size = New System.Drawing.Size(448, 328)
        CType(Me.lrEditBC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
