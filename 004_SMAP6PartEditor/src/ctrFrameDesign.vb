' Edit control that assigns a profile part type to the EditReport being edited. The constructor
' fills the combo with localized type names; these are the keys of an ordered dictionary whose
' values are the codes stored in er.PartType. The check box turns the assignment on or off.
' Checking it selects the existing type or the first one, and unchecking it clears er.PartType.
' Picking an entry writes its code and asks the parent frmMain to load help. SetMode supplies the
' edit mode that UpdateView and the handlers use to decide whether editing is allowed.
Imports System.ComponentModel
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Public Class ctrFrameDesign
    Implements I_EditControl
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        Try
            Singleton(Of LRS).Instance.Load(lrEditBC)
            btnShowHelp.ToolTipText = Singleton(Of LRS).Instance("bpaShowInfo", "#<bpaShowInfo>")
            lblPartType.Text = Singleton(Of LRS).Instance("strPartType", "#<strPartType>") & ":"

            Try
                ' If this call fails, htPartTypes stays Nothing, the loop below throws, and the
                ' outer Catch leaves the combo empty.
                htPartTypes = StdCodeHelper.GetPartTypesByCatalog(CATALOG_ID.PROFILES, True, Singleton(Of LRS).Instance.Language)
            Catch ex As Exception
            End Try

            For Each entry As DictionaryEntry In htPartTypes
                cmbPartType.Items.Add(entry.Key)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Protected WithEvents er As EditReport

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable Property Report() As EditReport Implements I_EditControl.Report
        Get
            Return er
        End Get
        Set(ByVal Value As EditReport)
            er = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by SetMode; only MODIFY or higher lets the user change the type.
    ''' </summary>
    Private em As EDIT_MODE

    Public Overridable Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
        Me.em = em
        ' Frame profile parts cannot toggle the check box, because the assignment is forced on for
        ' them.
        chkEnabled.Enabled = (em >= EDIT_MODE.MODIFY) And (pt <> PART_TYPE.FRAME_PROFILE)
        UpdateView()
    End Sub

    Public Sub UpdateView() Implements I_EditControl.UpdateView

        cmbPartType.Enabled = chkEnabled.Checked And (em >= EDIT_MODE.MODIFY)
        btnShowHelp.Enabled = chkEnabled.Checked

        If er IsNot Nothing Then
            Dim sText As String = StdCodeHelper.GetNodeText(er.PartType, True)
            ' An entry is selected only if its text is in the combo and its type belongs to the
            ' PROFILES catalog. Setting Checked fires CheckedChanged when the value changes, and
            ' that handler can rewrite er.PartType.
            If sText IsNot Nothing AndAlso cmbPartType.Items.Contains(sText) AndAlso StdCodeHelper.GetCatalogFromPartType(er.PartType) = CATALOG_ID.PROFILES Then
                cmbPartType.SelectedItem = sText
                chkEnabled.Checked = True
            Else
                ' Unchecking here, for parts that are not frame profiles, clears er.PartType
                ' through CheckedChanged.
                chkEnabled.Checked = er.ptype = PART_TYPE.FRAME_PROFILE
                cmbPartType.SelectedIndex = -1
            End If
        End If

    End Sub

    Public Event WantFocus()


    Public Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate
        Dim bRet As Boolean = True
        Return bRet
    End Function

    Private htPartTypes As Collections.Specialized.OrderedDictionary


    Private bLoaded As Boolean
    Protected Sub LoadData() Implements I_EditControl.LoadData

        ' Checking is forced only on the first load, so later reloads keep whatever the user
        ' chose.
        If (Not bLoaded) And (er.ptype = PART_TYPE.FRAME_PROFILE) Then chkEnabled.Checked = True

        bLoaded = True

    End Sub


    Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
        Get
            Return True
        End Get
    End Property

    Public Sub SaveData() Implements I_EditControl.SaveData

    End Sub

    Private Sub chkEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnabled.CheckedChanged
        If er IsNot Nothing Then
            cmbPartType.Enabled = chkEnabled.Checked AndAlso Not (em < EDIT_MODE.MODIFY)
            btnShowHelp.Enabled = chkEnabled.Checked
            If chkEnabled.Checked Then
                If Len(er.PartType) > 0 Then
                    Dim sText As String = StdCodeHelper.GetNodeText(er.PartType, True)
                    If sText IsNot Nothing AndAlso htPartTypes.Contains(sText) Then
                        cmbPartType.SelectedItem = StdCodeHelper.GetNodeText(er.PartType, True)
                    Else
                        cmbPartType.SelectedIndex = -1
                    End If
                Else
                    ' With no type yet, the first entry is chosen and its code stored. Changing
                    ' SelectedIndex also fires SelectedIndexChanged, which stores the same code
                    ' and loads help.
                    cmbPartType.SelectedIndex = 0
                    er.PartType = CStr(htPartTypes.Item(cmbPartType.SelectedItem))
                End If
            Else
                cmbPartType.SelectedIndex = -1
                er.PartType = ""
            End If
        End If
    End Sub

    Private Sub cmbPartType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPartType.SelectedIndexChanged
        Try
            ' Index -1 is ignored, so clearing the selection leaves er.PartType and the help
            ' untouched.
            If cmbPartType.SelectedIndex >= 0 Then
                er.PartType = CStr(htPartTypes.Item(cmbPartType.SelectedItem))
                ' The cast requires the control to be hosted on frmMain; if it is not, the
                ' exception is logged.
                Dim frm As frmMain = CType(ParentForm, frmMain)
                frm.xLoadHelp(er.PartType, "frames", True, frm.tabFrameDesign.Text)
            End If
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try

    End Sub


    Private Sub btnShowHelp_Click(sender As Object, e As EventArgs) Handles btnShowHelp.Click
        Try

            Dim frm As frmMain = CType(ParentForm, frmMain)
            ' The help button passes False where a selection change passes True; any exception
            ' here is ignored.
            frm.xLoadHelp(er.PartType, "frames", False, frm.tabFrameDesign.Text)
        Catch ex As Exception

        End Try
    End Sub
End Class
