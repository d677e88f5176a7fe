' A C1FlexGrid subclass that shows and edits the file-property table of an EditReport's dataset by
' binding the table directly as its data source. LoadData fixes the row order and calls SetGrid,
' which hides columns whose names contain an underscore, captions the rest and counts them. Resize
' then splits the width evenly over the counted columns. UpdateView styles each data row by its
' property class and recomputes widths. Edit handlers lock some name cells, offer a material list
' and fill a custom density row. AddCustom and DelCustom add or remove rows and report the
' selection through FilePropSelected.
Imports SMAP6.Base
Imports SMAP6.Base.Cad
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms

Public Class fxgEditFileProps
  Inherits C1.Win.C1FlexGrid.C1FlexGrid
  Implements I_EditControl
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Public Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    Try
      Core.AddGridStyles(Me)    '... this is necessary because of error at starting in designer view!!!
    Catch ex As Exception
    End Try
    ' Add any initialization after the InitializeComponent() call.

  End Sub
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  'Handle Events 
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  Public Event ActRowChange(ByVal rowOld As Integer, ByVal rowNew As Integer)  ' Raises when there the current Row changed
  Public Event FilePropSelected(ByVal nPropClass As PROP_CLASS)     ' Raises when selction with mouse ore up/down point was made

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  Private Sub fxgEditCharacteristics_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles Me.AfterRowColChange
    ' Row 0 is treated as the header, so selecting it, or moving to another column in the same
    ' row, raises neither event.
    If e.NewRange.r1 >= 1 AndAlso e.OldRange.r1 <> e.NewRange.r1 Then
      RaiseEvent ActRowChange(e.OldRange.r1, e.NewRange.r1)
      Try
        ' If the class cell cannot be read or converted, FilePropSelected is skipped, but
        ' ActRowChange has already been raised.
        RaiseEvent FilePropSelected(Me.Rows(e.NewRange.r1).Item("_nPropClass"))
      Catch ex As Exception
      End Try

    End If
  End Sub

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  'Declare Member Variables and Properties
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  Protected WithEvents er As EditReport
  ''' <summary>
  ''' Set by SetGrid and used by the resize handler as a divisor, which does nothing while it is
  ''' below 1.
  ''' </summary>
  Protected m_nVisCols As Integer

  ''' <summary>
  ''' The Report !!!!
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.BrowsableAttribute(False)> _
  Public Overridable Property Report() As EditReport Implements I_EditControl.Report
    Get
      Return Me.er
    End Get
    Set(ByVal value As EditReport)
      Me.er = value
    End Set
  End Property

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  'Methods and Functions
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 
  ''' <summary>
  ''' Writes the str_dt to the Grid
  ''' </summary>
  Public Overridable Sub LoadData() Implements I_EditControl.LoadData
    Me.DataSource = er.data.FileProps

    Dim dv As System.Data.DataView = er.data.FileProps.DefaultView
    ' Rows are numbered by class and then by name, and the view is then sorted on that number. For
    ' two rows of one class named "Beta" and "Alpha", the numbers are 0 for Alpha and 1 for Beta.
    ' Renaming Alpha to "Zeta" later does not move it.
    dv.Sort = "_nPropClass,strName"
    For i As Integer = 0 To dv.Count - 1
      dv(i).Row.Item("_nSort") = i
    Next
    dv.Sort = "_nSort"
    dv = Nothing

    SetGrid()
  End Sub
  Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
    Get
      Return False
    End Get
  End Property
  Protected Overridable Sub OnCharsChanged() Handles er.CharsChanged
  End Sub

  ''' <summary>
  ''' Checks if the User Input is valid
  ''' </summary>
  Public Overridable Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate
    Return True
  End Function

  ''' <summary>
  ''' Read Data from Grid, Cascade to Reports Dataset
  ''' </summary>
  Public Sub SaveData() Implements I_EditControl.SaveData
  End Sub
  ''' <summary>
  ''' Grid Layouts and so on with resources
  ''' </summary>
  Protected Overridable Sub SetGrid()
    m_nVisCols = 0
    For Each col As Column In Me.Cols
      ' Internal columns such as _nPropClass, _nSort and _idProp are hidden by their underscore.
      CType(col, RowCol).Visible = col.Name.IndexOf("_"c) < 0
      If CType(col, RowCol).Visible Then
        ' A missing translation shows as "#" plus the column name.
        col.Caption = Singleton(Of LRS).Instance(col.Name, "#" & col.Name)
        m_nVisCols += 1
      End If
    Next
    UpdateView()
  End Sub
  ''' <summary>
  ''' Set the visability and format of the Grid
  ''' </summary>
  Public Overridable Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
    ' Editing is allowed for every mode at or after ALW in the enum's order.
    Me.AllowEditing = em >= EDIT_MODE.ALW
  End Sub
  ''' <summary>
  ''' Recalculates Grid and Data
  ''' </summary>
  Public Overridable Sub UpdateView() Implements I_EditControl.UpdateView
    If Me.DataSource IsNot Nothing Then
      For Each r As Row In Me.Rows
        If r.Index >= Me.Rows.Fixed Then
          Try
            ' The style name is the class's enum name in upper case, so a CUSTOM row gets the
            ' style "CUSTOM". If that style is missing or the value can't be converted, the row
            ' keeps its old style, or gets Normal if it had none.
            r.Style = Me.Styles(CType(r.Item("_nPropClass"), PROP_CLASS).ToString.ToUpper)
          Catch ex As Exception
            If r.Style Is Nothing Then
              r.Style = Me.Styles.Normal
            End If
          End Try
        End If
      Next
    End If
    ' Called directly with no sender so that a style or column change also recomputes widths.
    fxgEdit_Resize(Nothing, Nothing)
  End Sub

  Protected Sub fxgEdit_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    If m_nVisCols < 1 Then
      Exit Sub
    End If
    For Each col As Column In Me.Cols
      ' For example, a width of 1000 with 4 visible columns gives 950 / 4 = 237.5, which becomes
      ' 238 after conversion to an integer. Hidden columns get a width too but are hidden again on
      ' the next line.
      col.Width = (MyBase.Width * 0.95) / m_nVisCols
      col.Visible = col.Name.IndexOf("_"c) < 0
    Next
  End Sub


  Protected Overridable Sub fxgEditFileProps_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles Me.BeforeEdit
    Try
      If Me.Cols(e.Col).Name = "strName" Then
        Dim propClass As PROP_CLASS = CType(Me.Rows(e.Row).Item("_nPropClass"), PROP_CLASS)
        ' Only the names of custom rows can be edited; CAD and standard names are locked.
        If propClass = PROP_CLASS.CAD OrElse propClass = PROP_CLASS.STANDARD Then
          e.Cancel = True
        End If
      End If
      If Me.Cols(e.Col).Name = "strValue" Then
        ' The material row is found by its localized display name, not by an id.
        If CStr(Me.Rows(e.Row).Item("strName")) = Singleton(Of LRS).Instance("strMaterial", "Material") Then
          ' The combo list belongs to the whole column, so it is set for the material row here and
          ' cleared for every other row below.
          CType(Me.Cols(e.Col), RowCol).ComboList = "|" & String.Join("|", CadServer.CADMan.GetMaterialList(True))
        Else
          CType(Me.Cols(e.Col), RowCol).ComboList = ""
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub
  Private Sub fxgEditFileProps_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles Me.AfterEdit
    Try
      Select Case Me.Cols(e.Col).Name
        Case "strName"
          ' A custom name rejected by the check is blanked rather than kept.
          If Not Document.PropMan.CheckCustomName(CStr(Me.Rows(e.Row).Item("strName")), SharedLogBase.lm) Then Me.Rows(e.Row).Item("strName") = ""
        Case "strValue"
          If CStr(Me.Rows(e.Row).Item("strName")) = Singleton(Of LRS).Instance("strMaterial", "Material") Then
            Try
              Dim strMaterial As String = CStr(Me.Rows(e.Row).Item(e.Col))
              ' Only a custom-class row with the localized density name is updated.
              Dim ds As EditDataSet.FilePropsRow() = er.data.FileProps.Select("strName='" & Singleton(Of LRS).Instance("strMaterialDensity", "Density") & "' AND _nPropClass=" & PROP_CLASS.CUSTOM)
              If ds.Length > 0 Then
                ' The unit flag follows the row's current text, so a value ending in "kg/m^3" is
                ' requested in that unit. A Nothing result leaves the value as it is.
                Dim Dval As String = CadServer.CADMan.GetMaterialValue(strMaterial, IM_HEADERS.DENS, ds(0).strValue.EndsWith("kg/m^3"))
                If Dval IsNot Nothing Then ds(0).strValue = Dval
              End If
            Catch ex As Exception
            End Try
          End If
      End Select
    Catch ex As Exception
      SharedLogBase.Log(ex)
    End Try
    ' Runs after every edit, including failed ones, so the row styles follow any class or value
    ' change.
    UpdateView()
  End Sub

  ''' <summary>
  ''' Fires the Clicked Event from a Cell
  ''' </summary>
  Private Sub OnFilePropSelChanged()
    Try
      RaiseEvent FilePropSelected(Me.Rows(Me.Row).Item("_nPropClass"))

    Catch ex As Exception
      ' -1 signals that there was no readable current row.
      RaiseEvent FilePropSelected(-1)
    End Try
  End Sub


#Region "Custom props"
  ''' <summary>
  ''' -1 means no custom row has been added yet in this grid.
  ''' </summary>
  Private nMaxSort As Integer = -1
  Public Sub AddCustom()
    Try
      Dim fpr As EditDataSet.FilePropsRow = er.data.FileProps.NewFilePropsRow
      fpr._nPropClass = PROP_CLASS.CUSTOM
      ' The first custom row sorts at the current row count and later rows count up from there,
      ' so new rows sort last. Each gets a negative id below every id in the table.
      If Me.nMaxSort < 0 Then
        nMaxSort = er.data.FileProps.Rows.Count
      Else
        nMaxSort += 1
      End If
      fpr._idProp = er.NewFilePropID()
      fpr._nSort = nMaxSort
      fpr.strName = ""
      fpr.strValue = ""
      er.data.FileProps.AddFilePropsRow(fpr)
      UpdateView()
      OnFilePropSelChanged()
    Catch ex As Exception
      SharedLogBase.Log(ex)
    End Try
  End Sub
  Public Sub DelCustom()
    Try
      ' The current row is looked up by its _idProp. A missing selection or unknown id ends in the
      ' logged exception.
      er.data.FileProps.FindBy_idProp(CInt(Rows(Row).Item("_idProp"))).Delete()
      UpdateView()
      OnFilePropSelChanged()
    Catch ex As Exception
      SharedLogBase.Log(ex)
    End Try
  End Sub
#End Region
End Class
