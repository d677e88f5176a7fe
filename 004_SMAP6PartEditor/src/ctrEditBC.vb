' Edits the optional BC stream section of a part report through a check box, a class combo and
' part-type combos, and writes the result back into the shared EditReport er. The host assigns
' Report, then calls SetMode and LoadData, and LoadData fills the controls only once per assigned
' report. The user's choices flow through the change handlers into er.bc and er.PartType. A part
' type is a dotted code built from up to three combo selections. The flags bCodeChange and
' bBCSelecting stop the handlers from reacting to changes the code makes itself.
Imports AlleVia.Base
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Public Class ctrEditBC
    Implements I_EditControl

#Region " Controls "

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Try
            ' Loads the localized texts for the controls under lrEditBC before the tool tip and
            ' label texts below are read from the same resource set.
            Singleton(Of LRS).Instance.Load(lrEditBC)

            btnShowHelp.ToolTipText = Singleton(Of LRS).Instance("bpaShowInfo", "#<bpaShowInfo>")
            lblPartType.Text = Singleton(Of LRS).Instance("strPartType", "#<strPartType>") & ":"

            Dim i As Integer
            ' The combo is filled in AllClasses order, so a combo index i stands for
            ' AllClasses(i). UpdateView, UpdatePTs and the class change handler all depend on that
            ' mapping.
            For i = 0 To BCStream.AllClasses.Length - 1
                cmbBCType.Items.Add(BCStream.ClassToString(BCStream.AllClasses(i)))
            Next
            cmbBCType.SelectedIndex = 0

        Catch ex As Exception
        End Try
    End Sub

#End Region

    Protected WithEvents er As EditReport
    <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)>
    Public Overridable Property Report As EditReport Implements I_EditControl.Report
        Get
            Return er
        End Get
        Set(value As EditReport)
            er = value
            fxgBC.Report = value
            ' Clearing bLoaded makes the next LoadData call refill the controls from the new
            ' report instead of keeping the old state.
            bLoaded = False
        End Set
    End Property

    Private em As EDIT_MODE
    ''' <summary>
    ''' em must be stored before UpdateView runs, because every Enabled rule there compares against
    ''' it.
    ''' </summary>
    Public Overridable Sub SetMode(em As EDIT_MODE, pt As PART_TYPE) Implements I_EditControl.SetMode
        Me.em = em
        UpdateView()
        fxgBC.SetMode(em, pt)
    End Sub

    Public Sub UpdateView() Implements I_EditControl.UpdateView
        ' The enum is compared by order, so any mode at or above CORRECT allows editing. For a
        ' fastener system the box is locked, since LoadData forces it checked.
        chkBC.Enabled = (em >= EDIT_MODE.CORRECT) AndAlso (er.ptype <> PART_TYPE.FASTENER_SYSTEM)
        cmbBCType.Enabled = chkBC.Checked And em >= EDIT_MODE.CORRECT
        cmbPartType.Enabled = chkBC.Checked And em >= EDIT_MODE.CORRECT
        tlpPartType.Enabled = chkBC.Checked And em >= EDIT_MODE.CORRECT

        fxgBC.Enabled = chkBC.Checked And em >= EDIT_MODE.CORRECT
        btnShowHelp.Enabled = chkBC.Checked

        fxgBC.UpdateView()

        If Not er Is Nothing AndAlso Not er.bc Is Nothing Then

            Select Case BCStream.AllClasses(cmbBCType.SelectedIndex)
                Case BCStream.BC_CLASS.SCREW, BCStream.BC_CLASS.BOLT
                    Dim s As String() = er.PartType.Split(".")
                    If s.Length = 4 AndAlso s(0) = "11" Then
                        Try
                            cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("A." & s(1), False)
                            cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("B." & s(2), False)
                            cmbPT3.SelectedItem = StdCodeHelper.GetNodeText("C." & s(3), False)
                        Catch ex As Exception
                            cmbPT1.SelectedIndex = -1
                            cmbPT2.SelectedIndex = -1
                            cmbPT3.SelectedIndex = -1
                        End Try
                    Else
                        cmbPT1.SelectedIndex = -1
                        cmbPT2.SelectedIndex = -1
                        cmbPT3.SelectedIndex = -1
                    End If
                Case BCStream.BC_CLASS.WASHER
                    Dim s As String() = er.PartType.Split(".")
                    If s.Length = 4 AndAlso s(0) = "12" Then
                        Try
                            cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("A." & s(1), False)
                            cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("B." & s(2), False)
                            cmbPT3.SelectedItem = StdCodeHelper.GetNodeText("C." & s(3), False)
                        Catch ex As Exception
                            cmbPT1.SelectedIndex = -1
                            cmbPT2.SelectedIndex = -1
                            cmbPT3.SelectedIndex = -1
                        End Try
                    Else
                        cmbPT1.SelectedIndex = -1
                        cmbPT2.SelectedIndex = -1
                        cmbPT3.SelectedIndex = -1
                    End If
                ' A nut code has three segments and only two combos, so "13.5.6" selects "M.5" and
                ' "N.6". cmbPT3 is cleared first because it is hidden for this class.
                Case BCStream.BC_CLASS.NUT
                    cmbPT3.SelectedIndex = -1
                    Dim s As String() = er.PartType.Split(".")
                    If s.Length = 3 AndAlso s(0) = "13" Then
                        Try
                            cmbPT1.SelectedItem = StdCodeHelper.GetNodeText("M." & s(1), False)
                            cmbPT2.SelectedItem = StdCodeHelper.GetNodeText("N." & s(2), False)
                        Catch ex As Exception
                            cmbPT1.SelectedIndex = -1
                            cmbPT2.SelectedIndex = -1
                        End Try
                    Else
                        cmbPT1.SelectedIndex = -1
                        cmbPT2.SelectedIndex = -1
                    End If
                Case BCStream.BC_CLASS.GENERIC
                    ' A generic part type is looked up as a whole code instead of being split. The
                    ' text is selected only if the list already holds it.
                    Dim s As String = StdCodeHelper.GetNodeText(er.PartType, False)
                    If Not s Is Nothing AndAlso cmbPartType.Items.Contains(s) Then
                        cmbPartType.SelectedItem = s
                    Else
                        cmbPartType.SelectedIndex = -1
                    End If
            End Select
        End If
    End Sub

    Public Event WantFocus()
    ''' <summary>
    ''' Fails only when the box is checked but no class is chosen. It then shows the message as a
    ''' dialog and raises WantFocus so the host can bring this control forward.
    ''' </summary>
    Public Overloads Function Validate(val As PART_TYPE, lm As LogMan) As Boolean Implements I_EditControl.Validate
        If chkBC.Checked And cmbBCType.SelectedIndex < 0 Then
            lm.Log(Singleton(Of LRS).Instance("peSelectBCType", "#<peSelectBCType>"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, LogMan.LOG_MODE.DLG, Nothing)
            RaiseEvent WantFocus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' bLoaded limits LoadData to once per Report. bCodeChange silences the check box and class
    ''' handlers completely. bBCSelecting lets the class handler record the new index without asking
    ''' or reloading.
    ''' </summary>
    Dim bLoaded As Boolean = False, bCodeChange As Boolean = False, bBCSelecting As Boolean = False

    Protected Sub LoadData() Implements I_EditControl.LoadData
        If Not bLoaded Then

            bCodeChange = True
            If er.bc Is Nothing Then
                ' bCodeChange is cleared before the box is checked, so chkBC_CheckedChanged runs
                ' and creates a new SCREW stream. A fastener system therefore always ends up with
                ' a BC stream.
                If er.ptype = PART_TYPE.FASTENER_SYSTEM Then
                    bCodeChange = False
                    chkBC.Checked = True
                Else
                    chkBC.Checked = False
                    cmbBCType.SelectedIndex = -1
                    nBCPrevSel = -1
                End If
            Else
                chkBC.Checked = True
                ' The class is selected by its display name. nBCPrevSel records the index so that
                ' a later change by the user asks for confirmation.
                cmbBCType.SelectedItem = er.bc.bcClassName
                UpdatePTView(er.bc.bcClass)
                nBCPrevSel = cmbBCType.SelectedIndex
            End If

            fxgBC.LoadData()
            UpdateView()
            bCodeChange = False
            bLoaded = True
        End If
    End Sub

    Public ReadOnly Property WantSwitchReload As Boolean Implements I_EditControl.WantSwitchReload
        Get
            ' Always requests a reload when the host switches to this control.
            Return True
        End Get
    End Property

    Public Sub SaveData() Implements I_EditControl.SaveData
        ' A checked box with no class is unchecked silently, because bCodeChange stops the handler
        ' from prompting or touching er.bc.
        If chkBC.Checked And cmbBCType.SelectedIndex < 0 Then
            bCodeChange = True
            chkBC.Checked = False
            bCodeChange = False
        End If
    End Sub

    Private Sub chkBC_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBC.CheckedChanged
        If bCodeChange Or er Is Nothing Then Exit Sub

        ' Checking the box creates a stream only when none exists. It starts as SCREW with the
        ' first combo entry, and bBCSelecting lets the class handler just record index 0.
        If chkBC.Checked Then
            If er.bc Is Nothing Then
                er.bc = New BCStream
                er.LoadBC(BCStream.BC_CLASS.SCREW)
                bBCSelecting = True
                cmbBCType.SelectedIndex = 0
                bBCSelecting = False
                UpdatePTView(BCStream.BC_CLASS.SCREW)
                LoadHelp(True)
            End If
        Else
            If Not er.bc Is Nothing Then
                ' Asks for confirmation only when a class was chosen. Answering No re-checks the
                ' box, which runs this handler again, but it does nothing because er.bc still
                ' exists.
                If cmbBCType.SelectedIndex >= 0 Then
                    If MsgBox(Singleton(Of LRS).Instance("peConfirmRemoveBCStream", "#<peConfirmRemoveBCStream>"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, LogMan.strApp) <> MsgBoxResult.Yes Then
                        chkBC.Checked = True
                        Exit Sub
                    End If
                End If
                er.bc = Nothing
                er.LoadBC(BCStream.BC_CLASS.EMPTY)
                bBCSelecting = True
                cmbBCType.SelectedIndex = -1
                bBCSelecting = False
                cmbPartType.SelectedIndex = -1
                cmbPT1.SelectedIndex = -1
                cmbPT2.SelectedIndex = -1
                cmbPT3.SelectedIndex = -1
            End If
        End If
        UpdateView()
    End Sub

    ''' <summary>
    ''' Index of the last accepted class. It is used to detect a real change and to restore the old
    ''' selection when the user declines.
    ''' </summary>
    Dim nBCPrevSel As Integer = -1
    Private Sub cmbBCType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbBCType.SelectedIndexChanged
        If bCodeChange Or er Is Nothing Then Exit Sub

        ' While hidden, or during a change made by the code, the new index is only recorded, so no
        ' prompt appears and nothing is reloaded.
        If bBCSelecting Or Not Visible Then
            nBCPrevSel = cmbBCType.SelectedIndex
            Exit Sub
        End If

        If nBCPrevSel <> cmbBCType.SelectedIndex Then
            Try
                With er

                    If nBCPrevSel > -1 Then
                        If MsgBox(Singleton(Of LRS).Instance("peConfirmChangeBCStream", "#<peConfirmChangeBCStream>"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, LogMan.strApp) <> MsgBoxResult.Yes Then
                            ' Restoring the old index would fire this handler again, so
                            ' bBCSelecting turns that second call into a plain bookkeeping update.
                            bBCSelecting = True
                            cmbBCType.SelectedIndex = nBCPrevSel
                            bBCSelecting = False
                            Exit Sub
                        End If
                    End If

                    Dim bcc As BCStream.BC_CLASS = BCStream.AllClasses(cmbBCType.SelectedIndex)

                    ' The stream is reloaded for the new class first, then the part-type lists are
                    ' rebuilt, and after that the grid reloads from the updated report.
                    .LoadBC(bcc)
                    UpdatePTView(bcc)
                End With

                fxgBC.LoadData()
                nBCPrevSel = cmbBCType.SelectedIndex
                UpdateView()
                LoadHelp(True)

            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each dictionary maps a display text, which is the combo item, to its stored code. Lookups
    ''' with the selected item as key depend on the combos being filled from these same
    ''' dictionaries.
    ''' </summary>
    Dim htPartTypes As Collections.Specialized.OrderedDictionary
    Dim htPT1 As Collections.Specialized.OrderedDictionary
    Dim htPT2 As Collections.Specialized.OrderedDictionary
    Dim htPT3 As Collections.Specialized.OrderedDictionary

    ''' <summary>
    ''' Screw, washer and bolt use three combos built from top codes A, B and C. A nut uses two, M
    ''' and N. Generic uses a single list under "14". The first entry of each A/B/C/M/N list is
    ''' removed before the combo is filled.
    ''' </summary>
    Private Sub UpdatePTView(bcc As BCStream.BC_CLASS)
        Select Case bcc
            Case BCStream.BC_CLASS.SCREW, BCStream.BC_CLASS.WASHER, BCStream.BC_CLASS.BOLT
                tlpPartType.Visible = True
                cmbPartType.Visible = False
                cmbPT3.Enabled = True

                cmbPT3.Visible = True
                lblDot2.Visible = True

                htPT1 = StdCodeHelper.GetPartTypesByTopCode("A", False, Singleton(Of LRS).Instance.Language)
                htPT1.RemoveAt(0)
                cmbPT1.Items.Clear()
                Dim de As Collections.IDictionaryEnumerator = htPT1.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPT1.Items.Add(de1.Key)
                End While

                htPT2 = StdCodeHelper.GetPartTypesByTopCode("B", False, Singleton(Of LRS).Instance.Language)
                htPT2.RemoveAt(0)
                cmbPT2.Items.Clear()
                de = htPT2.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPT2.Items.Add(de1.Key)
                End While

                htPT3 = StdCodeHelper.GetPartTypesByTopCode("C", False, Singleton(Of LRS).Instance.Language)
                htPT3.RemoveAt(0)
                cmbPT3.Items.Clear()
                de = htPT3.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPT3.Items.Add(de1.Key)
                End While

                ' When no part type is set, the first entries are selected. Each selection fires
                ' UpdatePTs, which exits early until every needed combo has an entry, and then
                ' writes the composed code to er.PartType.
                If Len(er.PartType) = 0 Then
                    cmbPT1.SelectedIndex = 0
                    cmbPT2.SelectedIndex = 0
                    cmbPT3.SelectedIndex = 0
                End If

            Case BCStream.BC_CLASS.NUT
                tlpPartType.Visible = True
                cmbPartType.Visible = False
                cmbPT3.Enabled = False

                cmbPT3.Visible = False
                lblDot2.Visible = False

                htPT1 = StdCodeHelper.GetPartTypesByTopCode("M", False, Singleton(Of LRS).Instance.Language)
                htPT1.RemoveAt(0)
                cmbPT1.Items.Clear()
                Dim de As Collections.IDictionaryEnumerator = htPT1.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPT1.Items.Add(de1.Key)
                End While

                htPT2 = StdCodeHelper.GetPartTypesByTopCode("N", False, Singleton(Of LRS).Instance.Language)
                htPT2.RemoveAt(0)
                cmbPT2.Items.Clear()
                de = htPT2.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPT2.Items.Add(de1.Key)
                End While

                cmbPT3.Items.Clear()

                If Len(er.PartType) = 0 Then
                    cmbPT1.SelectedIndex = 0
                    cmbPT2.SelectedIndex = 0
                End If

            Case BCStream.BC_CLASS.GENERIC
                tlpPartType.Visible = False
                cmbPartType.Visible = True
                htPartTypes = StdCodeHelper.GetPartTypesByTopCode("14", False, Singleton(Of LRS).Instance.Language)
                cmbPartType.Items.Clear()
                Dim de As Collections.IDictionaryEnumerator = htPartTypes.GetEnumerator
                While de.MoveNext
                    Dim de1 As Collections.DictionaryEntry = de.Current
                    cmbPartType.Items.Add(de1.Key)
                End While

                ' Selecting the first entry fires cmbPartType_SelectedIndexChanged, which stores
                ' that entry's code as the part type.
                If Not er.PartType Is Nothing AndAlso er.PartType.StartsWith("14") Then
                    cmbPartType.SelectedItem = StdCodeHelper.GetNodeText(er.PartType, False)
                Else
                    cmbPartType.SelectedIndex = 0
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The picture name is chosen by the combo position, and the host form receives the current
    ''' part type and the tab caption. With bUpdateOnly True the help is refreshed, while False is
    ''' passed when the user asks for it explicitly.
    ''' </summary>
    Private Sub LoadHelp(bUpdateOnly As Boolean)
        If cmbBCType.SelectedIndex >= 0 Then
            Dim frm As frmMain = Me.ParentForm
            frm.xLoadHelp(er.PartType, ctrEditBC.strPicNames(cmbBCType.SelectedIndex), bUpdateOnly, frm.tabBC.Text)
        End If
    End Sub
    ''' <summary>
    ''' Indexed by the class combo position, so its order follows the order of AllClasses.
    ''' </summary>
    Private Shared strPicNames As String() = {"bc_screws", "bc_screws", "bc_washers", "bc_nuts"}

    Private Sub btnShowHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnShowHelp.Click
        Try
            LoadHelp(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the code mapped to the chosen text, not the text itself.
    ''' </summary>
    Private Sub cmbPartType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPartType.SelectedIndexChanged
        Try
            If cmbPartType.SelectedIndex >= 0 Then
                er.PartType = htPartTypes(cmbPartType.SelectedItem)
                LoadHelp(True)
            End If
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the stored code for the selected text of combo 1, 2 or 3 and passes it through
    ''' GetNodeEnd. The result becomes one dotted segment of the part type. Any other index returns
    ''' "0".
    ''' </summary>
    Private Function GetSelCode(ci As Integer) As String
        Select Case ci
            Case 1
                Return StdCodeHelper.GetNodeEnd(htPT1(cmbPT1.SelectedItem))
            Case 2
                Return StdCodeHelper.GetNodeEnd(htPT2(cmbPT2.SelectedItem))
            Case 3
                Return StdCodeHelper.GetNodeEnd(htPT3(cmbPT3.SelectedItem))
            Case Else
                Return "0"
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds er.PartType from the combos. It leaves the value unchanged while a needed combo has
    ''' no selection, which happens while the lists are being refilled.
    ''' </summary>
    Private Sub UpdatePTs()
        Try
            If er Is Nothing Or cmbBCType.SelectedIndex < 0 Then Exit Sub

            Dim s As String = ""

            Select Case BCStream.AllClasses(cmbBCType.SelectedIndex)
                Case BCStream.BC_CLASS.SCREW, BCStream.BC_CLASS.BOLT
                    If cmbPT1.SelectedIndex < 0 Or cmbPT2.SelectedIndex < 0 Or cmbPT3.SelectedIndex < 0 Then Exit Sub
                    s = "11." & GetSelCode(1) & "." & GetSelCode(2) & "." & GetSelCode(3)
                Case BCStream.BC_CLASS.WASHER
                    If cmbPT1.SelectedIndex < 0 Or cmbPT2.SelectedIndex < 0 Or cmbPT3.SelectedIndex < 0 Then Exit Sub
                    s = "12." & GetSelCode(1) & "." & GetSelCode(2) & "." & GetSelCode(3)
                Case BCStream.BC_CLASS.NUT
                    If cmbPT1.SelectedIndex < 0 Or cmbPT2.SelectedIndex < 0 Then Exit Sub
                    ' A nut has only two segments, so its code has the form "13.x.y".
                    s = "13." & GetSelCode(1) & "." & GetSelCode(2)
            End Select

            er.PartType = s
            LoadHelp(True)

        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub cmbPT1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPT1.SelectedIndexChanged
        ' Each of the three part-type combos rebuilds the full code from all of them, so it does
        ' not matter which one changed.
        UpdatePTs()
    End Sub

    Private Sub cmbPT2_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPT2.SelectedIndexChanged
        UpdatePTs()
    End Sub

    Private Sub cmbPT3_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPT3.SelectedIndexChanged
        UpdatePTs()
    End Sub
End Class
