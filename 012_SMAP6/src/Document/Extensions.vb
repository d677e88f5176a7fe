' These extensions adapt SMAP data objects to the property and value interfaces. They pick a
' usable language for a part, build an I_SMAPProperty from a property type row plus its localized
' names, and read a variant value into an I_Value. AddPropsTo and SetPropsFrom move a variant's
' Props rows between a GenStream dataset and a PropMan in both directions. SetPropsFrom stores CAD
' ids relative to PropCadStart, and AddPropsTo reads the stored number back as a CAD_ID.
Option Explicit On
Option Strict On

Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Namespace Document
Public Module Extensions
#Region "InfoPropMan extensions"
    '''<summary>
    ''' Funkcja zwraca jezyk, ktory jest najlatwiej dostepny
    ''' ponizsza kolejnoc sluzy do wyboru
    ''' DbLanguage, DefaultLanguage, First
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Function nAnyLang(ByVal si As SMAPInfo) As Language
        ' The fallback order is the database language, then the configured default, then the first
        ' language the info holds. If it holds none of these, Langs(0) needs at least one entry or
        ' the call fails.
        If si.HasLang(DbLanguage) Then Return DbLanguage
        If si.HasLang(Settings.DefaultLanguage) Then Return Settings.DefaultLanguage
        Return si.Langs(0)
    End Function
    ''' <summary>
    ''' Funcja zwraca nazwe czesci w jednym z dostepnych jezykow
    ''' ponizsza kolejnoc sluzy do wyboru
    ''' DbLanguage, DefaultLanguage, First
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Function strAnyPartName(ByVal ss As SingleStream) As String
        ' The part name comes from the language data chosen by nAnyLang, so it is never read for a
        ' language the info does not hold.
        Return ss.LD(nAnyLang(ss.si)).strPartName
    End Function


    ''' <summary>
    ''' Funkcja zwraca obiekt typy I_SMAPProperty opisujacy self w jezyku lang
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Function LNG_Item(ByVal ipm As InfoPropMan, ByVal id_cat As Integer, ByVal id_prop As Integer, ByVal DefLng As Language) As I_SMAPProperty
        Dim IinfOut As New SMAPPropDef
        With ipm
            ' If no type row exists for id_prop, a new one from NewTypeRow is used, so the result
            ' carries that row's values instead of failing.
            Dim prop As Datasets.PropertyDataSet.TypeRow = .pds.Type.FindByiProp(id_prop)
            If prop Is Nothing Then prop = .NewTypeRow(id_prop)
            With prop
                IinfOut.ID = .iProp
                IinfOut.id_cat = id_cat
                IinfOut.UnitClass = CType(.nUnitClass, UNIT_CLASS)
                IinfOut.Unit = CType(.nUnit, UNIT)
                ' A blank or whitespace-only variable name is replaced by "#".
                IinfOut.Variable = CStr(IIf(.strVariable.Trim = "", "#", .strVariable))
                IinfOut.Flags = CType(.nFlags, PROP_FLAG)
                IinfOut.Label = .strDesc
                Dim tmpStr As String
                ' Single-valued properties map to SMAPVAR when they have a variable name and to
                ' SMAP otherwise. Interval and vector properties both map to SMAPINT. Any other
                ' multi-value class throws.
                Select Case CType(.nMultiValClass, MULTI_VAL_CLASS)
                    Case MULTI_VAL_CLASS.EMPTY, MULTI_VAL_CLASS.NO_MULTI
                        IinfOut.SmapType = CType(IIf(.strVariable = "", PROP_CLASS.SMAP, PROP_CLASS.SMAPVAR), PROP_CLASS)
                    Case MULTI_VAL_CLASS.INTERVAL, MULTI_VAL_CLASS.VECTOR
                        IinfOut.SmapType = PROP_CLASS.SMAPINT
                    Case Else
                        Throw New NotSupportedException("multival=" & CType(.nMultiValClass, MULTI_VAL_CLASS).ToString)
                End Select
                IinfOut.CustomUnit = .strCustomUnit
                IinfOut.GUIDProp = .guidProp
                ' Each supported language with a non-blank name adds one LangStr entry keyed
                ' "NAME@" plus the numeric language value. Only DefLng also sets Name and Lang.
                For Each lang As Language In Settings.SupportedLanguages
                    Try
                        tmpStr = ipm.strName(lang, id_prop).Trim
                    Catch
                        tmpStr = ""
                    End Try
                    If tmpStr <> "" Then
                        IinfOut.LangStr.Add("NAME@" & CStr(lang), tmpStr)
                        If lang = DefLng Then
                            IinfOut.Name = tmpStr
                            IinfOut.Lang = lang
                        End If
                    Else
                        ' A missing name is tolerated in other languages but is fatal for DefLng.
                        ' If DefLng is not among the supported languages, Name is left unset and
                        ' nothing is thrown.
                        If lang = DefLng Then Throw New NoDefaultLangDataException
                    End If
                Next
            End With
            Return IinfOut
        End With
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Function Item(ByVal ipm As InfoPropMan, ByVal id_cat As Integer, ByVal id_prop As Integer) As I_SMAPProperty
        Return LNG_Item(ipm, id_cat, id_prop, Settings.DefaultLanguage)
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Function Val(ByVal ipm As InfoPropMan, ByVal id_prop As Integer, ByVal id_var As Integer) As I_Value
        Dim valOut As New ValueDef
        With valOut
            .ID_Prop = id_prop
            ' -1 marks a value that belongs to the property definition and not to any document.
            .ID_Doc = -1
            .StrVal = ipm.strVal(id_prop, id_var)
            .NumVal = ipm.numVal(id_prop, id_var)
            If ipm.nMultiValClass(id_prop) = MULTI_VAL_CLASS.INTERVAL Then
                ' Intervals need their second bound in NumVal slot 1. Vectors and single values
                ' get only what numVal returns for the base call.
                .NumVal(1) = ipm.numVal(id_prop, id_var, 1)
            End If
            .ValFormat = ipm.nValFormat(id_prop, id_var)
            .Default = ipm.bIsDefault(id_prop, id_var)
        End With
        Return valOut
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Sub AddPropsTo(ByVal gs As GenStream, ByVal pm As PropMan, ByVal idVariant As Integer)
        ' Only the rows of the requested variant are visited, and rows with a blank value are
        ' skipped.
        Dim dv As New DataView(gs.gds.Props)
        dv.RowFilter = "idVariant=" & idVariant
        For Each rowView As DataRowView In dv
            Dim row As Datasets.GenStreamSet.PropsRow = CType(rowView.Row, Datasets.GenStreamSet.PropsRow)
            If Len(Trim(row.strValue)) > 0 Then
                Select Case row.nClass
                    Case PROP_CLASS.STANDARD
                        pm.NewStd(CType(row.nFileID, FILE_ID), row.strValue)
                    Case PROP_CLASS.CAD
                        pm.NewCad(CType(row.nFileID, CAD_ID), row.strValue)
                    Case PROP_CLASS.Custom
                        ' Custom rows also need a non-blank name. Row classes other than the three
                        ' handled here are ignored.
                        If Len(Trim(row.strName)) > 0 Then pm.NewCustom(row.strName, row.strValue)
                End Select
            End If
        Next
    End Sub
    <System.Runtime.CompilerServices.Extension()> _
    Sub SetPropsFrom(ByVal gs As GenStream, ByVal pm As PropMan, ByVal idVariant As Integer)
        Dim dv As New DataView(gs.gds.Props)
        dv.RowFilter = "idVariant = " & idVariant
        ' Deleting rows shrinks the filtered view, so deletion runs from the end to keep the
        ' remaining indexes valid.
        For ii As Integer = dv.Count - 1 To 0 Step -1
            dv.Delete(ii)
        Next
        dv.Dispose()
        ' Row ids restart at 0 on each call and are counted only over the properties actually
        ' written.
        Dim ID_prop As Integer = 0
        For Each pvt As PropValTwin In pm
            ' Only STANDARD, CAD and Custom properties are persisted; all other classes of
            ' PropValTwin are skipped.
            If pvt.SmapTyp = PROP_CLASS.Custom Or pvt.SmapTyp = PROP_CLASS.CAD Or pvt.SmapTyp = PROP_CLASS.STANDARD Then
                Select Case pvt.SmapTyp
                    Case PROP_CLASS.STANDARD
                        gs.gds.Props.AddPropsRow(ID_prop, idVariant, pvt.SmapTyp, pvt.Id_prop, "", pvt.strVal)
                    Case PROP_CLASS.CAD
                        ' CAD ids are stored as offsets from PropCadStart. For example, with
                        ' PropCadStart = 1000 an Id_prop of 1003 is saved as 3.
                        gs.gds.Props.AddPropsRow(ID_prop, idVariant, pvt.SmapTyp, pvt.Id_prop - PropCadStart, "", pvt.strVal)
                    Case PROP_CLASS.Custom
                        gs.gds.Props.AddPropsRow(ID_prop, idVariant, pvt.SmapTyp, 0, pvt.Name, pvt.strVal)
                End Select
                ID_prop += 1
            End If
        Next

    End Sub


#End Region
End Module
End Namespace
