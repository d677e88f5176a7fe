' A user control that edits the piping data of the EditReport it is given: it switches piping on
' or off, manages connection-point pairs, and builds the part type code, with three optional valve
' subcodes. The constructor fills the combo boxes from dictionaries whose keys are display texts
' and whose values are codes. LoadData copies er.pip into the controls while bCodeChange is set,
' so the event handlers ignore those changes. The handlers then edit er.pip and call LoadData and
' UpdateView again. Report must be assigned before LoadData or UpdateView run their data part; the
' handlers return early while er is Nothing.
Imports System.Collections.Specialized
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.Common.Streams.Datasets
Imports SMAP6.Base

Public Class ctrEditPiping
  Implements I_EditControl
  ''' <summary>
  ''' Maps each combo box item (the display text) to its part type code; UpdatePTs and
  ''' cmbPartType_SelectedIndexChanged look codes up by the selected item.
  ''' </summary>
  Private htPartTypes As OrderedDictionary
  ''' <summary>
  ''' Subcode lists for top codes T, U and V, feeding cmbPT1, cmbPT2 and cmbPT3 in that order.
  ''' </summary>
  Private htPT1, htPT2, htPT3 As OrderedDictionary
  ''' <summary>
  ''' Edit mode from SetMode; controls become editable only at EM_MODIFY or higher.
  ''' </summary>
  Private em As EDIT_MODE
  Public Event WantFocus()

  Protected WithEvents er As EditReport

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    Singleton(Of LRS).Instance.Load(lrEditPiping)
    lblPartType.Text = Singleton(Of LRS).Instance("strPartType", "#<strPartType>") & ":"
    btnShowHelp.ToolTipText = Singleton(Of LRS).Instance("bpaShowInfo", "#<bpaShowInfo>")
    Try
      ' If the lookup fails, an empty dictionary is used, so the constructor still completes with
      ' an empty combo box.
      htPartTypes = StdCodeHelper.GetPartTypesByCatalog(CATALOG_ID.PLANT, True, Singleton(Of LRS).Instance.Language)
    Catch ex As Exception
      Base.SharedLogBase.Log(ex)
      htPartTypes = New OrderedDictionary()
    End Try
    Dim de As DictionaryEntry
    For Each de In htPartTypes
      cmbPartType.Items.Add(de.Key)
    Next de


    htPT1 = StdCodeHelper.GetPartTypesByTopCode("T", False, Singleton(Of LRS).Instance.Language)
    ' The first entry of each subcode list is removed, so it never appears in the combo box.
    htPT1.RemoveAt(0)
    cmbPT1.Items.Clear()
    For Each de In htPT1
      cmbPT1.Items.Add(de.Key)
    Next de

    htPT2 = StdCodeHelper.GetPartTypesByTopCode("U", False, Singleton(Of LRS).Instance.Language)
    htPT2.RemoveAt(0)
    cmbPT2.Items.Clear()
    For Each de In htPT2
      cmbPT2.Items.Add(de.Key)
    Next de


    htPT3 = StdCodeHelper.GetPartTypesByTopCode("V", False, Singleton(Of LRS).Instance.Language)
    htPT3.RemoveAt(0)
    cmbPT3.Items.Clear()
    For Each de In htPT3
      cmbPT3.Items.Add(de.Key)
    Next de
  End Sub

#Region "IEditControl Properties"
  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  <System.ComponentModel.Browsable(False)> _
  Public Overridable Property Report() As EditReport Implements I_EditControl.Report
    Set(ByVal nv As EditReport)
      ' The grid gets the same report, so both edit one object.
      Me.er = nv
      fxgPiping.Report = nv
    End Set
    Get
      Return Me.er
    End Get
  End Property

  Private Sub LoadData() Implements I_EditControl.LoadData
    ' Suppresses the handlers while the controls are set from data.
    bCodeChange = True
    cmbCS.Items.Clear()
    If er.pip Is Nothing Then
      If er.ptype = PART_TYPE.PIPING Then
        ' For a PIPING part without piping, the guard is dropped first so that checking the box,
        ' if it was unchecked, runs chkPiping_CheckedChanged, which creates the piping and calls
        ' LoadData again.
        bCodeChange = False
        chkPiping.Checked = True
      Else
        chkPiping.Checked = False
        nudCSCount.Minimum = 0
        nudCSCount.Value = 0
        cmbCS.SelectedIndex = -1
        cmbPartType.SelectedIndex = -1
      End If
    Else
      chkPiping.Checked = True
      With er.pip
        ' Connection points come in input/output pairs, so the counter shows the row count divided
        ' by two; for example, 4 rows give 2 pairs.
        nudCSCount.Value = .pps.CS.Rows.Count \ 2
        nudCSCount.Minimum = 1
        Dim i As Integer
        For i = 0 To .pps.CS.Rows.Count - 1
          Try
            ' Rows are looked up by iCS from 0 upward, so combo index equals iCS; a lookup that
            ' fails shows "???".
            cmbCS.Items.Add(.pps.CS.FindByiCS(i).strName)
          Catch ex As Exception
            cmbCS.Items.Add("???")
          End Try
        Next i
        If cmbCS.Items.Count > 0 Then
          cmbCS.SelectedIndex = 0
          ' Marks stream 0 as loaded, so leaving it saves it first.
          nCSPrevSel = 0
        End If
      End With
    End If
    fxgPiping.LoadData()
    bCodeChange = False
  End Sub

  Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
    Get
      Return False
    End Get
  End Property


  Public Overridable Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
    Me.em = em
    ' The checkbox is editable only in modify mode or higher, and never for PIPING parts, where
    ' LoadData turns piping on by itself.
    chkPiping.Enabled = (em >= EDIT_MODE.EM_MODIFY) And (pt <> PART_TYPE.PIPING)
    UpdateView()
    fxgPiping.SetMode(em, pt)
  End Sub

  Public Sub UpdateView() Implements I_EditControl.UpdateView
    cmbCS.Enabled = chkPiping.Checked
    nudCSCount.Enabled = chkPiping.Checked And em >= EDIT_MODE.EM_MODIFY
    btnShowHelp.Enabled = chkPiping.Checked
    cmbPartType.Enabled = chkPiping.Checked And em >= EDIT_MODE.EM_MODIFY
    tlpPartType.Enabled = chkPiping.Checked And em >= EDIT_MODE.EM_MODIFY
    If Not cmbPartType.Enabled Then ValvesVisible = False
    fxgPiping.UpdateView()

    If er Is Nothing OrElse er.pip Is Nothing Then Return
    Dim s As String = ""
    ' Top node "7" codes carry valve subcodes: for a code s0.s1.s2.s3.s4, "s0.s1" selects the base
    ' type and s2, s3, s4 select the entries under T, U and V.
    If StdCodeHelper.GetTopNode(er.PartType) = "7" Then
      Dim sa() As String = er.PartType.Split(New Char() {"."c})
      If sa.Length >= 2 Then s = StdCodeHelper.GetNodeText(sa(0) & "." & sa(1), True)
      If sa.Length = 5 Then
        cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("T." & sa(2), False)
        cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("U." & sa(3), False)
        cmbPT3.SelectedItem = StdCodeHelper.GetNodeText("V." & sa(4), False)
      End If
      ValvesVisible = True
    Else
      s = StdCodeHelper.GetNodeText(er.PartType, True)
    End If

    ' If the base text is not in the list, the selection is cleared instead of left stale.
    If s IsNot Nothing AndAlso cmbPartType.Items.Contains(s) Then
      cmbPartType.SelectedItem = s
    Else
      cmbPartType.SelectedIndex = -1
    End If
  End Sub

#End Region

  Public Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate
    Dim bResult As Boolean = True
    Return bResult
  End Function

  Public Sub SaveData() Implements I_EditControl.SaveData

  End Sub

#Region "CONTROL EVENTS"
  ''' <summary>
  ''' True while code is changing controls; each handler checks it so that those changes are not
  ''' written back into the report.
  ''' </summary>
  Protected bCodeChange As Boolean = False
  Private Sub chkPiping_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPiping.CheckedChanged
    If bCodeChange Or er Is Nothing Then Return
    If chkPiping.Checked Then
      If er.pip Is Nothing Then
        Try
          ' On failure the check is undone; this raises the event again in the unchecked branch,
          ' where er.pip is Nothing and nothing is removed.
          er.CreatePiping(er.pipCSCount, er.defLengthUnit)
        Catch ex As Exception
          Base.SharedLogBase.Log(ex)
          er.pip = Nothing
          chkPiping.Checked = False
          Return
        End Try
        LoadData()
        cmbCS.SelectedIndex = 0
      End If
    Else
      If er.pip IsNot Nothing Then
        If MsgBox(Singleton(Of LRS).Instance("peConfirmRemovePipingStream", "#<peConfirmRemovePipingStream>"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, Base.LogMan.strApp) <> MsgBoxResult.Yes Then
          ' Re-checking raises this handler again, but er.pip still exists, so nothing is created.
          chkPiping.Checked = True
          Return
        Else
          er.pip = Nothing
          er.LoadPiping(0)
          LoadData()
        End If
      End If
    End If
    UpdateView()
  End Sub
  ''' <summary>
  ''' Index of the stream currently loaded into the grid; -1 means there is nothing to save before
  ''' loading another.
  ''' </summary>
  Private nCSPrevSel As Integer = -1
  Private Sub cmbCS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCS.SelectedIndexChanged
    If bCodeChange Or er Is Nothing Then Return
    If Not er.pip Is Nothing Then
      Try
        If cmbCS.SelectedIndex < 0 Or cmbCS.SelectedIndex > er.pip.pps.CS.Rows.Count - 1 Then Return
        ' Saves the stream being left before loading the newly selected one.
        If nCSPrevSel >= 0 Then er.SavePiping()
        er.LoadPiping(cmbCS.SelectedIndex)
        UpdateView()
        nCSPrevSel = cmbCS.SelectedIndex
      Catch ex As Exception
        Base.SharedLogBase.Log(ex)
      End Try
    End If
  End Sub

  Private Sub nudCSCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudCSCount.ValueChanged
    If bCodeChange Or er Is Nothing Then Return
    If er.pip Is Nothing Then Return
    If er.pip.pps.CS.Rows.Count > 0 Then cmbCS.Enabled = True
    ' Each event adds or removes only one pair, and LoadData afterwards resets the counter to the
    ' real pair count.
    If nudCSCount.Value <> er.pip.pps.CS.Rows.Count \ 2 Then
      Try
        With er.pip.pps
          If nudCSCount.Value > er.pip.pps.CS.Rows.Count \ 2 Then
            Dim iCSCount As Integer = .CS.Rows.Count
            ' New pairs take the next two iCS values; with 4 rows and the counter at 3, rows 4
            ' (INPUT_POINT_3) and 5 (OUTPUT_POINT_3) are added, each with an "IO" Var row.
            .CS.AddCSRow(iCSCount, "INPUT_POINT_" & nudCSCount.Value)
            .Var.AddVarRow(0, iCSCount, "IO", "", 1, 1)
            .CS.AddCSRow(iCSCount + 1, "OUTPUT_POINT_" & nudCSCount.Value)
            .Var.AddVarRow(0, iCSCount + 1, "IO", "", 2, 1)
            .AcceptChanges()
          ElseIf MsgBox(Singleton(Of LRS).Instance("peConfirmRemoveCSPair", "#<peConfirmRemoveCSPair>"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Base.LogMan.strApp) = MsgBoxResult.Yes Then
            ' The last pair holds the two highest iCS values, row count minus 2 and minus 1.
            Dim iCSCount As Integer = .CS.Rows.Count - 2
            CType(.CS.FindByiCS(iCSCount), PipingStreamSet.CSRow).Delete()
            CType(.CS.FindByiCS(iCSCount + 1), PipingStreamSet.CSRow).Delete()
            Dim dv As DataView = New DataView(.Var)
            dv.RowFilter = "iCS=" & iCSCount & " OR iCS=" & (iCSCount + 1)
            ' The Var rows are copied into an array first, because deleting them while reading the
            ' DataView would change the view as it is read.
            Dim varbuf(dv.Count - 1) As PipingStreamSet.VarRow
            Dim v As Integer
            For v = 0 To varbuf.Length - 1
              varbuf(v) = DirectCast(dv(v).Row, PipingStreamSet.VarRow)
            Next v
            For v = 0 To varbuf.Length - 1
              varbuf(v).Delete()
            Next v
            .AcceptChanges()
            dv.Dispose()
            ' The higher index is removed first, so the lower index still points at its item.
            cmbCS.Items.RemoveAt(iCSCount + 1)
            cmbCS.Items.RemoveAt(iCSCount)
            ' The deleted stream must not be saved when the next selection is made.
            nCSPrevSel = -1
          End If
        End With
        ' LoadData sets nCSPrevSel to 0; after a deletion it is put back to -1, so selecting the
        ' last stream below does not save into a removed index.
        Dim nKeepPrev As Integer = nCSPrevSel
        LoadData()
        If nKeepPrev < 0 Then nCSPrevSel = -1
        ' With the guard now off, this selection raises cmbCS_SelectedIndexChanged, which loads
        ' the last stream.
        cmbCS.SelectedIndex = cmbCS.Items.Count - 1
        UpdateView()
      Catch ex As Exception
        Base.SharedLogBase.Log(ex)
      End Try
    End If
  End Sub

  Private Sub btnShowHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowHelp.Click
    Try
      ' Any exception, including a parent form that is not frmMain, is ignored here.
      With DirectCast(Me.ParentForm, frmMain)
        .xLoadHelp(er.PartType, "pip_SN", False, .tabPiping.Text)
      End With
    Catch ex As Exception
    End Try
  End Sub
#End Region

#Region "VALVES"
  ''' <summary>
  ''' Returns the last node of the code selected in the numbered subcode combo (1 to 3); any other
  ''' number gives "0".
  ''' </summary>
  Private Function GetSelCode(ByVal ci As Integer) As String
    Select Case ci
      Case 1 : Return StdCodeHelper.GetNodeEnd(CStr(htPT1(cmbPT1.SelectedItem)))
      Case 2 : Return StdCodeHelper.GetNodeEnd(CStr(htPT2(cmbPT2.SelectedItem)))
      Case 3 : Return StdCodeHelper.GetNodeEnd(CStr(htPT3(cmbPT3.SelectedItem)))
      Case Else : Return "0"
    End Select
  End Function
  Private Sub UpdatePTs()
    Try
      If er Is Nothing Then Return
      If ValvesVisible Then
        ' All four selections are needed before a valve code is composed; otherwise er.PartType is
        ' left unchanged.
        If cmbPartType.SelectedIndex < 0 Or cmbPT1.SelectedIndex < 0 Or cmbPT2.SelectedIndex < 0 Or cmbPT3.SelectedIndex < 0 Then Return
        ' The code is built as base code, then the three subcode ends, joined by dots; this is the
        ' same form that UpdateView splits.
        er.PartType = CStr(htPartTypes(cmbPartType.SelectedItem)) & "." & GetSelCode(1) & "." & GetSelCode(2) & "." & GetSelCode(3)
      Else
        If cmbPartType.SelectedIndex < 0 Then Return
        er.PartType = CStr(htPartTypes(cmbPartType.SelectedItem))
      End If
      LoadHelp(True)
    Catch ex As Exception
      Base.SharedLogBase.Log(ex)
    End Try
  End Sub


  Dim _valvesVisible As Boolean = False
  ''' <summary>
  ''' Showing the panel moves the grid 8 pixels below it; hiding it moves the grid up to the panel's
  ''' top.
  ''' </summary>
  Private Property ValvesVisible() As Boolean
    Get
      Return _valvesVisible
    End Get
    Set(ByVal newVis As Boolean)
      tlpPartType.Visible = newVis
      tlpPartType.Enabled = em >= EDIT_MODE.EM_MODIFY
      If newVis Then
        fxgPiping.Top = tlpPartType.Bottom + 8
      Else
        fxgPiping.Top = tlpPartType.Top
      End If
      _valvesVisible = newVis
    End Set
  End Property

  Private Sub LoadHelp(ByVal bUpdateOnly As Boolean)
    ' Throws if the parent form is not frmMain; the callers catch and log it.
    With DirectCast(Me.ParentForm, frmMain)
      .xLoadHelp(er.PartType, "pip_SN", bUpdateOnly, .tabPiping.Text)
    End With
  End Sub

  Private Sub cmbPartType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPartType.SelectedIndexChanged
    Try
      If cmbPartType.SelectedIndex < 0 Then Return
      ' Sets the valve panel's visibility before UpdatePTs, which picks the code form from
      ' ValvesVisible.
      ValvesVisible = StdCodeHelper.GetTopNode(CStr(htPartTypes(cmbPartType.SelectedItem))) = "7"
      UpdatePTs()
      LoadHelp(True)
    Catch ex As Exception
      Base.SharedLogBase.Log(ex)
    End Try
  End Sub
  ''' <summary>
  ''' Every change to a subcode builds the part type code again.
  ''' </summary>
  Private Sub cmbPT1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPT1.SelectedIndexChanged
    UpdatePTs()
  End Sub
  Private Sub cmbPT2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPT2.SelectedIndexChanged
    UpdatePTs()
  End Sub
  Private Sub cmbPT3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPT3.SelectedIndexChanged
    UpdatePTs()
  End Sub
#End Region
End Class
