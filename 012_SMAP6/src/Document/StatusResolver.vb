' Converts between numeric STATUS values and their localized names, and builds the status list
' used for selection. A lazily filled, case-insensitive shared dictionary maps each distinct
' status value to a StatusML object. That object holds the status's resource name resolved in
' every LRS language. Every public method first triggers Init through bInitOK. Statuses 4 to 20
' share the name of status 4 followed by an ordinal, so both lookups treat that range specially.
Option Explicit On

Imports AlleVia.Common
Imports SMAP6.Base

Namespace Document
Public Class StatusResolver
#Region " Shared private data "
    Shared Private StatusStr As Collections.Specialized.HybridDictionary
    Shared Private bInitOK As Boolean
    ''' <summary>
    ''' Text returned by GetStatus for status -1.
    ''' </summary>
    Shared Private lrsNone As String = Singleton(Of LRS).Instance("strNone", "#<strNone>")
    ''' <summary>
    ''' Entry n names the n-th distinct STATUS value in Enum.GetValues order, skipping -1. An empty entry
    ''' leaves that status with no names, so this array must stay aligned with the enum.
    ''' </summary>
    Shared Private lrStStr() As String = { _
     "strStatus0",
     "strStatus1",
     "",
     "",
     "",
     "strStatusUnknown",
     "strStatusInvisible",
     "",
     "",
     "strStatusNotExists"}
#End Region

#Region " Private shared class "
    ' Statusu przechowujemy w takiej klasie kazdy status moze miec kilka poprawnych nazw w jeszcze wiekszej ilosci jezykow
    Private Class StatusML
        Friend Sub New(ByVal poz As Integer)
            For Each lng As Language In LRS.Languages
                If lrStStr(poz) <> "" Then
                    ' Each language adds one resolved string, so data is either empty or holds
                    ' exactly one string per language in LRS.Languages order.
                    data.Add(GetMulStr(lrStStr(poz), lng))
                End If
            Next
        End Sub

        Private data As New Collections.Specialized.StringCollection

        Public Function isStrIn(ByVal str As String) As Boolean
            Return data.Contains(str)
        End Function
        Public Function GetStatusStr() As String
            ' Indexing by language value minus one relies on languages being numbered from 1 in
            ' the same order as LRS.Languages. It fails for statuses whose lrStStr entry is empty.
            Return data(DbLanguage - 1)
        End Function
        Public Function GetStatusStr(ByVal lang As Language) As String
            Return data(lang - 1)
        End Function
        Public Function Contains(ByVal str As String) As Boolean
            If data.Contains(str) Then
                Return True
            Else
                For Each dataStr As String In data
                    ' After an exact match fails, a case-insensitive prefix match is tried. That
                    ' is how a name followed by a number, as produced for statuses 4 to 20, still
                    ' matches status 4.
                    If str.ToUpper.StartsWith(dataStr.ToUpper) Then Return True
                Next
            End If
            Return False
        End Function

        Public Overrides Function ToString() As String
            Dim ret As String = "StatusML : { "
            For i As Integer = 0 To data.Count - 1
                ret &= data(i) & ", "
            Next
            ret &= "} "
            Return ret
        End Function
    End Class
#End Region

#Region " Private shared function "
    Private Shared Sub Init()
        ' A capacity of 15 with case-insensitive keys. Keys are the numeric text of each status
        ' value.
        StatusStr = New Collections.Specialized.HybridDictionary(15, True)
        Dim stats() As SMAP6.Base.STATUS = CType(System.Enum.GetValues(GetType(STATUS)), STATUS())
        Dim i As Integer = 0
        For aa As Integer = 0 To stats.Length - 1
            ' Aliased enum members share a value and are skipped, so the counter i only advances
            ' once per distinct value.
            If stats(aa) <> -1 AndAlso Not StatusStr.Contains(CStr(stats(aa))) Then
                StatusStr.Add(CStr(stats(aa)), New StatusML(i))
                i += 1
            End If
        Next
        bInitOK = True
    End Sub
#End Region

#Region " Public shared function "
    Public Shared Function GetStatus(ByVal id_status As SMAP6.Base.STATUS) As String
        If id_status = -1 Then Return lrsNone
        If Not bInitOK Then Init()
        Dim strstt As String = id_status
        Select Case id_status
            ' Statuses 4 to 20 render as status 4's name plus an ordinal, so status 6 becomes
            ' "<name of 4> 3". A value absent from the dictionary returns Nothing.
            Case 4 To 20
                Return DirectCast(StatusStr(CStr(4)), StatusML).GetStatusStr + " " + (id_status - 4 + 1).ToString
            Case Else
                If StatusStr.Contains(strstt) Then
                    Return DirectCast(StatusStr(strstt), statusml).GetStatusStr
                End If
        End Select
    End Function
    Public Shared Function GetStatus(ByVal id_status As SMAP6.Base.STATUS, ByVal lang As Language) As String
        ' This overload shows -1 as Unknown instead of the none text. It also assumes the status
        ' is in the dictionary.
        If id_status = -1 Then id_status = STATUS.Unknown
        If Not bInitOK Then Init()
        Select Case id_status
            Case 4 To 20
                Return DirectCast(StatusStr(CStr(4)), StatusML).GetStatusStr(lang) + " " + (id_status - 4 + 1).ToString
            Case Else
                Dim strstt As String = id_status
                Return DirectCast(StatusStr(strstt), statusml).GetStatusStr(lang)
        End Select
    End Function
    Public Shared Function GetStatusID(ByVal strStatus As String) As Integer
        Dim res As Integer
        If Not bInitOK Then Init()

        ' The first entry in dictionary enumeration order whose names match wins.
        For Each de As DictionaryEntry In StatusStr
            If CType(de.Value, StatusML).Contains(strStatus) Then
                res = CInt(de.Key)
                If res = 4 Then
                    ' For status 4 the ordinal is read from the last two characters, so "<name of
                    ' 4> 3" yields 4 + 3 - 1 = 6. Text that does not parse gives Unknown.
                    Dim strnum As String = Microsoft.VisualBasic.Right(strStatus, 2)
                    Try
                        res += CInt(strnum.Trim) - 1
                    Catch ex As Exception
                        Return STATUS.Unknown
                    End Try
                End If
                Return res
            End If
        Next

        Return STATUS.Unknown
    End Function
    Public Shared Function GetStatusTable() As DSstatus.StatusDataTable
        Dim dt As New DSstatus.StatusDataTable
        Dim i As Integer = 0
        If Not bInitOK Then Init()

        ' Statusy domyslne
        dt.AddStatusRow(-1, String.Format("<{0}>", Singleton(Of LRS).Instance("strStatusAll", "#<strStatusAll>")))
        dt.AddStatusRow(STATUS.Approved, GetStatus(STATUS.Approved))
        dt.AddStatusRow(STATUS.Reviewed, GetStatus(STATUS.Reviewed))
        dt.AddStatusRow(STATUS.Unknown, GetStatus(STATUS.Unknown))
        dt.AddStatusRow(STATUS.NotExists, GetStatus(STATUS.NotExists))

        ' Aliasy przegladow
        For Each stt As String In SMAP6.Base.Settings.ReviewAliases
            ' Review aliases are numbered from 4 upward in the order of ReviewAliases, which
            ' matches the 4-to-20 encoding GetStatus reverses.
            dt.AddStatusRow(CLng(4 + i), stt)
            i += 1
        Next

        Return dt
    End Function
#End Region
End Class
End Namespace
