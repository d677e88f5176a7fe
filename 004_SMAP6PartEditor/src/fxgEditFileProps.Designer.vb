Partial Class fxgEditFileProps
  Inherits C1.Win.C1FlexGrid.C1FlexGrid

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Private Sub InitializeComponent()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'fxgFileProps
    '
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
    Me.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:124;}" & Global.Microsoft.VisualBasic.ChrW(9)
    Me.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ExtendLastCol = True
    Me.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "fxgFileProps"
    Me.Rows.Count = 1
    Me.Size = New System.Drawing.Size(452, 253)
    Me.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Sear" & _
    "ch{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Frozen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackC" & _
    "olor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:Whit" & _
    "e;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtot" & _
    "al1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subto" & _
    "tal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Su" & _
    "btotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "")
    Me.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.AllowAddNew = False
    Me.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

End Class
