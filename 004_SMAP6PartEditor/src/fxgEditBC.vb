' A grid editor for the BC property items of the loaded data. LoadData binds the grid to
' er.data.BC. SetMode opens the value and unit columns once the mode reaches Tuning. The
' row-change and edit handlers write grid text back into the matching PropItem. The current item
' is kept in pi, with a clone in opi taken at selection, and leaving a row commits its value or
' falls back to that clone. colItems, LoadItem and CloneItem are overridable, so a derived grid
' can run the same flow over another item collection.
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.Common.Streams.BCStream
Imports SE.CORE.Controls
Imports C1.Win.C1FlexGrid
Public Class fxgEditBC

    ''' <summary>
    ''' The item behind the active row, looked up by the row's _idProp key.
    ''' </summary>
    Protected pi As PropItem
    ''' <summary>
    ''' A clone of pi taken when its row is selected, put back if the value on leaving the row is
    ''' rejected.
    ''' </summary>
    Protected opi As PropItem

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Styles.Normal.BackColor = Color.LightSalmon

    End Sub

    Public Overrides Sub LoadData()
        DataSource = er.data.BC
        SetGrid()
    End Sub
    Public Overrides Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE)
        ' With no data bound yet, the named columns may not exist, so nothing is changed.
        If DataSource Is Nothing Then Exit Sub

        Cols("strName").AllowEditing = False
        ' The enum order decides this: Tuning and every mode above it may edit values and units.
        Cols("strValue").AllowEditing = em >= EDIT_MODE.Tuning
        Cols("strUnitClass").AllowEditing = False
        Cols("strUnit").AllowEditing = em >= EDIT_MODE.Tuning
    End Sub

    Public Overloads Overrides Function Validate(ByVal val As PART_TYPE, ByVal lm As SMAP6.Base.LogMan) As Boolean
        Validate = True

    End Function

    Public Overrides Sub UpdateView()
        If Not DataSource Is Nothing Then
            For Each r As Row In Rows
                ' Header rows are skipped, and only rows with no style of their own get the BC
                ' style, so any row style already set is kept.
                If r.Index >= Rows.Fixed Then
                    If r.Style Is Nothing Then
                        r.Style = Styles("BC")
                    End If
                End If
            Next
        End If
        fxgEdit_Resize(Nothing, Nothing)
    End Sub

    Protected Overridable ReadOnly Property colItems() As Collection
        Get
            Return er.colBCItems
        End Get
    End Property
    Protected Overridable Sub LoadItem(ByVal pi As PropItem)
        er.LoadBCItem(pi)
    End Sub
    Protected Overridable Function CloneItem(ByVal pi As PropItem) As PropItem
        Return CType(pi, BCItem).Clone
    End Function
    Public Delegate Sub ItemSelectedEventHandler(ByVal pi As PropItem)
    Public Event ItemSelected As ItemSelectedEventHandler

    Private Sub fxgEditBC_ActRowChange(ByVal rowOld As Integer, ByVal rowNew As Integer) Handles Me.ActRowChange
        If Not pi Is Nothing And rowOld >= 0 Then
            ' When AfterEdit has already validated the value, it is not parsed a second time here.
            If Not bValChecked Then
                Try
                    ' 값의 유효성을 체크하고
                    pi.setDisplayValue(CStr(Rows(rowOld)("strValue")))
                Catch ex As Exception
                    SMAP6.Base.SharedLogBase.Log(ex)
                    ' 이전 값으로 되돌림
                    pi = opi
                End Try
            End If
            If Not pi Is Nothing Then
                Try
                    ' The item is reloaded after its value is committed, or after the rollback to
                    ' opi.
                    LoadItem(pi)
                Catch ex As Exception
                    SMAP6.Base.SharedLogBase.Log(ex)
                End Try
            End If

            UpdateView()
        End If
        Try
            ' Any failure here, such as a missing key or a bad row, clears pi and opi and raises
            ' ItemSelected with Nothing.
            pi = CType(colItems(CStr(Rows(rowNew)("_idProp"))), PropItem)
            opi = Me.CloneItem(pi)
            RaiseEvent ItemSelected(pi)
        Catch ex As Exception
            pi = Nothing
            opi = Nothing
            RaiseEvent ItemSelected(Nothing)
        End Try
    End Sub

    Protected Sub fxgEditBC_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles Me.BeforeEdit
        If pi Is Nothing Then Exit Sub
        Try
            Select Case Cols(e.Col).Name
                Case "strUnit"
                    ' TEXT items have no unit list, so the combo is cleared.
                    If pi.nUnitClass = UNIT_CLASS.TEXT Then
                        Cols("strUnit").ComboList = ""
                        Exit Sub
                    End If
                    Cols("strUnit").ComboList = UnitMan.AllUnitStrings(pi.nUnitClass)
                    ' With fewer than two units there is nothing to choose, so the edit is
                    ' cancelled.
                    If UnitMan.AllUnits(pi.nUnitClass).Count < 2 Then e.Cancel = True
                Case "strValue"
                    If pi.nUnitClass = UNIT_CLASS.BOOL Then
                        ' This sets a pipe-separated FlexGrid combo of the localized true and
                        ' false strings.
                        Cols("strValue").ComboList = Singleton(Of LRS).Instance("strTrue", "#<strTrue>") & "|" & Singleton(Of LRS).Instance("strFalse", "#<strFalse>")
                    Else
                        Cols("strValue").ComboList = ""
                    End If
            End Select
        Catch ex As Exception
            SMAP6.Base.SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is set only when setDisplayValue returns without throwing, because an exception skips
    ''' the assignment.
    ''' </summary>
    Private bValChecked As Boolean = False
    Protected Sub fxgEditBC_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles Me.AfterEdit
        Dim bSet As Boolean

        If pi Is Nothing Then
            Try
                ' If no row change has set pi yet, the item comes from the selected row.
                pi = CType(colItems(CStr(Rows(RowSel)("_idProp"))), PropItem)
            Catch ex As Exception
                pi = Nothing
            End Try
        End If
        If Not pi Is Nothing Then
            bSet = False
            bValChecked = False
            Try
                Select Case Cols(e.Col).Name
                    Case "strName"
                        pi.strName = CStr(Rows(e.Row)("strName"))
                    Case "strUnit"
                        pi.strUnit = CStr(Rows(e.Row)("strUnit"))
                        bSet = True
                    Case "strValue"
                        pi.setDisplayValue(CStr(Rows(e.Row)("strValue")))
                        bValChecked = True
                End Select
            Catch ex As Exception
                SMAP6.Base.SharedLogBase.Log(ex)
            End Try
            ' Only a unit change reloads the item and refreshes the whole grid.
            If bSet Then
                Try
                    LoadItem(pi)
                    Refresh()
                Catch ex As Exception
                    SMAP6.Base.SharedLogBase.Log(ex)
                End Try
            End If
            UpdateView()
        End If
    End Sub
End Class
