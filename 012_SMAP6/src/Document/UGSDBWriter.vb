' Copies piping-stream condition sets and BC-stream variant attributes into the UGS store through
' SMAP6.Base.UGS. ReadPipStreamDEF registers each condition set by name and returns the ids
' indexed by set position. ReadPipStreamVals needs that array to turn each set's rows into an id
' before it writes one value record per set. ReadBCstream stands apart: it gathers one variant's
' attributes into locals and writes them in a single BC_Add call.
Imports System
Imports System.Data.SqlClient
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.Common.Streams.Datasets
Imports SMAP6.Base
Namespace Document
Public Class UGSDBWriter

    Friend Shared Function ReadPipStreamDEF(ByVal xpip As PipingStream) As Integer()
        Dim ics As Integer
        ' VB sizes arrays by upper bound, so this holds Count+1 entries; only positions 0 to
        ' Count-1 are filled, and ReadPipStreamVals indexes it by condition-set position.
        Dim arrID(xpip.pps.CS.Count) As Integer
        For ics = 0 To xpip.pps.CS.Count - 1
            arrID(ics) = SMAP6.Base.UGS.cs_Add(xpip.pps.CS(ics).strName)
        Next
        Return arrID
    End Function

    ''' <summary>
    ''' Writes one value record per condition set for part variant ipart, using arrID from
    ''' ReadPipStreamDEF to turn each set's position into its id. The locals are declared outside
    ''' the loop, so an attribute missing from a set keeps the value read for the previous set.
    ''' </summary>
    Friend Shared Sub ReadPipStreamVals(ByVal xpip As PipingStream, ByVal aGUID As String, ByVal arrID() As Integer, ByVal id_norm As Integer, ByVal ipart As Integer)
        Dim ics As Integer
        Dim ivar As Integer
        Dim ddat As PipingStreamSet.AttrRow

        Dim CD As Integer
        Dim NS As Double
        Dim WT As String = Nothing
        Dim SN As Integer
        Dim ET As Integer
        Dim numVal As Double
        Dim strDisplayValue As String
        Dim nValFormat As Integer
        Dim nUnit As Int32
        Dim nUnitClass As Int32
        Dim id_condition As Integer
        Dim strVal As String

        For ics = 0 To xpip.pps.CS.Count - 1
            ' Restricts the table's shared DefaultView to this variant and set; the filter stays
            ' on that view after the method returns.
            xpip.pps.Var.DefaultView.RowFilter = " iVar=" & CStr(ipart) & " AND iCS=" & CStr(ics)
            ' Only an RT row replaces this '#' placeholder.
            strVal = "#"
            id_condition = arrID(ics)
            For ivar = 0 To xpip.pps.Var.DefaultView.Count - 1
                With xpip.pps.Var.DefaultView(ivar)
                    ' The attribute's definition row supplies the unit and unit class used in the
                    ' CD case.
                    ddat = xpip.pps.Attr.FindBystrAttr(.Item("strAttr"))
                    Select Case ddat.strAttr
                        Case "IO"
                            ' The IO attribute's value is kept in CD and reaches cs_Add_Val as its
                            ' CD argument.
                            CD = .Item("numVal")
                        Case "CD"
                            Dim prop As New PropItem
                            nUnit = ddat.nUnit
                            prop.nUnit = nUnit
                            nUnitClass = ddat.nUnitClass
                            prop.nUnitClass = nUnitClass
                            prop.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI
                            ' PropItem combines the attribute's unit and unit class and the row's
                            ' format with both the string and numeric value, yielding the display
                            ' text and the number written below.
                            nValFormat = .Item("nValFormat")
                            prop.setValFormat(.Item("nValFormat"), 0)
                            prop.setVal(CStr(.Item("strVal")), 0)
                            prop.setVal(CDbl(.Item("numVal")), 0)
                            strDisplayValue = prop.strDisplayValue
                            numVal = prop.numVal(0)
                        Case "NS"
                            NS = .Item("numVal")
                        Case "WT"
                            Dim prop As New PropItem
                            WT = .Item("strVal")
                        Case "SN"
                            SN = .Item("numVal")
                        Case "ET"
                            ET = .Item("numVal")
                        Case "RT"
                            strVal = .Item("strval")
                    End Select
                    ' Because of the row filter this equals arrID(ics).
                    id_condition = arrID(.Item("iCS"))
                End With
            Next
            ' Runs once per condition set even when the filtered view is empty; the first set then
            ' writes numVal 0, no display text and '#'.
            SMAP6.Base.UGS.cs_Add_Val(aGUID, id_condition, numVal, strDisplayValue, nUnit, nUnitClass, _
             nValFormat, NS, WT, CD, ET, SN, strVal, id_norm)
        Next
    End Sub

    ''' <summary>
    ''' Reads every BC attribute of variant iVar and writes them in one BC_Add call. Numeric locals
    ''' start at -1, so an attribute without a row reaches BC_Add as -1, while REF and REF_RD stay
    ''' Nothing.
    ''' </summary>
    Friend Shared Sub ReadBCstream(xBC As BCStream, iVar As Integer, aguid As String, id_norm As Integer, catGUID As String)
        Dim ia As Integer
        ' Each attribute code defined in BC_ATTR is looked up once for this variant.
        Dim iAttrs() As Integer = [Enum].GetValues(GetType(BCStream.BC_ATTR))
        Dim Type As Double = -1
        Dim IO As Double = -1
        Dim CD As Double = -1
        Dim SN As Double = -1
        Dim z As Double = -1
        Dim d As Double = -1
        Dim ns As Double = -1
        Dim os As Double = -1
        Dim pos As Double = -1
        Dim pod As Double = -1
        Dim p_ce As Double = -1
        Dim p_cg As Double = -1
        Dim DN As Double = -1
        Dim p_len As Double = -1
        Dim p_ph As Double = -1

        Dim drow As BCDataSet.VarRow
        Dim REF As String
        Dim REF_RD As String

        For Each ia In iAttrs
            drow = xBC.bcs.Var.FindByidVariantidAttr(iVar, ia)
            ' Attributes with no row for this variant are skipped, keeping the -1 default.
            If drow Is Nothing Then Continue For
            ' Local names do not follow the attribute codes (B_HWC fills os, BS_L fills IO); this
            ' mapping decides which BC_Add argument each code feeds.
            Select Case ia
                Case BCStream.BC_ATTR.B_HWC
                    os = drow.numVal
                Case BCStream.BC_ATTR.B_HWF
                    SN = drow.numVal
                Case BCStream.BC_ATTR.BS_CA
                    ns = drow.numVal
                Case BCStream.BC_ATTR.BS_HH
                    p_cg = drow.numVal
                Case BCStream.BC_ATTR.BS_L
                    IO = drow.numVal
                Case BCStream.BC_ATTR.BS_SD
                    Type = drow.numVal
                Case BCStream.BC_ATTR.BS_TC
                    Try
                        ' Decimal commas become points, e.g. '1,5' becomes '1.5'; if the Replace
                        ' call throws, the raw text is kept.
                        REF = drow.strVal.Replace(","c, "."c)
                    Catch ex As Exception
                        REF = drow.strVal
                    End Try

                Case BCStream.BC_ATTR.BS_TX
                    z = drow.numVal
                Case BCStream.BC_ATTR.N_FD
                    p_len = drow.numVal
                Case BCStream.BC_ATTR.N_T
                    d = drow.numVal
                Case BCStream.BC_ATTR.N_TC
                    Try
                        REF_RD = drow.strVal.Replace(","c, "."c)
                    Catch ex As Exception
                        REF_RD = drow.strVal
                    End Try

                Case BCStream.BC_ATTR.N_WF
                    DN = drow.numVal
                Case BCStream.BC_ATTR.S_HD
                    CD = drow.numVal
                Case BCStream.BC_ATTR.W_CA
                    pos = drow.numVal
                Case BCStream.BC_ATTR.W_ID
                    p_ce = drow.numVal
                Case BCStream.BC_ATTR.W_OD
                    pod = drow.numVal
                Case BCStream.BC_ATTR.W_T
                    p_ph = drow.numVal
            End Select
        Next ia

        ' Arguments are positional, so their order must match BC_Add's parameter list, not the
        ' order in which attributes were read.
        Base.UGS.BC_Add(aguid, Type, IO, CD, SN, os, ns, z, REF, p_cg, p_ce, p_ph, pod, pos, d, REF_RD, DN, p_len, id_norm, catGUID)
    End Sub

End Class

End Namespace
