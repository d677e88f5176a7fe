' Decides which stored path a file being imported should map to, based on the database entries
' that share its file name. The answer "#" means no match or a refusal. The shared State remembers
' "all" answers from the dialogs, so later calls skip asking.
Imports SMAP6.Base
Namespace Document
Public Class SmartLoader
    ''' <summary>
    ''' State takes the value returned by ShowDialog, so these numbers must match the results the
    ''' dialogs return.
    ''' </summary>
    Public Enum smState
        Yes = 6
        YesAll = 1
        nNew = 7
        nNewAll = 5
    End Enum
    Shared m_ICO As Icon
    Shared m_Caption As String
    Public Shared bVisible As Boolean = True
    Public Shared State As smState = smState.Yes
    Public Shared WriteOnly Property ICO As Icon
        Set(ByVal value As Icon)
            m_ICO = value
        End Set
    End Property

    Public Shared WriteOnly Property Caption As String
        Set(ByVal capt As String)
            m_Caption = capt
        End Set
    End Property

    ''' <summary>
    ''' When bVisible is False, State is forced to YesAll, so the first match is returned without a
    ''' dialog. One match prompts a yes/no question, and several matches let the user pick from a
    ''' list. An nNewAll answer makes every later call return "#" until State is reset.
    ''' </summary>
    Public Shared Function GetPath(ByVal FILEPATH As String) As String
        If Not bVisible Then State = smState.YesAll
        Dim tmp As DataSet = DB.DBDoc.im_IsParentIN(FileServer.GetFileName(FILEPATH))
        If tmp Is Nothing OrElse tmp.Tables(0).Rows.Count = 0 Then
            Return "#"
        ElseIf tmp.Tables(0).Rows.Count = 1 Then
            If State = smState.nNewAll Then
                Return "#"
            ElseIf State = smState.YesAll Then
                Return tmp.Tables(0).Rows(0).Item(0)
            End If
            Dim q As New frmQuestion(m_ICO, m_Caption)
            q._SetValues(FILEPATH)
            State = q.ShowDialog
            If State = smState.Yes Or State = smState.YesAll Then
                Return tmp.Tables(0).Rows(0).Item(0)
            Else
                Return "#"
            End If
        Else
            If State = smState.nNewAll Then
                Return "#"
            ElseIf Not bVisible Or State = smState.YesAll Then
                Return tmp.Tables(0).Rows(0).Item(0)
            End If
            Dim f As New frmSmartImp(m_ICO, m_Caption)
            f._SetValues(FILEPATH)
            Dim i As Integer
            For i = 0 To tmp.Tables(0).Rows.Count - 1
                f.lbFiles.Items.Add(CStr(tmp.Tables(0).Rows(i).Item(0)))
            Next
            f.lbFiles.SelectedIndex = 0
            State = f.ShowDialog
            If State = smState.Yes Or State = smState.YesAll Then
                Return f.lbFiles.SelectedItem
            Else
                Return "#"
            End If
        End If
    End Function

End Class
End Namespace
