' Grid control that lists a part's characteristics and lets the user edit them, built on
' fxgEditFileProps. The constructor builds a sorted lookup of function properties and a
' pipe-separated name list for the name column's drop-down. LoadData binds the grid to the
' characteristics table, and OnCharsChanged renumbers the rows and rebuilds the grid. The
' row-change, before-edit and after-edit handlers keep the selected PropItem (pi) and its clone
' (opi) in step with the current row, write edited cells into pi and reload it through er. The
' file also declares the edit result, part type and edit mode enums and the edit control
' interface.
Imports SMAP6
Imports SMAP6.Base
Imports SMAP6.Document
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports C1.Win.C1FlexGrid

''' <summary>Flexgrid zur Anzeige / Bearbeitung der Charakteristiken für Editor</summary>
Public Class fxgEditCharacteristics : Inherits fxgEditFileProps
	''' <summary>Sortierte Liste der Eigenschaften aus Kategorie "_Funktion"</summary>
	Protected slDefChars As SortedList
	''' <summary>String für Combobox mit Funktionseigenschaften</summary>
	Protected strDefChars As String

	Public Sub New()
		
		MyBase.New()

		' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()
		' Only SMAP, SMAPINT and SMAPVAR properties whose name does not end in "_dia" are taken.
		' Each key is the name plus its unit class, and for interval or variable properties also a
		' localized label, so an interval property "Length" becomes "Length (<unit class>,
		' Interval)". When two properties give the same key, the first one is kept.
		Dim adr As I_PropArray = New PropsDict
		DefCharSet.ReadAllDefChars(adr)
		strDefChars = "|"
		slDefChars = New SortedList()
		Dim de As DictionaryEntry
		Dim p As I_Property
		Dim strKey As String
		For Each de In adr
			p = de.Value
			If p.SmapType = PROP_CLASS.SMAP Or p.SmapType = PROP_CLASS.SMAPINT Or p.SmapType = PROP_CLASS.SMAPVAR Then
				' The language is set before reading Name, so keys hold names in the database
				' language.
				p.Lang = Core.DbLanguage
				strKey = p.Name
				If Not strKey.EndsWith("_dia") Then
                    Select Case p.SmapType
                        Case PROP_CLASS.SMAP
                            strKey &= " (" & UnitMan.UnitClassToString(p.UnitClass) & ")"

                        Case PROP_CLASS.SMAPINT
                            strKey &= " (" & UnitMan.UnitClassToString(p.UnitClass) & ", " & Singleton(Of LRS).Instance("strInterval", "Interval") & ")"

                        Case PROP_CLASS.SMAPVAR
                            strKey &= " (" & UnitMan.UnitClassToString(p.UnitClass) & ", " & Singleton(Of LRS).Instance("strVariable", "Variable") & ")"
                    End Select
                    If Not slDefChars.Contains(strKey) Then slDefChars.Add(strKey, p)
                End If
			End If
		Next

		' A SortedList enumerates in key order, so the drop-down string lists the names sorted,
		' each followed by "|".
		Dim ide As IDictionaryEnumerator = slDefChars.GetEnumerator()
		While ide.MoveNext
			de = ide.Current
			strDefChars &= CStr(de.Key) & "|"
		End While
	End Sub

	''' <summary>
	''' Combo lists are set after the base class builds the columns. Clearing pi means the next
	''' click or edit finds the selected item again from the row's _idProp.
	''' </summary>
	Protected Overrides Sub SetGrid()
		MyBase.SetGrid()

		Cols("strUnitClass").ComboList = UnitMan.AllUnitClassStrings
        Cols("strName").ComboList = strDefChars

		pi = Nothing
	End Sub

	Public Overrides Sub LoadData()
		DataSource = er.data.Chars()
		OnCharsChanged()
	End Sub

	''' <summary>
	''' bEmptyName records whether any row has an empty name, and SetMode reads it. Rows are sorted
	''' by property class and name, and the position is written into _nSort before sorting on
	''' _nSort. With classes 1,1,2 and names B,A,C this gives A=0, B=1, C=2, so the order stays
	''' fixed while names are edited.
	''' </summary>
	Protected Overrides Sub OnCharsChanged()
		Dim dv As DataView = er.data.Chars.DefaultView
		dv.RowFilter = "strName = ''"
		bEmptyName = (dv.Count > 0)
		dv.RowFilter = ""
		dv.Sort = "_nPropClass,strName"
		Dim i As Integer

		For i = 0 To dv.Count - 1 Step +1
			dv.Item(i).Row("_nSort") = i
		Next
		dv.Sort = "_nSort"
		dv = Nothing

		SetGrid()
	End Sub

    ''' <summary>Name des aktuellen Merkmals ist leer?</summary>
	Private bEmptyName As Boolean = False
	Private em As EDIT_MODE

    ''' <summary>Bearbeitungsmodus einstellen</summary>
	Public Overrides Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE)
		' The rights use the numeric order of EDIT_MODE. CATALOG (20) opens every column. STREAMS
		' (15) opens value and default, and opens the name only while some row has an empty name.
		' FILE (10) opens none of them.
		Me.em = em

		'Drop-Down-Liste für Funktionaler Charakteristiken für Name
		'Sortiert nach Groß-/Kleinschreibung
        Cols("strName").AllowEditing = (em >= EDIT_MODE.EDIT_ALL) Or (bEmptyName And em >= EDIT_MODE.EDIT_SMAP_NOCHAR)

		Cols("strConst").AllowEditing = (em >= EDIT_MODE.EDIT_ALL)
		Cols("strValueVariable").AllowEditing = (em >= EDIT_MODE.EDIT_SMAP_NOCHAR)
		Cols("strUnitClass").AllowEditing = (em >= EDIT_MODE.EDIT_ALL)
		Cols("strUnit").AllowEditing = (em >= EDIT_MODE.EDIT_ALL)

        Cols("strDefault").AllowEditing = (em >= EDIT_MODE.EDIT_SMAP_NOCHAR)
    End Sub

    ''' <summary>
    ''' Returns True when the base category, its defaults or the document cannot be found.
    ''' Otherwise, for each category default that belongs to another document, a characteristic
    ''' flagged as default with the same property GUID shows a warning and sets the result to False.
    ''' Any exception is swallowed and leaves the result as it was.
    ''' </summary>
    Public Overrides Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean
		Dim Ret As Boolean = True
		Try
			Dim idBaseCat As Integer = DB.DBCat.GetCatID_byGUIDver(Report.ss.SH.guidCat, Report.ss.SH.PartVersion.ToInteger)
			If idBaseCat <= 0 Then Exit Try

			Dim cat As New Category
			cat.DB_Load(idBaseCat)
			If cat.Defaults.Count <= 0 Then Exit Try
      Dim idDoc As Integer = DB.DBDoc.Get_DocID_By_GUIDVer(Report.ss.SD.guidPart, Report.ss.SH.PartVersion.ToInteger)
			If idDoc <= 0 Then Exit Try

			For Each vd As ValueDef In cat.Defaults
				Dim pd As PropDef = DirectCast(DBCache.Properties, PropsDict)(vd.ID_Prop)
				If vd.ID_Doc = idDoc Then Continue For
				For Each pi As PropItem In Report.colCharItems
					If Not pi.bIsDefault OrElse pd.GUIDProp <> pi.guidProp Then Continue For
					Dim doc As New StdDocument(vd.ID_Doc)
          MsgBox(Singleton(Of LRS).Instance("peDefaultMismatch", "<peDefaultMismatch>") & vbNewLine + vbNewLine + pi.strName & " = " & vd.Value & " " & pi.strUnit + vbNewLine + vbNewLine + doc.PartName, MsgBoxStyle.Exclamation, LogMan.strApp)
					Ret = False
				Next
			Next
		Catch ex As Exception
		End Try
		Return Ret
	End Function

	''' <summary>
	''' The selected characteristic. Nothing means there is no selection, and the Click and
	''' AfterEdit handlers then look it up from the grid row.
	''' </summary>
	Protected pi As PropItem

    ''' <summary>
    ''' The new item is keyed in colCharItems by its iProp text, and that same key is read from a
    ''' row's _idProp. bValChecked is set so the next row change does not apply a value to it, and
    ''' editing starts in column 1 of the last row.
    ''' </summary>
    Public Sub AddChar()
        Try
            opi = Nothing
            pi = er.ipm.NewItem(er.ss.iPart, er.ss.nLangID)
            er.colCharItems.Add(pi, pi.iProp.ToString)
            er.LoadCharItem(pi, False)
            bValChecked = True
            UpdateView()
            StartEditing(Rows.Count - 1, 1)
        Catch ex As Exception
			SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pending edits are finished and saved before the item is removed. Selection is then taken
    ''' again from the current row.
    ''' </summary>
    Public Sub DelChar()
        If pi Is Nothing Then Exit Sub
		Try
			FinishEditing(True)
			er.SaveChars()
			er.colCharItems.Remove(pi.iProp.ToString)
			er.UnLoadCharItem(pi)
			OnItemChange()
		Catch ex As Exception
			SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>Change/Select event delegate of this control</summary>
    Public Event CharSelected(ByVal pi As PropItem)

    ''' <summary>
    ''' Set once a constant value has been written into pi. AfterEdit clears it at its start. While
    ''' it is False, leaving a constant row writes that row's value text into pi again.
    ''' </summary>
    Private bValChecked As Boolean = False
    ''' <summary>
    ''' When the old row is left, its value text is parsed into a constant item. If parsing fails,
    ''' pi goes back to opi, the clone taken when the row was selected. The new selection is then
    ''' looked up by _idProp, and any failure clears both items and raises CharSelected(Nothing).
    ''' </summary>
    Private Sub fxgEditCharacteristics_ActRowChange(ByVal rowOld As Integer, ByVal rowNew As Integer) Handles Me.ActRowChange
        If Not pi Is Nothing AndAlso rowOld >= 0 AndAlso rowOld < Rows.Count Then
            If Not bValChecked And pi.bIsConst Then
                Try
                    ' The multi-value class is reset only in EDIT_ALL, before the value is set.
                    If em >= EDIT_MODE.EDIT_ALL Then pi.nMultiValClass = -1
                    pi.setDisplayValue(CType(Rows(rowOld).Item("strValueVariable"), String))
                    pi.strVariable = ""
                Catch ex As Exception
					SharedLogBase.Log(ex)
					pi = opi
                End Try
            End If
            If Not pi Is Nothing Then
                Try
                    er.LoadCharItem(pi, False)
                Catch ex As Exception
                    SharedLogBase.Log(ex)
                End Try
            End If

            UpdateView()
        End If
        Try
            pi = CType(er.colCharItems.Item(CStr(Rows.Item(rowNew).Item("_idProp"))), PropItem)
            opi = pi.Clone
            RaiseEvent CharSelected(pi)
        Catch ex As Exception
            pi = Nothing
            opi = Nothing
            RaiseEvent CharSelected(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the selection in the same way as the row-change handler, but from the current Row.
    ''' </summary>
    Private Sub OnItemChange()
        Try
            pi = CType(er.colCharItems.Item(CStr(Rows.Item(Row).Item("_idProp"))), PropItem)
            opi = pi.Clone
            RaiseEvent CharSelected(pi)
        Catch ex As Exception
            pi = Nothing
            opi = Nothing
            RaiseEvent CharSelected(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the selection after SetGrid or a failed lookup has cleared pi.
    ''' </summary>
    Private Sub fxgEditCharacteristics_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If pi Is Nothing Then
            OnItemChange()
        End If
    End Sub

    ''' <summary>Aktuelle Eigenschaften merken</summary>
	Protected opi As PropItem

    ''' <summary>
    ''' Builds each cell's drop-down just before editing. For the unit column, TEXT units get free
    ''' text. Otherwise editing is cancelled when the unit class has fewer than two units, because
    ''' there is nothing to choose.
    ''' </summary>
    Protected Sub fxgEditCharacteristics_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles Me.BeforeEdit
        If pi Is Nothing Then Exit Sub
		Try
			Select Case Cols(e.Col).Name
                Case "strUnit"
                    If pi.nUnitClass = UNIT_CLASS.TEXT Then
                        'Infertext => nur Text zulässig
                        Cols("strUnit").ComboList = ""
                        Exit Select
                    End If
                    Dim scl As String = UnitMan.AllUnitStrings(pi.nUnitClass)
                    Cols("strUnit").ComboList = scl
                    'Echte Anzahl von Units !
                    If UnitMan.AllUnits(pi.nUnitClass).Count < 2 Then e.Cancel = True

                Case "strValueVariable"
                    ' Boolean items get localized true/false entries. A row named like the
                    ' localized "Material" gets the CAD material list after an empty first entry.
                    ' Any other row gets free text.
                    If pi.nUnitClass = UNIT_CLASS.BOOL Then
                        Cols("strValueVariable").ComboList = Singleton(Of LRS).Instance("strTrue", "#<strTrue>") & "|" & Singleton(Of LRS).Instance("strFalse", "#<strFalse>")
                    ElseIf CStr(Rows(e.Row).Item("strName")) = Singleton(Of LRS).Instance("strMaterial", "Material") Then
                        Cols(e.Col).ComboList = "|" + String.Join("|", Base.Cad.CadServer.CADMan.GetMaterialList(True))
                    Else
                        Cols("strValueVariable").ComboList = ""
                    End If
            End Select
		Catch ex As Exception
			SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The old type and display value are saved first, so the value can be written again after a
    ''' name or unit change alters the type.
    ''' </summary>
    Protected Sub fxgEditCharacteristics_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles Me.AfterEdit
        If pi Is Nothing Then
            Try
                pi = CType(er.colCharItems.Item(CStr(Rows.Item(RowSel).Item("_idProp"))), PropItem)
            Catch exx As Exception
                pi = Nothing
            End Try
        End If
        If pi Is Nothing Then Exit Sub
        Dim bChange As Boolean = False
        Dim bResetValue As Boolean = False
        bValChecked = False
		Dim ot As VAR_TYPE = pi.nType
		Dim ov As String = pi.strDisplayValue
        Try
            Select Case Cols(e.Col).Name
                Case "strName"
                    Dim strName As String = CStr(Rows(e.Row).Item("strName"))
                    ' A name from the function list copies that property's name in every supported
                    ' language. It also sets the variable marker and multi-value class from the
                    ' property class, where SMAPVAR gets "?" and SMAPINT gets INTERVAL. A name
                    ' that is typed in keeps the GUID only if the name is unchanged.
                    If slDefChars.Contains(strName) Then
                        Dim p As I_Property = CType(slDefChars.Item(strName), I_Property)
                        p.Lang = er.ss.nLangID
                        pi.strName = p.Name
                        For Each l As Language In Settings.SupportedLanguages
                            p.Lang = l
                            er.ipm.setName(l, pi.iProp, p.Name, False)
                        Next
                        Select Case p.SmapType
                            Case PROP_CLASS.SMAP
                                pi.strVariable = ""
                                pi.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI
                            Case PROP_CLASS.SMAPVAR
                                pi.strVariable = "?"
                                pi.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI
                            Case PROP_CLASS.SMAPINT
                                pi.strVariable = ""
                                pi.nMultiValClass = MULTI_VAL_CLASS.INTERVAL
                        End Select
                        ' When the unit class changes, the unit falls back to MM_UNIT, or to
                        ' DEG_UNIT for angles whose unit cell is empty. Errors while reading the
                        ' cell are ignored.
                        If pi.nUnitClass <> p.UnitClass Then
                            pi.nUnitClass = p.UnitClass
                            pi.nUnit = UNIT.MM_UNIT
                            Try
                                If pi.nUnitClass = UNIT_CLASS.ANGLE AndAlso CStr(Rows(e.Row).Item("strUnit")) = "" Then pi.nUnit = UNIT.DEG_UNIT
                            Catch exx As Exception
                            End Try
                        End If
                        pi.guidProp = p.GUIDProp
                        bChange = True
                    Else
                        If pi.strName <> strName Then pi.guidProp = ""
                        pi.strName = strName
                    End If

                Case "strUnitClass"
                    pi.strUnitClass = CStr(Rows(e.Row).Item("strUnitClass"))
                    bChange = True

                Case "strUnit"
                    pi.strUnit = CStr(Rows(e.Row).Item("strUnit"))
                    ' _nEdited counts unit edits per row. At 0 in EDIT_ALL the old display value
                    ' is written again under the new unit and the count becomes 1. Later unit
                    ' edits do not reset the value.
                    bResetValue = (em >= EDIT_MODE.EDIT_ALL AndAlso CInt(Rows(e.Row).Item("_nEdited")) < 1)
                    Rows(e.Row).Item("_nEdited") = CInt(Rows(e.Row).Item("_nEdited")) + 1
                    bChange = True

                Case "strValueVariable", "strConst"
                    ' A checked strConst cell makes the cell text a constant value. Otherwise the
                    ' text is stored as the variable name.
                    If CBool(Rows(e.Row).Item("strConst")) Then
                        bValChecked = True
                        If em >= EDIT_MODE.EDIT_ALL Then pi.nMultiValClass = -1
                        pi.setDisplayValue(CType(Rows(e.Row).Item("strValueVariable"), String))
                        pi.strVariable = ""
                        bChange = True
                    Else
                        pi.strVariable = CType(Rows(e.Row).Item("strValueVariable"), String)
                    End If

                Case "strDefault"
                    pi.bIsDefault = CBool(Rows(e.Row).Item("strDefault"))

            End Select
        Catch ex As Exception
			SharedLogBase.Log(ex)
        End Try
        ' Changes that affect the type or unit reload the item into the table. Other edits only
        ' run CheckItem on the item.
        If bChange Then
            If pi.nType <> ot Or bResetValue Then
                Try
                    pi.setDisplayValue(ov)
                Catch
                End Try
            End If
            ' A date whose first value is 0 is treated as unset and gets today as an OLE
            ' Automation date.
            If pi.nType = VAR_TYPE.DAT AndAlso pi.numVal(0) = 0.0 Then pi.setVal(Date.Now.ToOADate, 0)
            Try
                er.LoadCharItem(pi, False)
                Refresh()
            Catch ex As Exception
				SharedLogBase.Log(ex)
            End Try
        Else
            er.CheckItem(pi)
        End If
        UpdateView()
    End Sub

End Class

Public Enum EDIT_RESULT
    NO_CHANGE = -1
    VAL_CHANGE = 1
    NEW_CAT = 2
    FAILED = -2
End Enum

''' <summary>
''' The flag values combine bits: PIPING 3 = 1|2, FASTENER_SYSTEM 5 = 1|4, FRAME_PROFILE 9 = 1|8,
''' ANY 15 = all four bits. So each named type except NONE includes the SMAP bit.
''' </summary>
<Flags()> Public Enum PART_TYPE
    NONE = 0
    SMAP = 1
    PIPING = 3
    FASTENER_SYSTEM = 5
    FRAME_PROFILE = 9
    ANY = 15
End Enum

''' <summary>
''' The controls compare modes with &gt;=, so a higher value grants every right of a lower one.
''' </summary>
Public Enum EDIT_MODE
    EMPTY = -1
    READ_ONLY = 0
    EDIT_NONGEN = 5
    EDIT_FILEPROPS = 10
    EDIT_SMAP_NOCHAR = 15
    EDIT_ALL = 20
    ' Names the report and the controls compare with, each at the mode that grants its rights.
    FILE_PROPS = EDIT_NONGEN
    ALW = EDIT_NONGEN
    Tuning = EDIT_NONGEN
    CORRECT = EDIT_NONGEN
    EM_MODIFY = EDIT_NONGEN
    MODIFY = EDIT_NONGEN
    FILE = EDIT_FILEPROPS
    STREAMS = EDIT_SMAP_NOCHAR
    EDIT_ORIG_NORM = EDIT_SMAP_NOCHAR
    CATALOG = EDIT_ALL
    EDIT_VIS_NAV_ONLY = EDIT_ALL
End Enum

''' <summary>
''' Contract for edit controls that work on an EditReport: setting the mode per part type,
''' validating, refreshing, loading and saving, and whether switching needs a reload.
''' </summary>
Public Interface I_EditControl
	Property Report() As EditReport
	Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE)
	Function Validate(ByVal pt As PART_TYPE, ByVal lm As LogMan) As Boolean
	Sub UpdateView()
	Sub LoadData()
	Sub SaveData()
	ReadOnly Property WantSwitchReload() As Boolean
End Interface
