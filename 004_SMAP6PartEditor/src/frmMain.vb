' Shows an EditReport in a Windows Forms editor window, using tabs, menus and a toolbar, and
' implements I_EditControl for its host. The host assigns Report, which hooks HeaderChanged to
' LoadData, and calls SetMode with an edit mode and a part type; these decide which commands are
' enabled and which part-specific tabs remain. Menu and toolbar commands go through small
' x-prefixed helpers that first select the relevant tab and then hand off to a child grid or
' header control. Changing tabs calls er.Switch with the tab's name and then er.UpdateView. A
' separate HelpForm is placed next to the window and brought forward whenever the window gets
' focus.
Imports SMAP6.Utilities
Imports SMAP6.Base
Imports System.ComponentModel
Imports AlleVia.Common
Imports AlleVia.Common.Streams


Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements I_EditControl

    ''' <summary>
    ''' Width and height are captured in the constructor after FormSet.GetSet and applied again in
    ''' Load after FormSet.GetFormLocation, so the size from construction time overrides whatever
    ''' the location call leaves.
    ''' </summary>
    Private fw As Integer, fh As Integer

    ''' <summary>
    ''' Replaced in the constructor by the form's Text; LoadData later builds the title as this
    ''' caption, " - ", and the report's display path.
    ''' </summary>
    Dim strFormCaption As String = "Standard Parts PartEditor"

    ''' <summary>
    ''' Declared WithEvents so the PropItemError and PropItemOK handlers below follow whichever
    ''' report is assigned.
    ''' </summary>
    Protected WithEvents er As EditReport

    ''' <summary>
    ''' Always compared with &gt;=, so the order of EDIT_MODE values matters: each higher mode
    ''' unlocks more commands.
    ''' </summary>
    Private em As EDIT_MODE

    Private frmAbout As SMAP6.Controls.frmAbout
    Private pHelp As SMAP6.Utilities.Help

    ''' <summary>
    ''' Screen margin in pixels that xLoadHelp requires on a side before placing the help window
    ''' there.
    ''' </summary>
    Private Const minHelpSize As Integer = 250

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        mnuMain.Name = "mnuMain"
        ' Resources must be loaded before the localized lookup for btnHelp below.
        Singleton(Of LRS).Instance.Load(lrMain)
        ' Read after the resource load, so any change that load makes to Text becomes the base
        ' caption.
        strFormCaption = Text
        btnHelp.Text = Singleton(Of LRS).Instance("btnHelp", "#<btnHelp>")
        ' Combo items are added in the same order as Settings.SupportedLanguages;
        ' btnRemoveLang_Click depends on this by using SelectedIndex directly as an index into
        ' that list.
        For i As Integer = 0 To Settings.SupportedLanguages.Count - 1
            cmbLanguage.Items.Add(Core.LangToString(Settings.SupportedLanguages(i)))
        Next
        ' If selecting the database language throws, the first language is selected instead; an
        ' empty list leaves nothing selected.
        Try
            cmbLanguage.SelectedItem = Core.LangToString(Core.DbLanguage)
        Catch ex As Exception
            If cmbLanguage.Items.Count > 0 Then cmbLanguage.SelectedIndex = 0
        End Try
        ' These two pages are removed for good; nothing in this form adds them back.
        tabMain.TabPages.Remove(tabDoc)
        tabMain.TabPages.Remove(tabPropItem)
        FormSet.GetSet(Me, "PartEditor")
        fw = Me.Width
        fh = Me.Height
        ' Only the tab header height is scaled. For example, a height of 20 with a screen ratio of
        ' 1.5 becomes 30, and the width stays the same.
        If Core.BigFontsEnabled() Then
            tabMain.ItemSize = New System.Drawing.Size(tabMain.ItemSize.Width, CInt(tabMain.ItemSize.Height * Core.GetScreenRatioY()))
        End If
    End Sub

#Region "Exported properties"

    Friend frmHelp As HelpForm
    Private bCodeChange As Boolean = False

    Public Property Report() As EditReport Implements I_EditControl.Report
        Get
            Return er
        End Get
        Set(ByVal Value As EditReport)
            ' Each assignment adds a HeaderChanged handler to the new report. The WithEvents
            ' declaration separately rewires the PropItem events.
            er = Value
            AddHandler er.HeaderChanged, AddressOf LoadData
        End Set
    End Property

    ''' <summary>
    ''' Enables commands by mode threshold. The delete commands and add-characteristic start
    ''' disabled; later, selection events and UpdateView enable them when the mode and state allow
    ''' it.
    ''' </summary>
    Public Sub SetMode(ByVal em As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
        Try
            mnuPropSync.Enabled = em >= EDIT_MODE.EDIT_SMAP_NOCHAR
            mnuCat.Enabled = em >= EDIT_MODE.EDIT_ALL
            mnuAddCustom.Enabled = em >= EDIT_MODE.EDIT_NONGEN
            mnuDeleteCustom.Enabled = False
            mnuAddChar.Enabled = False
            mnuDeleteChar.Enabled = False

            tlbPropSync.Enabled = em >= EDIT_MODE.EDIT_SMAP_NOCHAR
            tlbCat.Enabled = em >= EDIT_MODE.EDIT_ALL
            tlbAddCustom.Enabled = em >= EDIT_MODE.EDIT_NONGEN
            tlbDeleteCustom.Enabled = False
            tlbAddChar.Enabled = False
            tlbDeleteChar.Enabled = False

        Catch ex As Exception

        End Try

        ' The parameter hides the field, so Me is needed here to store the mode that UpdateView
        ' and the selection handlers read.
        Me.em = em
        ' Modes not listed here, such as EDIT_VIS_NAV_ONLY, keep the current tab selection.
        Select Case em
            Case EDIT_MODE.READ_ONLY, EDIT_MODE.EDIT_NONGEN, EDIT_MODE.EDIT_FILEPROPS
                tabMain.SelectedTab = tabFile
            Case EDIT_MODE.EDIT_SMAP_NOCHAR, EDIT_MODE.EDIT_ALL
                tabMain.SelectedTab = tabSMAPInfo
        End Select
        ' PART_TYPE is tested as flags: a tab stays only when all bits of its flag are set.
        ' Removal is one-way, so a later call with a broader part type does not bring the tab
        ' back.
        If (pt And PART_TYPE.FASTENER_SYSTEM) <> PART_TYPE.FASTENER_SYSTEM Then
            If tabMain.TabPages.Contains(tabBC) Then
                tabMain.TabPages.Remove(tabBC)
            End If
        End If
        If (pt And PART_TYPE.PIPING) <> PART_TYPE.PIPING Then
            If tabMain.TabPages.Contains(tabPiping) Then
                tabMain.TabPages.Remove(tabPiping)
            End If
        End If
        If (pt And PART_TYPE.FRAME_PROFILE) <> PART_TYPE.FRAME_PROFILE Then
            If tabMain.TabPages.Contains(tabFrameDesign) Then
                tabMain.TabPages.Remove(tabFrameDesign)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The language combo stays disabled in both branches and only shows the loaded language.
    ''' Removing a language needs EDIT_ALL, a language other than the default, and a language the
    ''' loaded data actually contains.
    ''' </summary>
    Private Sub UpdateView() Implements I_EditControl.UpdateView
        Me.Refresh()
        If Not er Is Nothing AndAlso Not er.ss Is Nothing Then
            cmbLanguage.Enabled = False
            cmbLanguage.SelectedItem = Core.LangToString(er.ss.nLangID)
            btnRemoveLang.Enabled = (em >= EDIT_MODE.EDIT_ALL) And (er.ss.nLangID <> Settings.DefaultLanguage) And er.ss.HasLang(er.ss.nLangID)
            mnuVisNav.Enabled = em >= EDIT_MODE.EDIT_VIS_NAV_ONLY
            tlbVisNav.Enabled = em >= EDIT_MODE.EDIT_VIS_NAV_ONLY
            mnuAddChar.Enabled = em >= EDIT_MODE.EDIT_VIS_NAV_ONLY
            tlbAddChar.Enabled = em >= EDIT_MODE.EDIT_VIS_NAV_ONLY
            chkCheckVersion.Enabled = em >= EDIT_MODE.EDIT_VIS_NAV_ONLY
        Else
            cmbLanguage.Enabled = False
            ' An index of -1 clears the shown language when no report data is loaded.
            cmbLanguage.SelectedIndex = -1
            btnRemoveLang.Enabled = False
            mnuVisNav.Enabled = False
            tlbVisNav.Enabled = False
            mnuAddChar.Enabled = False
            tlbAddChar.Enabled = False
            chkCheckVersion.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Always reports success and ignores both arguments; the real check happens in the
    ''' parameterless overload when the form closes.
    ''' </summary>
    Public Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate
        Return True
    End Function

#End Region

    ''' <summary>
    ''' On invalid data the user is asked. Any answer other than No returns False, which keeps the
    ''' form open. No sets DialogResult to Cancel and returns True, so the form closes without OK.
    ''' </summary>
    Public Function Validate() As Boolean
        If (Not er.Validate()) Then
            If (MsgBox(Singleton(Of LRS).Instance("peInvalidData", "#<peInvalidData>"), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, LogMan.strApp) <> MsgBoxResult.No) Then
                Return False
            Else
                DialogResult = DialogResult.Cancel
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' er must already be assigned; er.ss may be Nothing, in which case only the caption is
    ''' updated.
    ''' </summary>
    Public Sub LoadData() Implements I_EditControl.LoadData
        If (Not er.ss Is Nothing) Then
            cmbLanguage.SelectedItem = Core.LangToString(er.ss.nLangID)
        End If

        Me.Text = strFormCaption & " - " & er.strDisplayPath
    End Sub

    Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
        Get
            Return False
        End Get
    End Property

    Public Sub SaveData() Implements I_EditControl.SaveData
    End Sub
    ''' <summary>
    ''' Each helper selects the owning tab first, so the grid or header it acts on is visible before
    ''' the action runs.
    ''' </summary>
    Private Sub xAddCustom()
        tabMain.SelectedTab = tabFile
        fxgFileProps.AddCustom()
    End Sub
    Private Sub xDelCustom()
        tabMain.SelectedTab = tabFile
        fxgFileProps.DelCustom()
    End Sub
    Private Sub xAddChar()
        tabMain.SelectedTab = tabSMAPInfo
        fxgChars.AddChar()
    End Sub
    Private Sub xDelChar()
        tabMain.SelectedTab = tabSMAPInfo
        fxgChars.DelChar()
    End Sub
    Private Sub xSelectCat()
        tabMain.SelectedTab = tabSMAPInfo
        ctrEditHeader.SelectCat()
    End Sub
    Private Sub xSelectVisNav()
        tabMain.SelectedTab = tabSMAPInfo
        ctrEditHeader.SelectVisNav()
    End Sub

    Private Sub xAbout()
        Try
            ' Created once with the license from PartEditorApp and reused on later calls.
            If frmAbout Is Nothing Then frmAbout = New SMAP6.Controls.frmAbout(Me.Icon, "", "PartEditor", "", PartEditorApp.lic)
            frmAbout.ShowDialog()
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub xHelp()
        Try
            ' The help object is created on first use and opens the fixed page PE_PartEditor.htm.
            If pHelp Is Nothing Then pHelp = New SMAP6.Utilities.Help()
            pHelp.ShowHelp(Me, "PE_PartEditor.htm")
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub
    Private Sub xPropSync()
        Try
            tabMain.SelectedTab = tabFile
            er.SyncFileProps()
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' With bUpdateOnly set, the call only refreshes a help window that already exists and is
    ''' visible; otherwise it creates the window if needed and shows it.
    ''' </summary>
    Friend Sub xLoadHelp(ByVal partType As String, ByVal defResName As String, ByVal bUpdateOnly As Boolean, ByVal desc As String)
        Try
            If Me.frmHelp Is Nothing Then
                If bUpdateOnly Then
                    Return
                Else
                    Me.frmHelp = New HelpForm
                    Me.frmHelp.Owner = Me
                End If
            Else
                If Me.frmHelp.Visible = True Then
                    Me.frmHelp.Activate()
                ElseIf bUpdateOnly Then
                    Return
                End If
            End If
            Me.frmHelp.LoadPicture(partType, defResName, Singleton(Of LRS).Instance("strType", "Details"))
            Me.frmHelp.Visible = True
            ' Placement is only adjusted when the window is in Normal state. The right side is
            ' tried first, then the left, then below; if none fits, the help window keeps its
            ' position. For example, on a 1920-pixel-wide screen with Me.Right at 1600, 1600 <
            ' 1670, so Left becomes 1601.
            If Me.WindowState = FormWindowState.Normal Then
                If (Me.Right < Screen.PrimaryScreen.Bounds.Width - minHelpSize) Then
                    frmHelp.Top = Me.Top
                    frmHelp.Left = Me.Right + 1
                ElseIf (Me.Left > minHelpSize) Then
                    frmHelp.Top = Me.Top
                    frmHelp.Left = Me.Left - frmHelp.Width
                ElseIf (Me.Bottom < Screen.PrimaryScreen.Bounds.Height - minHelpSize) Then
                    frmHelp.Top = Me.Bottom + 1
                    frmHelp.Left = Me.Left
                End If
            End If
            ' TopMost is False, so the help window does not stay above other applications.
            ' Me.Activate then returns focus to the editor.
            frmHelp.TopLevel = True
            frmHelp.TopMost = False
            Me.Activate()
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub frmMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Keeps an open help window visible above the editor whenever the editor gets focus.
        If Not Me.frmHelp Is Nothing AndAlso Me.frmHelp.Visible Then Me.frmHelp.BringToFront()
    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' er must be assigned before the form is shown, because er.ptype is read here without a null
    ''' check.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormSet.GetFormLocation(Me, "PartEditor")
        Me.Height = fh
        Me.Width = fw

        ' When several flags are set, piping takes priority over fastener, and fastener over frame
        ' profile. Selecting a tab raises SelectedIndexChanged, which calls er.Switch.
        If er.ptype <> PART_TYPE.ANY Then
            If (er.ptype And PART_TYPE.PIPING) = PART_TYPE.PIPING Then
                tabMain.SelectedTab = tabPiping
            ElseIf (er.ptype And PART_TYPE.FASTENER_SYSTEM) = PART_TYPE.FASTENER_SYSTEM Then
                tabMain.SelectedTab = tabBC
            ElseIf (er.ptype And PART_TYPE.FRAME_PROFILE) = PART_TYPE.FRAME_PROFILE Then
                tabMain.SelectedTab = tabFrameDesign
            End If
        End If
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Validation only runs for an OK close; other closes save the form settings without
        ' checking.
        If Me.DialogResult = DialogResult.OK Then
            If Not Validate() Then
                e.Cancel = True
                Return
            End If
        End If
        FormSet.SaveSet(Me, "PartEditor")
    End Sub

    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Not er Is Nothing Then
            er.UpdateView()
        End If
    End Sub

    Private Sub tabMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        If Not er Is Nothing Then
            ' The report is switched by the tab's Name, so renaming a tab page changes what
            ' er.Switch receives. Help is hidden because it belongs to the previous tab.
            er.Switch(tabMain.SelectedTab.Name)
            er.UpdateView()
            If Not frmHelp Is Nothing Then
                frmHelp.Hide()
            End If
        End If
    End Sub

    Private Sub tlbMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbMain.ButtonClick
        Try
            ' Buttons are matched by position; indices 1, 4 and 7 do nothing here.
            Select Case tlbMain.Buttons.IndexOf(e.Button)
                Case 0
                    xPropSync()
                Case 2
                    xAddCustom()
                Case 3
                    xDelCustom()
                Case 5
                    xAddChar()
                Case 6
                    xDelChar()
                Case 8
                    xSelectCat()
                Case 9
                    xSelectVisNav()
            End Select
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        xAbout()
    End Sub

    Private Sub mnuSubHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSubHelp.Click
        xHelp()
    End Sub

    Private Sub mnuSelectCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCat.Click
        xSelectCat()
    End Sub

    Private Sub mnuDeleteCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCustom.Click
        xDelCustom()
    End Sub

    Private Sub mnuAddCustom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddCustom.Click
        xAddCustom()
    End Sub

    Private Sub mnuAddChar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddChar.Click
        xAddChar()
    End Sub

    Private Sub mnuDeleteChar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteChar.Click
        xDelChar()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuVisNav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVisNav.Click
        xSelectVisNav()
    End Sub

    Private Sub mnuPropSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPropSync.Click
        xPropSync()
    End Sub

    Private Sub fxgChars_CharSelected(ByVal pi As PropItem) Handles fxgChars.CharSelected
        ' Delete is enabled only when the mode allows editing, a characteristic is selected, and
        ' the report's characteristic collection is not empty.
        Dim bEnable As Boolean = (em >= EDIT_MODE.EDIT_VIS_NAV_ONLY) AndAlso (Not pi Is Nothing) AndAlso (er.colCharItems.Count > 0)
        mnuDeleteChar.Enabled = bEnable
        tlbDeleteChar.Enabled = bEnable
    End Sub

    Private Sub fxgFileProps_FilePropSelected(ByVal nPropClass As PROP_CLASS) Handles fxgFileProps.FilePropSelected
        ' Only custom properties can be deleted, and only at EDIT_SMAP_NOCHAR or higher.
        Dim bEnable As Boolean = em >= EDIT_MODE.EDIT_SMAP_NOCHAR And nPropClass = PROP_CLASS.CUSTOM
        mnuDeleteCustom.Enabled = bEnable
        tlbDeleteCustom.Enabled = bEnable
    End Sub

    Private Sub cmbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLanguage.SelectedIndexChanged
    End Sub

    Private Sub btnRemoveLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveLang.Click
        If Not er.ss Is Nothing Then
            Try
                ' The combo index is mapped back to Settings.SupportedLanguages; if nothing is
                ' selected, the index is -1, the lookup throws, and the exception is logged.
                Dim lng As Language = Settings.SupportedLanguages(cmbLanguage.SelectedIndex)
                If MsgBox(Singleton(Of LRS).Instance("peConfirmRemoveLang", "#<peConfirmRemoveLang>"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, LogMan.strApp) = MsgBoxResult.Yes Then
                    ' After the language is removed from the parent, the default language is
                    ' reloaded and the buttons are refreshed for the new state.
                    er.ss.parent.RemoveLang(lng)
                    er.LoadSmap(Settings.DefaultLanguage)
                    UpdateView()
                End If
            Catch ex As Exception
                SharedLogBase.Log(ex)
            End Try
        End If
    End Sub

    Private Sub er_PropItemError(ByVal str As String) Handles er.PropItemError
        ' The characteristics grid's tooltip shows the trimmed error until PropItemOK clears it.
        ttpMain.SetToolTip(fxgChars, str.Trim)
    End Sub

    Private Sub er_PropItemOK() Handles er.PropItemOK
        ttpMain.SetToolTip(fxgChars, Nothing)
    End Sub

    Private Sub ctrEditHeader_WantFocus() Handles ctrEditHeader.WantFocus
        ' Child controls ask for their tab to be selected; Refresh repaints the newly selected
        ' page right away.
        tabMain.SelectedTab = tabSMAPInfo
        Refresh()
    End Sub

    Private Sub ctrPiping_WantFocus() Handles ctrPiping.WantFocus
        tabMain.SelectedTab = tabPiping
        Refresh()
    End Sub

    Private Sub ctrBC_WantFocus() Handles ctrBC.WantFocus
        tabMain.SelectedTab = tabBC
        Refresh()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        xHelp()
    End Sub

    ''' <summary>
    ''' Help requests made from the form, such as pressing F1, open the same help page as the Help
    ''' button.
    ''' </summary>
    Private Sub frmMain_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        xHelp()
    End Sub

#End Region

End Class
