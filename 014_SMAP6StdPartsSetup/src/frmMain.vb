' Drives a setup form that collects where a parts installation keeps its files and database and
' which target platform it uses, then writes those choices back through the shared settings
' module. LoadSettingsIntoForm reads stored settings into the text boxes, and SaveSettingsFromForm
' validates the boxes and calls SaveSettings. The bBuild flags record which fields may still be
' filled in automatically: BuildSubFolders rebuilds those fields from the root folder each time it
' changes, and any edit or browse by the user clears the matching flag. SetControlsByPlatform
' shows, hides, enables and repositions the controls for whichever platform is held in _platform.
Imports AlleVia
Imports SMAP6.Base
Imports SMAP6.Document
Imports SMAP6.Base.Settings
Imports AlleVia.Common
Imports SMAP6.Utilities
Imports SMAP6.Controls
Imports Microsoft.Win32

#Region "Form"
Public Class frmMain

#Region "   Declarations"

    ''' <summary>
    ''' Folder passed in by the caller; frmMain_Load hands it to LoadSettingsIntoForm, so an empty
    ''' value loads settings with an empty folder argument.
    ''' </summary>
    Friend StdPartsFolder As String

#Region " build fields "
    ''' <summary>
    ''' Each flag is True while its field may still be overwritten by BuildSubFolders.
    ''' SetBuildSubFolders sets a flag only when its box is empty, the box's TextChanged handler
    ''' clears it, and btnLoadDefaults_Click sets them all back to True.
    ''' </summary>
    Friend bBuildDatabase As Boolean
    Friend bBuildParts As Boolean
    Friend bBuildItemTypeTC As Boolean
    Friend bBuildContentTypePartIXT As Boolean
    Friend bBuildContentTypeRevIXT As Boolean
    Friend bBuildContentTypeDocIXT As Boolean
    Friend bBuildWorkFS As Boolean
    Friend bBuildGenFS As Boolean
    Friend bBuildWorkIC As Boolean
    Friend bBuildGenIC As Boolean
    Friend bBuildWorkIXT As Boolean
    Friend bBuildGenIXT As Boolean
#End Region

    ''' <summary>
    ''' While False, txtSMAPFolder_TextChanged does nothing, so the root folder box can be set from
    ''' code without rebuilding the other fields or switching the platform.
    ''' </summary>
    Friend bSmapFolderTextChanged As Boolean = True
    ''' <summary>
    ''' Vault-side target names. They go into the property combo with ID -1 and are stored by name
    ''' rather than by property ID.
    ''' </summary>
    Private Const PARTNAME_PART_TITLE As String = "Part.Title"
    Private Const PARTNAME_PARTREV_TITLE As String = "Revision.Title"
    ''' <summary>
    ''' Earlier stored name for the revision title. When the target platform is INSIGHTXT,
    ''' LoadSettingsIntoForm replaces it with PARTNAME_PARTREV_TITLE so it matches a combo entry.
    ''' </summary>
    Private Const PARTNAME_PARTREV_TITLE_OLD As String = "PartRev.Title"
    ''' <summary>
    ''' Platform that the form is currently laid out for. It is set by loading, by the platform
    ''' combo and by SetAvailablePlatforms, and SaveSettingsFromForm copies it into TargetPlatform.
    ''' </summary>
    Private _platform As eTargetPlatform = STANDARDFILESYSTEM
    ''' <summary>
    ''' True when the root folder was recognised as a URL. In this state SetPlatformsCombo adds no
    ''' entries, and SetAvailablePlatforms uses this flag to tell whether the platform list must be
    ''' rebuilt.
    ''' </summary>
    Private _urlMode As Boolean = False

#Region "   Nested structures"
    ''' <summary>
    ''' Entry for the property combo. ToString returns PropName so the combo shows the name, and
    ''' SaveSettingsFromForm reads PropId and PropType back out of the selected item.
    ''' </summary>
    Private Structure PropertyComboItem
        Public PropId As Integer
        Public PropName As String
        ''' <summary>
        ''' INCAB entries are saved by PropId; any other type is saved by PropName, with the ID set
        ''' to -1.
        ''' </summary>
        Public PropType As eWritePartNameIn
        Sub New(Id As Integer, Name As String, [Type] As eWritePartNameIn)
            PropId = Id
            PropName = Name
            PropType = [Type]
        End Sub
        Overrides Function ToString() As String
            Return PropName
        End Function
    End Structure
    ''' <summary>
    ''' Entry for the platform combo. SelectPlatform compares its Platform field against _platform
    ''' to pick the current item.
    ''' </summary>
    Private Structure PlatformComboItem
        Public Platform As eTargetPlatform

        Sub New(plt As eTargetPlatform)
            Me.Platform = plt
        End Sub

        ''' <summary>
        ''' Display text comes from the localised strings module. Any platform without its own case,
        ''' STANDARDFILESYSTEM included, shows the file-system text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me.Platform
                Case eTargetPlatform.INSIGHTCLASSIC : Return modLange.strPlatformInsight()
                Case eTargetPlatform.INSIGHTXT : Return modLange.strPlatformInsightXT()
                Case eTargetPlatform.TEAMCENTER_10 : Return modLange.strPlatformTeamcenter()
                Case Else : Return modLange.strPlatformFilesystem()
            End Select
        End Function
    End Structure
#End Region

#End Region

#Region "   Form Events"

    ''' <summary>
    ''' Stores the folder before InitializeComponent, so the value is already set when the Load
    ''' event later reads it.
    ''' </summary>
    Public Sub New(ByVal _StdPartsFolder As String)
        MyBase.New()
        StdPartsFolder = _StdPartsFolder
        InitializeComponent()
    End Sub

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Returns True only when stored settings were loaded and copied into the boxes. lError = 2 is
    ''' the local marker for "not loaded": it is used when the folder has no SMAPINIFile.sac, when a
    ''' call throws, or when LoadSettings itself returns 2. The fallback branch still builds the
    ''' combos and layout, so the form stays usable.
    ''' </summary>
    Private Function LoadSettingsIntoForm(ByVal pSMAPFolder As String) As Boolean
        Dim lError As Integer
        Try
            ' A blank folder is not checked for the settings file; it goes to LoadSettings as an
            ' empty string.
            If String.IsNullOrWhiteSpace(pSMAPFolder) Then
                lError = LoadSettings("")
            ElseIf FileServer.FileExists(FileServer.BuildPath(pSMAPFolder, "SMAPINIFile.sac")) Then
                lError = LoadSettings(pSMAPFolder)
            Else
                lError = 2
            End If
        Catch ex As Exception
            lError = 2
        End Try

        ' Load path: the stored platform is narrowed to one the form supports, the boxes are
        ' filled with the suppression flag set, and then the build flags are recalculated from
        ' whatever is still empty.
        If lError <> 2 Then

            _platform = TargetPlatform
            ' INSIGHTXT and STORAGE_DIRECTORY each trigger a warning and fall back to
            ' STANDARDFILESYSTEM before the combos are built.
            If _platform = INSIGHTXT Then
                MsgBox(modLange.strWizInsightXTIsNotSupported(), MsgBoxStyle.Critical, LogMan.strApp)
                _platform = STANDARDFILESYSTEM
            End If
            If _platform = STORAGE_DIRECTORY Then
                MsgBox(modLange.strWizInsightIsNotSupported(), MsgBoxStyle.Critical, LogMan.strApp)
                _platform = STANDARDFILESYSTEM
            End If
            If _platform <> STORAGE_DIRECTORY Then _urlMode = False Else _urlMode = FileServer.GetFileSystem(txtSMAPFolder.Text) = FILE_SYSTEM.URL
            ' Clears red markings left by an earlier failed save before new values are shown.
            ColorMeWhite()
            ' SMAPFolder is written with the handler switched off, so loaded subfolders are not
            ' overwritten by BuildSubFolders or re-derived from the root.
            bSmapFolderTextChanged = False
            txtSMAPFolder.Text = SMAPFolder
            bSmapFolderTextChanged = True
            ' The database box shows "server [name]", for example "SRV1 [Parts]". This is display
            ' text only; the values are kept in DBServer and DBName.
            txtDatabase.Text = DBServer + " [" + DBName + "]"
            txtPartsFolder.Text = StandardFolder
            SetPlatformsCombo()
            SetPropertiesCombo()
            SelectPlatform()
            Select Case _platform
                Case STANDARDFILESYSTEM
                    txtWorkFolderFS.Text = WorkingFolder
                    txtGenFolderFS.Text = GenFolder
                Case STORAGE_DIRECTORY
                    txtWorkFolderIC.Text = WorkingFolder
                    txtGenFolderIC.Text = GenFolder
                Case TEAMCENTER_10
                    txtItemTypeTC.Text = ItemTypeTC
                    txtItemIdPatternTC.Text = ItemIdPatternTC
                    txtRevisionPatternTC.Text = RevisionPatternTC
                Case INSIGHTXT
                    txtWorkFolderIXT.Text = WorkingFolderManaged
                    txtGenFolderIXT.Text = GenFolderManaged
                    txtContentTypePartIXT.Text = ContentTypePartIXT
                    txtContentTypeRevIXT.Text = ContentTypeRevIXT
                    txtContentTypeDocIXT.Text = ContentTypeDocIXT
            End Select

            ' Has to run after the boxes are filled: only fields that stay empty remain eligible
            ' for automatic filling.
            SetBuildSubFolders()
            SetEnableForSubFolders()
            ' AndAlso binds tighter than OrElse, so this reads as (ID <= 0 and no name) or ID =
            ' Project_ID. In either case the target falls back to the Name property. Project_ID is
            ' also left out of the combo by SetPropertiesCombo.
            If PropertyIdForStoringPartName <= 0 AndAlso String.IsNullOrWhiteSpace(PropertyNameForStoringPartName) OrElse
               (PropertyIdForStoringPartName) = ePropID.Project_ID Then
                PropertyIdForStoringPartName = ePropID.Name
                PropertyNameForStoringPartName = String.Empty
            End If
            ' A positive ID is shown through its entry in Cache.StdProperties. Otherwise the
            ' stored vault name is shown, so this assumes that dictionary holds every saved ID.
            If PropertyIdForStoringPartName > 0 Then
                cmbProperty.Text = DirectCast(Cache.StdProperties, PropsDict)(PropertyIdForStoringPartName).Name
            Else
                If TargetPlatform = INSIGHTXT AndAlso PropertyNameForStoringPartName = PARTNAME_PARTREV_TITLE_OLD Then
                    PropertyNameForStoringPartName = PARTNAME_PARTREV_TITLE
                End If
                cmbProperty.Text = PropertyNameForStoringPartName
            End If
            chkAddVersion.Checked = AddVersion
            chkSetReleaseStatusFS.Checked = Not ReadOnlyAfterGenerate
            Return True
        Else
            ' Nothing was loaded, so the boxes keep their current text. Only the combos, layout
            ' and build flags are refreshed from the current settings values.
            SetPlatformsCombo()
            SetPropertiesCombo()
            SelectPlatform()
            SetBuildSubFolders()
            SetEnableForSubFolders()
            If PropertyIdForStoringPartName > 0 Then
                cmbProperty.Text = DirectCast(Cache.StdProperties, PropsDict)(PropertyIdForStoringPartName).Name
            Else
                If TargetPlatform = INSIGHTXT AndAlso PropertyNameForStoringPartName = PARTNAME_PARTREV_TITLE_OLD Then
                    PropertyNameForStoringPartName = PARTNAME_PARTREV_TITLE
                End If
                cmbProperty.Text = PropertyNameForStoringPartName
            End If
            ' With no loaded settings, the release-status box defaults to checked, which
            ' SaveSettingsFromForm stores as ReadOnlyAfterGenerate = False.
            chkSetReleaseStatusFS.Checked = True
            Return False
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the list of places where a part name can be written. The loop index stands in for
    ''' the property ID and also indexes Cache.StdProperties, so position i in GetAll_PropertyNames
    ''' is taken to be property ID i.
    ''' </summary>
    Private Sub SetPropertiesCombo()
        Dim i As Integer
        Dim prop As I_Property
        cmbProperty.Items.Clear()
        Dim pNames As Collection = Cad.CadServer.CADMan.GetAll_PropertyNames()
        ' Auth_ID and Project_ID are never offered, on any platform.
        For i = 1 To pNames.Count
            Select Case i
                Case ePropID.Auth_ID
                    Continue For
                Case ePropID.Project_ID
                    Continue For
            End Select
            ' On TEAMCENTER_10, User_def1 and User_def2 are also left out. Every other platform
            ' gets all remaining IDs.
            If _platform <> TEAMCENTER_10 _
                OrElse (i <> ePropID.User_def1 _
                        AndAlso i <> ePropID.User_def2) Then
                prop = DirectCast(Cache.StdProperties, PropsDict)(i)
                cmbProperty.Items.Add(New PropertyComboItem(i, prop.Name, eWritePartNameIn.INCAB))
            End If
        Next
        ' Only INSIGHTXT gets the two vault-side title targets, with ID -1.
        If _platform = INSIGHTXT Then
            cmbProperty.Items.Add(New PropertyComboItem(-1, PARTNAME_PART_TITLE, eWritePartNameIn.INVAULT))
            cmbProperty.Items.Add(New PropertyComboItem(-1, PARTNAME_PARTREV_TITLE, eWritePartNameIn.INVAULT))
        End If
        ' Each rebuild resets the selection to the platform default, so callers that restore a
        ' stored target must set cmbProperty.Text afterwards, as LoadSettingsIntoForm does.
        cmbProperty.Text = GetDefaultPartNameTarget()
    End Sub
    ''' <summary>
    ''' The default part-name target is the Name property, or User_def3 on TEAMCENTER_10. The
    ''' display name comes from Cache.StdProperties.
    ''' </summary>
    Private Function GetDefaultPartNameTarget() As String
        Dim partName = DirectCast(Cache.StdProperties, PropsDict)(ePropID.Name).Name
        Select Case _platform
            Case TEAMCENTER_10
                partName = DirectCast(Cache.StdProperties, PropsDict)(ePropID.User_def3).Name
        End Select
        Return partName
    End Function
    Private Sub ResizeBigFonts()
        btnBrowseDatabase.Height = txtDatabase.Height
        btnBrowsePartsFolder.Height = txtPartsFolder.Height
        btnBrowseSMAPFolder.Height = txtSMAPFolder.Height
        btnBrowseWorkFolder.Height = txtWorkFolderFS.Height


        Me.MinimumSize = New System.Drawing.Size(Core.GetScreenRatioX * 352, Core.GetScreenRatioY * 284)
        Me.MaximumSize = New System.Drawing.Size(Core.GetScreenRatioX * 10000, Core.GetScreenRatioY * 284)
    End Sub
    ''' <summary>
    ''' Write access is tested by opening HKEY_LOCAL_MACHINE\SOFTWARE for writing. If the open
    ''' throws, the user sees the admin-only message and the method returns False. The key is closed
    ''' right away, because it is only a probe.
    ''' </summary>
    Private Function CheckAdminRights() As Boolean
        Try
            Dim oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            If oKey IsNot Nothing Then oKey.Close()
        Catch e As Exception
            MsgBox(modLange.strAdminOnly(), MsgBoxStyle.Exclamation, LogMan.strApp)
            Return False
        End Try
        Return True
    End Function
    Private Function CheckPlatformAvailability() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Save sequence: admin check, copy paths into the settings, check URL consistency, check
    ''' content and item types, copy checkboxes and the part-name target, set the platform, then
    ''' SaveSettings. When a check fails the method exits, but values assigned before that point
    ''' stay in the shared settings.
    ''' </summary>
    Private Sub SaveSettingsFromForm()
        ' Without write access nothing is copied into the settings and the form stays open.
        If Not CheckAdminRights() Then Exit Sub
        ColorMeWhite()

        ' Each path goes through GetUNC separately. If a conversion throws, only that setting
        ' becomes empty, and SaveSettings reports it rather than this method.
        Try
            SMAPFolder = FileServer.GetUNC(txtSMAPFolder.Text)
        Catch ex As Exception
            SMAPFolder = String.Empty
        End Try
        Try
            StandardFolder = FileServer.GetUNC(txtPartsFolder.Text)
        Catch ex As Exception
            StandardFolder = String.Empty
        End Try
        ' Only the working folder box of the current platform is read. INSIGHTXT and TEAMCENTER_10
        ' derive the working folder from the root folder, and INSIGHTXT also keeps the managed
        ' path typed by the user.
        Try
            Select Case _platform
                Case STANDARDFILESYSTEM
                    WorkingFolder = FileServer.GetUNC(txtWorkFolderFS.Text)
                Case STORAGE_DIRECTORY
                    WorkingFolder = FileServer.GetUNC(txtWorkFolderIC.Text)
                Case INSIGHTXT
                    WorkingFolder = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingF)
                    WorkingFolderManaged = FileServer.GetUNC(txtWorkFolderIXT.Text)
                Case TEAMCENTER_10
                    WorkingFolder = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingF)
            End Select
        Catch ex As Exception
            WorkingFolder = String.Empty
        End Try
        Try
            Select Case _platform
                Case STANDARDFILESYSTEM
                    GenFolder = FileServer.GetUNC(txtGenFolderFS.Text)
                Case STORAGE_DIRECTORY
                    GenFolder = FileServer.GetUNC(txtGenFolderIC.Text)
                Case INSIGHTXT
                    ' The output folder for INSIGHTXT comes from GetInsightXTGenFolderName applied
                    ' to the root folder. TEAMCENTER_10 uses a fixed subfolder of the root.
                    GenFolder = GetInsightXTGenFolderName(Trim(txtSMAPFolder.Text))
                    GenFolderManaged = FileServer.GetUNC(txtGenFolderIXT.Text)
                Case TEAMCENTER_10
                    GenFolder = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizGenTCF)
            End Select
        Catch ex As Exception
            GenFolder = String.Empty
        End Try

        ' The URL consistency check runs after the paths are copied, so a refusal here leaves the
        ' folder settings already changed.
        If CheckWorkAndGenFolder() = False Then
            MsgBox(strWizNeedSamePlatform, MsgBoxStyle.Exclamation, LogMan.strApp)
            Exit Sub
        End If

        ' Only TEAMCENTER_10 and INSIGHTXT store their type fields, and only after
        ' CheckContentItemTypes has confirmed that none of them is blank.
        If CheckContentItemTypes() Then
            Select Case _platform
                Case TEAMCENTER_10
                    ItemTypeTC = txtItemTypeTC.Text
                    ItemIdPatternTC = txtItemIdPatternTC.Text
                    RevisionPatternTC = txtRevisionPatternTC.Text
                Case INSIGHTXT
                    ContentTypePartIXT = txtContentTypePartIXT.Text
                    ContentTypeRevIXT = txtContentTypeRevIXT.Text
                    ContentTypeDocIXT = txtContentTypeDocIXT.Text
            End Select
        Else
            MsgBox(strWizContentItemTypeIsEmpty, MsgBoxStyle.Exclamation, LogMan.strApp)
            Exit Sub
        End If

        ' The release-status box is stored inverted: checked means ReadOnlyAfterGenerate = False.
        AddVersion = chkAddVersion.Checked
        ReadOnlyAfterGenerate = Not chkSetReleaseStatusFS.Checked

        ' DirectCast to a structure throws when nothing is selected (SelectedItem is Nothing) or
        ' when the text was typed freely. The Catch then falls back to the Name property.
        Try
            Dim selectedItem As PropertyComboItem = DirectCast(cmbProperty.SelectedItem, PropertyComboItem)
            If selectedItem.PropType = eWritePartNameIn.INCAB Then
                PropertyIdForStoringPartName = selectedItem.PropId
                PropertyNameForStoringPartName = String.Empty
            Else
                PropertyIdForStoringPartName = -1
                PropertyNameForStoringPartName = selectedItem.PropName
            End If
        Catch ex As Exception
            PropertyIdForStoringPartName = ePropID.Name
            PropertyNameForStoringPartName = String.Empty
        End Try

        ' The platform is written last, just before SaveSettings, so SaveSettings sees the
        ' platform that matches the folders set above.
        TargetPlatform = _platform

        If Not CheckPlatformAvailability() Then Exit Sub
        Dim lError As Long
        ' 0 means success: a message is shown and the form closes. A positive value is a bit mask
        ' of the TW_ error flags, decoded by ParseSaveErr. A negative value closes nothing and
        ' shows nothing.
        lError = SaveSettings("", False)
        If lError = 0 Then
            MsgBox(modLange.strWizWizardFinish(), MsgBoxStyle.Information, LogMan.strApp)
            Close()
        Else
            If lError > 0 Then MsgBox(ParseSaveErr(lError), MsgBoxStyle.Exclamation, LogMan.strApp)
        End If
    End Sub

    ''' <summary>
    ''' For the file system, neither the working folder nor the output folder may be a URL. For
    ''' STORAGE_DIRECTORY and INSIGHTXT, both must be URLs. TEAMCENTER_10 passes unchecked, and an
    ''' exception counts as failure. The offending pair is marked through SetTextboxErr.
    ''' </summary>
    Private Function CheckWorkAndGenFolder() As Boolean
        Try
            Select Case _platform
                Case STANDARDFILESYSTEM
                    If FileServer.IsURL(txtGenFolderFS.Text) OrElse FileServer.IsURL(txtWorkFolderFS.Text) Then SetTextboxErr(txtGenFolderFS, txtWorkFolderFS) : Return False
                Case STORAGE_DIRECTORY
                    If (FileServer.IsURL(txtGenFolderIC.Text) AndAlso FileServer.IsURL(txtWorkFolderIC.Text)) = False Then SetTextboxErr(txtGenFolderIC, txtWorkFolderIC) : Return False
                Case INSIGHTXT
                    If (FileServer.IsURL(txtGenFolderIXT.Text) AndAlso FileServer.IsURL(txtWorkFolderIXT.Text)) = False Then SetTextboxErr(txtGenFolderIXT, txtWorkFolderIXT) : Return False
            End Select
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' TEAMCENTER_10 needs a non-blank item type, and INSIGHTXT needs all three content types. When
    ''' an INSIGHTXT check fails, all three boxes are marked, not only the blank one.
    ''' </summary>
    Private Function CheckContentItemTypes() As Boolean
        Select Case _platform
            Case TEAMCENTER_10
                If String.IsNullOrWhiteSpace(txtItemTypeTC.Text) Then
                    SetTextboxErr(txtItemTypeTC)
                    Return False
                End If
            Case INSIGHTXT
                If String.IsNullOrWhiteSpace(txtContentTypePartIXT.Text) OrElse
                    String.IsNullOrWhiteSpace(txtContentTypeRevIXT.Text) OrElse
                    String.IsNullOrWhiteSpace(txtContentTypeDocIXT.Text) Then
                    SetTextboxErr(txtContentTypePartIXT, txtContentTypeRevIXT, txtContentTypeDocIXT)
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Builds one message from the error bit mask. Each bit from 2^1 up to 2^23 is tested, and
    ''' every set bit adds the text from ErrDescriptionOnSave. For example, ErrorNumber = 6 has bits
    ''' 2 and 4 set and produces two lines.
    ''' </summary>
    Private Function ParseSaveErr(ByRef ErrorNumber As Long) As String

        Dim i As Short
        Dim strMessage As String = modLange.strWizSaveFailed() & vbCrLf

        For i = 1 To 23
            If (ErrorNumber And CLng(2 ^ i)) <> 0 Then
                strMessage = strMessage & ErrDescriptionOnSave(CInt(2 ^ i)) & vbCrLf
            End If
        Next

        ' If no bit in range produced text, the raw number is appended, so the message never shows
        ' only the heading.
        If strMessage = modLange.strWizSaveFailed() & vbCrLf Then strMessage = strMessage & ErrorNumber

        Return strMessage

    End Function

    ''' <summary>
    ''' Maps one single-bit error value to its localised text and marks the related box in red as a
    ''' side effect. For folder errors, the box chosen depends on _platform. A value with no case
    ''' returns an empty string, which ParseSaveErr still appends as an empty line.
    ''' </summary>
    Private Function ErrDescriptionOnSave(ByVal ErrorNumber As Integer) As String

        Dim strMessage As String = ""

        Select Case ErrorNumber
            Case TW_SMAP_FOLDER_ERROR
                SetTextboxErr(txtSMAPFolder)
                strMessage = modLange.strWizRepairSMAPFolderSetting()

            Case TW_DB_DS_ERROR
                SetTextboxErr(txtDatabase)
                strMessage = modLange.strWizRepairDatabaseSetting()

            Case TW_REGISTRY_ERROR
                strMessage = modLange.strWizSavingOfSettingsFailed()

            Case TW_WORK_FOLDER_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtWorkFolderFS)
                    Case STORAGE_DIRECTORY
                        SetTextboxErr(txtWorkFolderIC)
                    Case INSIGHTXT
                        SetTextboxErr(txtWorkFolderIXT)
                End Select
                strMessage = modLange.strWizRepairWorkingFolderSetting()

            Case TW_STD_FOLDER_ERROR
                SetTextboxErr(txtPartsFolder)
                strMessage = modLange.strWizRepairPartsFolderSetting()

            ' Shared-folder conflicts have no single box; ColorSameFolders works out which paths
            ' collide.
            Case TW_DIFFERENT_FOLDERS_ERROR
                strMessage = modLange.strWizNotSameFolders()
                ColorSameFolders()

            Case TW_DB_DS_URL_ERROR
                SetTextboxErr(txtDatabase)
                strMessage = modLange.strWizURLDatabaseSetting()

            Case TW_SMAP_FOLDER_LONG_PATH_ERROR
                SetTextboxErr(txtSMAPFolder)
                ' The length limit shown in the message comes from FileServer.URL_MAX_ROOT_LENGTH
                ' for the current platform.
                strMessage = modLange.strWizLongPath(FileServer.URL_MAX_ROOT_LENGTH(_platform))

            Case TW_SMAP_FOLDER_INVALID_CHARS_ERROR
                SetTextboxErr(txtSMAPFolder)
                strMessage = modLange.strWizNonSupportedCharacters()

            Case TW_WORK_FOLDER_LONG_PATH_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtWorkFolderFS)
                    Case STORAGE_DIRECTORY
                        SetTextboxErr(txtWorkFolderIC)
                    Case INSIGHTXT
                        SetTextboxErr(txtWorkFolderIXT)
                End Select
                strMessage = lblWorkingFolder.Text + " " + modLange.strWizLongPath(FileServer.URL_MAX_ROOT_LENGTH(_platform))

            Case TW_WORK_FOLDER_INVALID_CHARS_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtWorkFolderFS)
                    Case STORAGE_DIRECTORY
                        SetTextboxErr(txtWorkFolderIC)
                    Case INSIGHTXT
                        SetTextboxErr(txtWorkFolderIXT)
                End Select
                strMessage = lblWorkingFolder.Text + " " + modLange.strWizNonSupportedCharacters()

            Case TW_STD_FOLDER_LONG_PATH_ERROR
                SetTextboxErr(txtPartsFolder)
                strMessage = lblPartsFolder.Text + " " + modLange.strWizLongPath(FileServer.URL_MAX_ROOT_LENGTH(_platform))

            Case TW_STD_FOLDER_INVALID_CHARS_ERROR
                SetTextboxErr(txtPartsFolder)
                strMessage = lblPartsFolder.Text + " " + modLange.strWizNonSupportedCharacters()

            ' This case refers to the constant and the error text through modMain by name. The
            ' text is whatever modMain.errDBText holds at the time of the call.
            Case modMain.TW_DB_DS_ACCESS_ERROR
                SetTextboxErr(txtDatabase)
                strMessage = modMain.errDBText

            Case TW_GEN_FOLDER_LONG_PATH_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtGenFolderFS)
                    Case STORAGE_DIRECTORY
                        SetTextboxErr(txtGenFolderIC)
                    Case INSIGHTXT
                        SetTextboxErr(txtGenFolderIXT)
                End Select
                strMessage = lblGenFolder.Text + " " + modLange.strWizLongPath(FileServer.URL_MAX_ROOT_LENGTH(_platform))

            Case TW_GEN_FOLDER_INVALID_CHARS_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtGenFolderFS)
                    Case STORAGE_DIRECTORY
                        SetTextboxErr(txtGenFolderIC)
                    Case INSIGHTXT
                        SetTextboxErr(txtGenFolderIXT)
                End Select
                strMessage = lblGenFolder.Text + " " + modLange.strWizNonSupportedCharacters()

            Case TW_GEN_FOLDER_ERROR
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        SetTextboxErr(txtGenFolderFS)
                    Case eTargetPlatform.INSIGHTCLASSIC
                        SetTextboxErr(txtGenFolderIC)
                    Case eTargetPlatform.INSIGHTXT
                        SetTextboxErr(txtGenFolderIXT)
                End Select
                strMessage = modLange.strWizRepairGenFolderSetting()
        End Select

        Return strMessage

    End Function
    ''' <summary>
    ''' Finds paths that point to the same place and marks them. The list positions are fixed: 1
    ''' root folder, 2 parts folder, 3 working folder (file system, STORAGE_DIRECTORY or INSIGHTXT),
    ''' 4 output folder (STORAGE_DIRECTORY or INSIGHTXT only, and only when the root is not a URL).
    ''' When GetUNC throws, the raw text is compared instead.
    ''' </summary>
    Private Sub ColorSameFolders()
        Dim i, k, j As Integer
        Dim l1 As New Collection
        Dim l2 As New Collection
        Try
            l1.Add(FileServer.GetUNC(txtSMAPFolder.Text))
        Catch ex As Exception : l1.Add(txtSMAPFolder.Text) : End Try
        Try
            l1.Add(FileServer.GetUNC(txtPartsFolder.Text))
        Catch ex As Exception : l1.Add(txtPartsFolder.Text) : End Try
        Select Case _platform
            Case STANDARDFILESYSTEM
                Try
                    l1.Add(FileServer.GetUNC(txtWorkFolderFS.Text))
                Catch ex As Exception : l1.Add(txtWorkFolderFS.Text) : End Try
            Case STORAGE_DIRECTORY
                Try
                    l1.Add(FileServer.GetUNC(txtWorkFolderIC.Text))
                Catch ex As Exception : l1.Add(txtWorkFolderIC.Text) : End Try
            Case INSIGHTXT
                Try
                    l1.Add(FileServer.GetUNC(txtWorkFolderIXT.Text))
                Catch ex As Exception : l1.Add(txtWorkFolderIXT.Text) : End Try
        End Select
        ' For STORAGE_DIRECTORY and INSIGHTXT the output box is included only when the root folder
        ' is not a URL. If GetUNC throws inside the If, the raw text is still added.
        Select Case _platform
            Case STORAGE_DIRECTORY
                Try
                    If FileServer.IsURL(txtSMAPFolder.Text) = False Then l1.Add(FileServer.GetUNC(txtGenFolderIC.Text))
                Catch ex As Exception : l1.Add(txtGenFolderIC.Text) : End Try
            Case INSIGHTXT
                Try
                    If FileServer.IsURL(txtSMAPFolder.Text) = False Then l1.Add(FileServer.GetUNC(txtGenFolderIXT.Text))
                Catch ex As Exception : l1.Add(txtGenFolderIXT.Text) : End Try
        End Select
        ' Every pair is compared once, ignoring case. Both positions of a matching pair are
        ' recorded; for example, equal parts and output folders add 2 and 4. A position can be
        ' recorded more than once, which only marks the same box again.
        For i = 1 To l1.Count
            For k = i + 1 To l1.Count
                If UCase(l1.Item(i)) = UCase(l1.Item(k)) Then
                    l2.Add(i)
                    l2.Add(k)
                End If
            Next
        Next
        ' Positions map back to boxes as listed above. Positions 3 and 4 depend on the platform,
        ' matching how the list was filled.
        For j = 1 To l2.Count
            Select Case CInt(l2.Item(j))
                Case 1
                    SetTextboxErr(txtSMAPFolder)
                Case 2
                    SetTextboxErr(txtPartsFolder)
                Case 3
                    Select Case _platform
                        Case STANDARDFILESYSTEM
                            SetTextboxErr(txtWorkFolderFS)
                        Case STORAGE_DIRECTORY
                            SetTextboxErr(txtWorkFolderIC)
                        Case INSIGHTXT
                            SetTextboxErr(txtWorkFolderIXT)
                    End Select
                Case 4
                    Select Case _platform
                        Case STORAGE_DIRECTORY
                            SetTextboxErr(txtGenFolderIC)
                        Case INSIGHTXT
                            SetTextboxErr(txtGenFolderIXT)
                    End Select
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Resets every path and type box to the normal background, removing any marking left by
    ''' SetTextboxErr.
    ''' </summary>
    Private Sub ColorMeWhite()
        txtSMAPFolder.BackColor = SystemColors.Window
        txtDatabase.BackColor = SystemColors.Window
        txtPartsFolder.BackColor = SystemColors.Window
        txtWorkFolderFS.BackColor = SystemColors.Window
        txtGenFolderFS.BackColor = SystemColors.Window
        txtWorkFolderIC.BackColor = SystemColors.Window
        txtGenFolderIC.BackColor = SystemColors.Window
        txtWorkFolderIXT.BackColor = SystemColors.Window
        txtGenFolderIXT.BackColor = SystemColors.Window
        txtItemTypeTC.BackColor = SystemColors.Window
        txtItemIdPatternTC.BackColor = SystemColors.Window
        txtRevisionPatternTC.BackColor = SystemColors.Window
        txtContentTypePartIXT.BackColor = SystemColors.Window
        txtContentTypeRevIXT.BackColor = SystemColors.Window
        txtContentTypeDocIXT.BackColor = SystemColors.Window
    End Sub

    ''' <summary>
    ''' Fills in every field whose build flag is still True, using values derived from the root
    ''' folder. Each assignment to a box raises that box's TextChanged handler, which clears the
    ''' flag, so all flags are saved first and restored at the end. This keeps untouched fields
    ''' eligible for the next change of the root folder.
    ''' </summary>
    Private Sub BuildSubFolders()
        Dim bBuildDatabaseOwn As Boolean = bBuildDatabase
        Dim bBuildPartsOwn As Boolean = bBuildParts
        Dim bBuildItemTypeTCOwn As Boolean = bBuildItemTypeTC
        Dim bBuildContentTypePartIXTOwn As Boolean = bBuildContentTypePartIXT
        Dim bBuildContentTypeRevIXTOwn As Boolean = bBuildContentTypeRevIXT
        Dim bBuildContentTypeDocIXTOwn As Boolean = bBuildContentTypeDocIXT
        Dim bBuildWorkFSOwn As Boolean = bBuildWorkFS
        Dim bBuildGenFSOwn As Boolean = bBuildGenFS
        Dim bBuildWorkICOwn As Boolean = bBuildWorkIC
        Dim bBuildGenICOwn As Boolean = bBuildGenIC
        Dim bBuildWorkIXTOwn As Boolean = bBuildWorkIXT
        Dim bBuildGenIXTOwn As Boolean = bBuildGenIXT
        Try

            ' An empty root folder changes nothing. A local path gives full subfolder names and a
            ' local database; a URL gives the short subfolder names and no database.
            If (txtSMAPFolder.Text <> "") Then
                ' Local root: the database defaults to the preferred local SQL instance and the
                ' wizard's default name and credentials, and these are written to both the module
                ' values and Settings. The STORAGE_DIRECTORY and INSIGHTXT boxes are emptied
                ' because they only take URLs.
                If FileServer.IsURL(txtSMAPFolder.Text) = False Then
                    If bBuildDatabase Then
                        DBName = wizDefaultDatabaseName()
                        DBServer = DB.Administrative.GetPrefferedLocalSqlInstance()
                        DBServerPwd = wizDBDefaultPwd()
                        DBServerUser = wizDBDefaultUser()
                        Settings.DBName = DBName
                        Settings.DBServer = DBServer
                        Settings.DBServerPwd = DBServerPwd
                        Settings.DBServerUser = DBServerUser
                        Settings.IsLocalDBServer = True
                        txtDatabase.Text = DBServer + " [" + wizDefaultDatabaseName() + "]"
                    End If
                    If bBuildParts Then txtPartsFolder.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizStandardF)
                    If bBuildWorkFS Then txtWorkFolderFS.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingF)
                    ' The file-system output folder always follows the parts folder. Setting the
                    ' parts box also fires txtPartsFolder_TextChanged, which mirrors it in the
                    ' same way.
                    If bBuildGenFS Then txtGenFolderFS.Text = txtPartsFolder.Text
                    If bBuildWorkIC Then txtWorkFolderIC.Text = String.Empty
                    If bBuildGenIC Then txtGenFolderIC.Text = String.Empty
                    If bBuildWorkIXT Then txtWorkFolderIXT.Text = String.Empty
                    If bBuildGenIXT Then txtGenFolderIXT.Text = String.Empty
                Else
                    ' URL root: the database box is cleared and every platform's folders are built
                    ' from the root with the short names, with the output folders following the
                    ' parts folder.
                    If bBuildDatabase Then txtDatabase.Text = String.Empty
                    If bBuildParts Then txtPartsFolder.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizStandardFShort)
                    If bBuildWorkFS Then txtWorkFolderFS.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                    If bBuildGenFS Then txtGenFolderFS.Text = txtPartsFolder.Text
                    If bBuildWorkIC Then txtWorkFolderIC.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                    If bBuildGenIC Then txtGenFolderIC.Text = txtPartsFolder.Text
                    If bBuildWorkIXT Then txtWorkFolderIXT.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                    If bBuildGenIXT Then txtGenFolderIXT.Text = txtPartsFolder.Text

                End If
                ' The default type names are filled whenever the root is non-empty, whether it is
                ' a local path or a URL.
                If bBuildItemTypeTC Then txtItemTypeTC.Text = "Design"
                If bBuildContentTypePartIXT Then txtContentTypePartIXT.Text = "Part"
                If bBuildContentTypeRevIXT Then txtContentTypeRevIXT.Text = "Part-Revision"
                If bBuildContentTypeDocIXT Then txtContentTypeDocIXT.Text = "SESP-Document"
            End If
        Catch ex As Exception
        End Try
        ' Restores the flags from before the rebuild, undoing the clearing done by the TextChanged
        ' handlers during the assignments above.
        bBuildDatabase = bBuildDatabaseOwn
        bBuildParts = bBuildPartsOwn
        bBuildWorkFS = bBuildWorkFSOwn
        bBuildGenFS = bBuildGenFSOwn
        bBuildWorkIC = bBuildWorkICOwn
        bBuildGenIC = bBuildGenICOwn
        bBuildWorkIXT = bBuildWorkIXTOwn
        bBuildGenIXT = bBuildGenIXTOwn
        bBuildItemTypeTC = bBuildItemTypeTCOwn
        bBuildContentTypePartIXT = bBuildContentTypePartIXTOwn
        bBuildContentTypeRevIXT = bBuildContentTypeRevIXTOwn
        bBuildContentTypeDocIXT = bBuildContentTypeDocIXTOwn
    End Sub

    ''' <summary>
    ''' A field may be built automatically only while its box is empty, so any loaded or typed value
    ''' is kept.
    ''' </summary>
    Private Sub SetBuildSubFolders()
        bBuildDatabase = String.IsNullOrEmpty(txtDatabase.Text)
        bBuildParts = String.IsNullOrEmpty(txtPartsFolder.Text)
        bBuildWorkFS = String.IsNullOrEmpty(txtWorkFolderFS.Text)
        bBuildGenFS = String.IsNullOrEmpty(txtGenFolderFS.Text)
        bBuildWorkIC = String.IsNullOrEmpty(txtWorkFolderIC.Text)
        bBuildGenIC = String.IsNullOrEmpty(txtGenFolderIC.Text)
        bBuildWorkIXT = String.IsNullOrEmpty(txtWorkFolderIXT.Text)
        bBuildGenIXT = String.IsNullOrEmpty(txtGenFolderIXT.Text)
        bBuildItemTypeTC = String.IsNullOrEmpty(txtItemTypeTC.Text)
        bBuildContentTypePartIXT = String.IsNullOrEmpty(txtContentTypePartIXT.Text)
        bBuildContentTypeRevIXT = String.IsNullOrEmpty(txtContentTypeRevIXT.Text)
        bBuildContentTypeDocIXT = String.IsNullOrEmpty(txtContentTypeDocIXT.Text)
    End Sub
    ''' <summary>
    ''' The second step's panel stays disabled until a root folder is entered.
    ''' </summary>
    Private Sub SetEnableForSubFolders()
        pnlStep2.Enabled = Not String.IsNullOrEmpty(txtSMAPFolder.Text)
    End Sub

    ''' <summary>
    ''' Matches the platform to the type of root folder. A URL root forces STORAGE_DIRECTORY and URL
    ''' mode; a local root leaves URL mode. The combo and layout are rebuilt only when one of these
    ''' actually changes. If the file-system lookup throws, nothing is changed.
    ''' </summary>
    Private Sub SetAvailablePlatforms()
        Dim platformsChanged As Boolean = False
        If Not String.IsNullOrEmpty(txtSMAPFolder.Text) Then
            Try
                ' Example: with a file-system root and _urlMode False, typing a URL root sets
                ' platformsChanged True, because _platform differs from STORAGE_DIRECTORY.
                If FileServer.GetFileSystem(txtSMAPFolder.Text) = FILE_SYSTEM.URL Then
                    platformsChanged = (_platform <> STORAGE_DIRECTORY) OrElse (Not _urlMode)
                    _platform = STORAGE_DIRECTORY
                    _urlMode = True
                Else
                    ' Switching back to a local root leaves _platform as it is; only the URL mode
                    ' and the combo contents change.
                    platformsChanged = _urlMode
                    _urlMode = False
                End If
            Catch ex As Exception

            End Try
        End If
        ' SelectPlatform runs after the combo is refilled, and SetControlsByPlatform then redoes
        ' the layout for _platform.
        If platformsChanged Then
            SetPlatformsCombo()
            SelectPlatform()
            SetControlsByPlatform()
        End If
    End Sub

#End Region 'Form Events

#Region " Form Control Events "
    ''' <summary>
    ''' Order on load: saved form state is restored, fixed texts are placed, then the stored
    ''' settings are read. If any step throws, the form closes instead of showing partly loaded
    ''' fields.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            FormSet.GetSet(Me)
            SetControlsByStrings()
            LoadSettingsIntoForm(StdPartsFolder)
        Catch
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Saves form state on every close, including after a successful save and after Cancel.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        FormSet.SaveSet(Me)
    End Sub


    ''' <summary>
    ''' The platform is taken from the selected combo item, or falls back to STANDARDFILESYSTEM when
    ''' nothing is selected, and the layout is redone. This handler also runs when SelectPlatform
    ''' sets SelectedItem from code.
    ''' </summary>
    Private Sub cmbPlatform_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPlatform.SelectedIndexChanged
        If Not cmbPlatform.SelectedItem Is Nothing Then
            _platform = DirectCast(cmbPlatform.SelectedItem, PlatformComboItem).Platform
        Else
            _platform = STANDARDFILESYSTEM
        End If
        SetControlsByPlatform()
    End Sub
    ''' <summary>
    ''' Lets the user pick the root folder. If stored settings are found there, they are loaded and
    ''' announced. Otherwise only the root box is set, which runs the TextChanged chain that builds
    ''' subfolders and adjusts the platform.
    ''' </summary>
    Private Sub btnBrowseSMAPFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSMAPFolder.Click
        Dim strBrowse As String
        Dim strInit As String = ""
        Try
            ' The current box value is used as the starting folder only if it exists; an error in
            ' the existence check just leaves the start empty.
            If FileServer.DirectoryExists(txtSMAPFolder.Text) = True Then strInit = txtSMAPFolder.Text
        Catch ex As Exception
        End Try
        Try
            strBrowse = Core.BrowseDir(Me.Handle, lblSMAPFolder.Text, strInit, False)
            If strBrowse = "" Then Exit Sub

            If FileServer.IsURL(strBrowse) Then
                MsgBox(modLange.strWizURLIsNotRecommended(), MsgBoxStyle.Exclamation, LogMan.strApp)
            End If
            ' On a successful load the root box was already set with the handler switched off, so
            ' no automatic building takes place.
            If LoadSettingsIntoForm(strBrowse) = True Then
                MsgBox(modLange.WizWizardInfoLoaded(), MsgBoxStyle.Information, LogMan.strApp)
            Else
                txtSMAPFolder.Text = strBrowse
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Opens the database picker with the wait cursor shown only while it initialises. Values are
    ''' taken only when the dialog returns OK and reports a change, and they are written both to the
    ''' module values and to Settings.
    ''' </summary>
    Private Sub btnBrowseDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseDatabase.Click
        Cursor = Cursors.WaitCursor

        Dim DbFrm As New frmDB
        DbFrm.Icon = Me.FindForm.Icon
        DbFrm.DbSelect1.InitForm(True)
        Cursor = Cursors.Default

        Dim ret As DialogResult = DbFrm.ShowDialog
        If DbFrm.DbSelect1.DBChanged And ret = DialogResult.OK Then
            ' The literal prefix "xse220_" is removed from the chosen database name before it is
            ' stored. For example, "xse220_Parts" becomes "Parts".
            DBName = DbFrm.DbSelect1.DBNamePending.Replace("xse220_", "")
            DBServer = DbFrm.DbSelect1.ServerPending
            DBServerUser = DbFrm.DbSelect1.UserPending
            DBServerPwd = DbFrm.DbSelect1.PwdPending
            Settings.DBServer = DbFrm.DbSelect1.ServerPending
            Settings.DBName = DbFrm.DbSelect1.DBNamePending.Replace("xse220_", "")
            Settings.DBServerUser = DbFrm.DbSelect1.UserPending
            Settings.DBServerPwd = DbFrm.DbSelect1.PwdPending
        End If
        DbFrm.Dispose()
        ' The box is refreshed from Settings even after Cancel, as long as both server and name
        ' are set. Its TextChanged handler then stops automatic building of the database.
        If Settings.DBServer <> "" AndAlso Settings.DBName <> "" Then txtDatabase.Text = Settings.DBServer + " [" + Settings.DBName + "]"
    End Sub
    ''' <summary>
    ''' Browse for the parts folder, starting from the current value when it exists. Cancelling
    ''' returns an empty string and changes nothing. A chosen folder also updates the output folder
    ''' through txtPartsFolder_TextChanged.
    ''' </summary>
    Private Sub btnBrowsePartsFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowsePartsFolder.Click
        Dim strBrowse As String
        Try
            Try
                If FileServer.DirectoryExists(txtPartsFolder.Text) = True Then
                    strBrowse = Core.BrowseDir(Me.Handle, lblPartsFolder.Text, txtPartsFolder.Text, False)
                Else
                    strBrowse = Core.BrowseDir(Me.Handle, lblPartsFolder.Text, "", False)
                End If
            Catch ex As Exception
                strBrowse = Core.BrowseDir(Me.Handle, lblPartsFolder.Text, "", False)
            End Try
            If strBrowse = "" Then Exit Sub
            txtPartsFolder.Text = strBrowse
            ' Also cleared by the TextChanged handler. It is set here too so the parts folder
            ' stays user-chosen even if the chosen text equals the current text, in which case no
            ' TextChanged event fires.
            bBuildParts = False
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Browse for the working folder of the current platform. An existence check that throws falls
    ''' back to browsing without a start folder. TEAMCENTER_10 has no case and leaves strBrowse
    ''' empty, so the method exits.
    ''' </summary>
    Private Sub btnBrowseWorkingFolder_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowseWorkFolder.Click
        Dim strBrowse As String = String.Empty
        Try
            Try
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        If FileServer.DirectoryExists(txtWorkFolderFS.Text) = True Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, txtWorkFolderFS.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, String.Empty, False)
                        End If
                    Case STORAGE_DIRECTORY
                        If FileServer.DirectoryExists(txtWorkFolderIC.Text) = True Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, txtWorkFolderIC.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, String.Empty, False)
                        End If
                    Case INSIGHTXT
                        If FileServer.DirectoryExists(txtWorkFolderIXT.Text) Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, txtWorkFolderIXT.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, String.Empty, False)
                        End If
                End Select
            Catch ex As Exception
                strBrowse = Core.BrowseDir(Me.Handle, lblWorkingFolder.Text, String.Empty, False)
            End Try
            If strBrowse = String.Empty Then Exit Sub

            ' STORAGE_DIRECTORY and INSIGHTXT store the result converted by FileServer.MakeURL,
            ' which keeps these boxes consistent with the URL rule in CheckWorkAndGenFolder.
            Select Case _platform
                Case STANDARDFILESYSTEM
                    txtWorkFolderFS.Text = strBrowse
                    bBuildWorkFS = False
                Case STORAGE_DIRECTORY
                    strBrowse = FileServer.MakeURL(strBrowse)
                    txtWorkFolderIC.Text = strBrowse
                    bBuildWorkIC = False
                Case INSIGHTXT
                    strBrowse = FileServer.MakeURL(strBrowse)
                    txtWorkFolderIXT.Text = strBrowse
                    bBuildWorkIXT = False
            End Select
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as btnBrowseWorkingFolder_Click, applied to the output folder boxes.
    ''' </summary>
    Private Sub btnBrowseGenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseGenFolder.Click
        Dim strBrowse As String = String.Empty

        Try
            Try
                Select Case _platform
                    Case STANDARDFILESYSTEM
                        If FileServer.DirectoryExists(txtGenFolderFS.Text) = True Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, txtGenFolderFS.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, String.Empty, False)
                        End If

                    Case STORAGE_DIRECTORY
                        If FileServer.DirectoryExists(txtGenFolderIC.Text) = True Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, txtGenFolderIC.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, String.Empty, False)
                        End If
                    Case INSIGHTXT
                        If FileServer.DirectoryExists(txtGenFolderIXT.Text) = True Then
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, txtGenFolderIXT.Text, False)
                        Else
                            strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, String.Empty, False)
                        End If
                End Select
            Catch ex As Exception
                strBrowse = Core.BrowseDir(Me.Handle, lblGenFolder.Text, String.Empty, False)
            End Try
            If strBrowse = "" Then Exit Sub
            ' As for the working folder, the result is passed through MakeURL for
            ' STORAGE_DIRECTORY and INSIGHTXT before it is shown.
            Select Case _platform
                Case STANDARDFILESYSTEM
                    txtGenFolderFS.Text = strBrowse
                    bBuildGenFS = False
                Case STORAGE_DIRECTORY
                    strBrowse = FileServer.MakeURL(strBrowse)
                    txtGenFolderIC.Text = strBrowse
                    bBuildGenIC = False
                Case INSIGHTXT
                    strBrowse = FileServer.MakeURL(strBrowse)
                    txtGenFolderIXT.Text = strBrowse
                    bBuildGenIXT = False
            End Select
        Catch
        End Try
    End Sub

#End Region

#Region "Form field events"
    ''' <summary>
    ''' Every edit of the root folder clears its red marking, enables step two once the box is
    ''' non-empty, rebuilds the eligible subfolders, and re-evaluates whether URL mode applies.
    ''' </summary>
    Private Sub txtSMAPFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMAPFolder.TextChanged
        ' Skipped while LoadSettingsIntoForm sets the box, so loaded values are not replaced.
        If bSmapFolderTextChanged = True Then
            txtSMAPFolder.BackColor = SystemColors.Window
            SetEnableForSubFolders()
            BuildSubFolders()
            SetAvailablePlatforms()
        End If
    End Sub
    ''' <summary>
    ''' Pressing Enter in the root box tries to load stored settings from that folder, warns when it
    ''' is a URL, and then moves focus to the database box whatever the outcome. Any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub txtSMAPFolder_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSMAPFolder.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            Try
                ' `And` evaluates both sides, so DirectoryExists also runs on an empty box; an
                ' exception from it is caught below.
                If txtSMAPFolder.Text <> "" And FileServer.DirectoryExists(txtSMAPFolder.Text) = True Then
                    If FileServer.IsURL((txtSMAPFolder.Text)) Then
                        MsgBox(modLange.strWizURLIsNotRecommended(), MsgBoxStyle.Exclamation, LogMan.strApp)
                    End If
                    If LoadSettingsIntoForm(txtSMAPFolder.Text) = True Then
                        MsgBox(modLange.WizWizardInfoLoaded(), MsgBoxStyle.Information, LogMan.strApp)
                    End If
                End If
            Catch ex As Exception
            End Try
            txtDatabase.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Any change to the database box, including changes made from code, stops BuildSubFolders from
    ''' replacing it. BuildSubFolders restores the flag after its own assignments.
    ''' </summary>
    Private Sub txtDatabase_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatabase.TextChanged
        bBuildDatabase = False
        txtDatabase.BackColor = SystemColors.Window
    End Sub

    Private Sub txtDatabase_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDatabase.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            txtPartsFolder.Focus()
        End If
    End Sub
    ''' <summary>
    ''' The parts folder also drives the output folder on the file system, and on STORAGE_DIRECTORY
    ''' while the output box is disabled. Writing the output box clears its build flag through its
    ''' own handler, so the flag is saved and restored around the write.
    ''' </summary>
    Private Sub txtPartsFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPartsFolder.TextChanged
        bBuildParts = False
        ' Example: with bBuildGenFS True, typing a parts path copies it into txtGenFolderFS, and
        ' the flag stays True, so the output folder keeps following the parts folder.
        Dim bBuildGenFSOwn As Boolean = bBuildGenFS
        Dim bBuildGenICOwn As Boolean = bBuildGenIC
        txtPartsFolder.BackColor = SystemColors.Window
        Select Case _platform
            Case STANDARDFILESYSTEM
                txtGenFolderFS.Text = txtPartsFolder.Text
                bBuildGenFS = bBuildGenFSOwn
            Case STORAGE_DIRECTORY
                ' SetControlsByPlatform disables this box when the root folder is a URL, so in
                ' that case the output folder follows the parts folder.
                If txtGenFolderIC.Enabled = False Then
                    txtGenFolderIC.Text = txtPartsFolder.Text
                    bBuildGenIC = bBuildGenICOwn
                End If
        End Select
    End Sub

    Private Sub txtPartsFolder_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPartsFolder.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            txtWorkFolderIC.Focus()
        End If
    End Sub

    Private Sub txtWorkingFolderFS_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWorkFolderFS.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub
    ''' <summary>
    ''' Like the other field handlers below, any text change ends automatic building for this box
    ''' and clears its red marking.
    ''' </summary>
    Private Sub txtWorkingFolderFS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWorkFolderFS.TextChanged
        bBuildWorkFS = False
        txtWorkFolderFS.BackColor = SystemColors.Window
    End Sub
    Private Sub txtWorkingFolderIC_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWorkFolderIC.TextChanged
        bBuildWorkIC = False
        txtWorkFolderIC.BackColor = SystemColors.Window
    End Sub
    Private Sub txtWorkingFolderIC_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWorkFolderIC.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtWorkFolderIXT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtWorkFolderIXT.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtWorkFolderIXT_TextChanged(sender As Object, e As EventArgs) Handles txtWorkFolderIXT.TextChanged
        bBuildWorkIXT = False
        txtWorkFolderIXT.BackColor = SystemColors.Window
    End Sub

    Private Sub txtGenFolderFS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGenFolderFS.TextChanged
        bBuildGenFS = False
        txtGenFolderFS.BackColor = SystemColors.Window
    End Sub
    Private Sub txtGenFolderFS_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtGenFolderFS.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub
    Private Sub txtGenFolderIC_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtGenFolderIC.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub
    Private Sub txtGenFolderIC_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGenFolderIC.TextChanged
        bBuildGenIC = False
        txtGenFolderIC.BackColor = SystemColors.Window
    End Sub
    Private Sub txtGenFolderIXT_TextChanged(sender As Object, e As EventArgs) Handles txtGenFolderIXT.TextChanged
        bBuildGenIXT = False
        txtGenFolderIXT.BackColor = SystemColors.Window
    End Sub
    Private Sub txtGenFolderIXT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtGenFolderIXT.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

#Region " InsightXT text boxes"
    Private Sub txtContentTypePartIXT_TextChanged(sender As Object, e As EventArgs) Handles txtContentTypePartIXT.TextChanged
        bBuildContentTypePartIXT = False
        txtContentTypePartIXT.BackColor = SystemColors.Window
    End Sub

    Private Sub txtContentTypePartIXT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtContentTypePartIXT.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtContentTypeRevIXT_TextChanged(sender As Object, e As EventArgs) Handles txtContentTypeRevIXT.TextChanged
        bBuildContentTypeRevIXT = False
        txtContentTypeRevIXT.BackColor = SystemColors.Window
    End Sub

    Private Sub txtContentTypeRevIXT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtContentTypeRevIXT.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtContentTypeDocIXT_TextChanged(sender As Object, e As EventArgs) Handles txtContentTypeDocIXT.TextChanged
        bBuildContentTypeDocIXT = False
        txtContentTypeDocIXT.BackColor = SystemColors.Window
    End Sub

    Private Sub txtContentTypeDocIXT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtContentTypeDocIXT.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub
#End Region

#Region "Form TC fields"

    Private Sub txtItemTypeTC_TextChanged(sender As Object, e As EventArgs) Handles txtItemTypeTC.TextChanged
        bBuildItemTypeTC = False
        txtItemTypeTC.BackColor = SystemColors.Window
    End Sub

    Private Sub txtItemTypeTC_KeyUp(sender As Object, e As KeyEventArgs) Handles txtItemTypeTC.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtItemIdPatternTC_KeyUp(sender As Object, e As KeyEventArgs) Handles txtItemIdPatternTC.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

    Private Sub txtRevisionPatternTC_KeyUp(sender As Object, e As KeyEventArgs) Handles txtRevisionPatternTC.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then btnSave.Focus()
    End Sub

#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Resets the form to defaults derived from the root folder. The property combo is always
    ''' rebuilt, but the fields are only reset when a root folder is set. Every build flag is then
    ''' set to True, so later changes of the root folder keep refreshing these defaults.
    ''' </summary>
    Private Sub btnLoadDefaults_Click(sender As Object, e As EventArgs) Handles btnLoadDefaults.Click
        SetPropertiesCombo()
        If txtSMAPFolder.Text <> String.Empty Then
            cmbProperty.Text = GetDefaultPartNameTarget()
            ' Add version defaults to checked only for STANDARDFILESYSTEM and STORAGE_DIRECTORY.
            chkAddVersion.Checked = _platform = eTargetPlatform.STANDARDFILESYSTEM OrElse _platform = eTargetPlatform.STORAGE_DIRECTORY
            DBName = wizDefaultDatabaseName()
            DBServer = DB.Administrative.GetPrefferedLocalSqlInstance()
            DBServerPwd = wizDBDefaultPwd()
            DBServerUser = wizDBDefaultUser()
            Settings.DBName = DBName
            Settings.DBServer = DBServer
            Settings.DBServerPwd = DBServerPwd
            Settings.DBServerUser = DBServerUser
            Settings.IsLocalDBServer = True
            txtDatabase.Text = DBServer + " [" + wizDefaultDatabaseName() + "]"
            ' Same split as BuildSubFolders, but applied to all fields unconditionally: a local
            ' root gets full subfolder names and empty URL boxes, a URL root gets short names in
            ' every platform's boxes.
            If Not FileServer.IsURL(txtSMAPFolder.Text) Then
                txtPartsFolder.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizStandardF)
                txtWorkFolderFS.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingF)
                txtGenFolderFS.Text = txtPartsFolder.Text
                txtWorkFolderIC.Text = String.Empty
                txtGenFolderIC.Text = String.Empty
                txtWorkFolderIXT.Text = String.Empty
                txtGenFolderIXT.Text = String.Empty
            Else
                txtPartsFolder.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizStandardFShort)
                txtWorkFolderFS.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                txtGenFolderFS.Text = txtPartsFolder.Text
                txtWorkFolderIC.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                txtGenFolderIC.Text = txtPartsFolder.Text
                txtWorkFolderIXT.Text = FileServer.BuildPath(Trim(txtSMAPFolder.Text), strWizWorkingFShort)
                txtGenFolderIXT.Text = txtPartsFolder.Text
            End If
            txtItemTypeTC.Text = "Design"
            txtItemIdPatternTC.Text = String.Empty
            txtRevisionPatternTC.Text = String.Empty
            txtContentTypePartIXT.Text = "Part"
            txtContentTypeRevIXT.Text = "Part-Revision"
            txtContentTypeDocIXT.Text = "SESP-Document"
            chkSetReleaseStatusFS.Checked = True
            ColorMeWhite()

        End If
        ' Set after the assignments, because each assignment above has just cleared its flag
        ' through the TextChanged handlers.
        bBuildDatabase = True
        bBuildParts = True
        bBuildWorkFS = True
        bBuildGenFS = True
        bBuildWorkIC = True
        bBuildGenIC = True
        bBuildWorkIXT = True
        bBuildGenIXT = True
        bBuildItemTypeTC = True
        bBuildContentTypePartIXT = True
        bBuildContentTypeRevIXT = True
        bBuildContentTypeDocIXT = True
    End Sub
    ''' <summary>
    ''' Shows the wait cursor while settings are validated and saved. SaveSettingsFromForm closes
    ''' the form itself on success.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Cursor = Cursors.WaitCursor
        SaveSettingsFromForm()
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Opens the help topic "Configuration_Wizard.htm". It is reached both from the help button and
    ''' from the form's HelpRequested event.
    ''' </summary>
    Private Sub ShowHelp()
        Dim frmHelp As SMAP6.Utilities.Help = New SMAP6.Utilities.Help
        frmHelp.ShowHelp(Me, "Configuration_Wizard.htm")
        frmHelp = Nothing
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub
    Private Sub frmMain_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
        ShowHelp()
    End Sub
#End Region

#Region "Form control by settings methods"

    ''' <summary>
    ''' Sets the welcome text and places the platform combo directly after its label, so a longer
    ''' localised label does not overlap it.
    ''' </summary>
    Private Sub SetControlsByStrings()
        lblWelcome.Text = strWizWelcome1()

        cmbPlatform.Left = lblPlatform.Right
    End Sub
    ''' <summary>
    ''' Lays the form out for _platform. Each control's visibility and enabled state come from the
    ''' platform, and some also depend on whether the root folder is a URL. The labels and browse
    ''' buttons are moved to the row of that platform's boxes. The property combo is rebuilt first,
    ''' which resets the part-name target to the platform default.
    ''' </summary>
    Private Sub SetControlsByPlatform()
        SetPropertiesCombo()
        ' A URL root disables the output box and its browse button for STORAGE_DIRECTORY, so the
        ' output folder then follows the parts folder (see txtPartsFolder_TextChanged).
        Dim bIsUrl = FileServer.IsURL(txtSMAPFolder.Text)
        SetEnableForSubFolders()
        grpLocation.Enabled = True
        pnlTC.Visible = _platform = eTargetPlatform.TEAMCENTER_10
        pnlTC.Enabled = pnlTC.Visible

        lblContentType.Visible = _platform = eTargetPlatform.INSIGHTXT
        lblContentType.Enabled = True

        lblGenFolder.Visible = _platform = eTargetPlatform.INSIGHTXT OrElse
                               _platform = eTargetPlatform.INSIGHTCLASSIC OrElse
                               _platform = eTargetPlatform.STANDARDFILESYSTEM
        ' The enabled state covers INSIGHTXT, and STORAGE_DIRECTORY only with a local root. The
        ' file-system output label is shown but kept disabled, because that folder is always
        ' copied from the parts folder.
        lblGenFolder.Enabled = _platform = eTargetPlatform.INSIGHTXT OrElse
                               (_platform = eTargetPlatform.INSIGHTCLASSIC AndAlso bIsUrl = False)
        lblGenFolder.Top = GetGenTopPositionByPlatform(_platform) - 20

        lblWorkingFolder.Visible = _platform = eTargetPlatform.INSIGHTXT OrElse
                                   _platform = eTargetPlatform.INSIGHTCLASSIC OrElse
                                   _platform = eTargetPlatform.STANDARDFILESYSTEM
        lblWorkingFolder.Enabled = lblWorkingFolder.Visible
        lblWorkingFolder.Top = GetGenWorkPositionByPlatform(_platform) - 20

        pnlContentTypes.Visible = _platform = eTargetPlatform.INSIGHTXT
        pnlContentTypes.Enabled = True

        ' The file-system output box is never editable; it is filled only by mirroring the parts
        ' folder.
        txtGenFolderFS.Visible = _platform = eTargetPlatform.STANDARDFILESYSTEM
        txtGenFolderFS.Enabled = False

        txtGenFolderIC.Visible = _platform = eTargetPlatform.INSIGHTCLASSIC
        ' The STORAGE_DIRECTORY and INSIGHTXT output boxes can be edited only with a local root. A
        ' disabled box is also skipped by SetTextboxErr.
        txtGenFolderIC.Enabled = _platform = eTargetPlatform.INSIGHTCLASSIC AndAlso bIsUrl = False

        txtGenFolderIXT.Visible = _platform = eTargetPlatform.INSIGHTXT
        txtGenFolderIXT.Enabled = _platform = eTargetPlatform.INSIGHTXT AndAlso bIsUrl = False

        txtWorkFolderFS.Visible = _platform = eTargetPlatform.STANDARDFILESYSTEM
        txtWorkFolderFS.Enabled = txtWorkFolderFS.Visible

        txtWorkFolderIC.Visible = _platform = eTargetPlatform.INSIGHTCLASSIC
        txtWorkFolderIC.Enabled = txtWorkFolderIC.Visible

        txtWorkFolderIXT.Visible = _platform = eTargetPlatform.INSIGHTXT
        txtWorkFolderIXT.Enabled = txtWorkFolderIXT.Visible

        btnBrowseGenFolder.Visible = _platform = eTargetPlatform.INSIGHTXT OrElse
                                     _platform = eTargetPlatform.INSIGHTCLASSIC OrElse
                                     _platform = eTargetPlatform.STANDARDFILESYSTEM
        btnBrowseGenFolder.Enabled = _platform = eTargetPlatform.INSIGHTXT OrElse
                                     (_platform = eTargetPlatform.INSIGHTCLASSIC AndAlso bIsUrl = False)
        btnBrowseGenFolder.Top = GetGenTopPositionByPlatform(_platform)

        btnBrowseWorkFolder.Visible = _platform = eTargetPlatform.INSIGHTXT OrElse
                                      _platform = eTargetPlatform.INSIGHTCLASSIC OrElse
                                      _platform = eTargetPlatform.STANDARDFILESYSTEM
        btnBrowseWorkFolder.Enabled = btnBrowseWorkFolder.Visible
        btnBrowseWorkFolder.Top = GetGenWorkPositionByPlatform(_platform)

        chkSetReleaseStatusFS.Visible = _platform = eTargetPlatform.STANDARDFILESYSTEM
        ' Add version can be changed on TEAMCENTER_10, INSIGHTXT and the file system. It is forced
        ' on for STORAGE_DIRECTORY and forced off for TEAMCENTER_10 and INSIGHTXT, overriding any
        ' loaded value whenever the layout is redone.
        chkAddVersion.Enabled = _platform = eTargetPlatform.TEAMCENTER_10 OrElse _platform = eTargetPlatform.INSIGHTXT OrElse _platform = eTargetPlatform.STANDARDFILESYSTEM
        If _platform = eTargetPlatform.INSIGHTCLASSIC Then chkAddVersion.Checked = True
        If _platform = eTargetPlatform.TEAMCENTER_10 OrElse _platform = eTargetPlatform.INSIGHTXT Then chkAddVersion.Checked = False
    End Sub

    ''' <summary>
    ''' Returns the Top of the platform's output box, used to line up the label (20 pixels above)
    ''' and the browse button. TEAMCENTER_10 returns 0. Any other value also returns 0, the default
    ''' for an Integer function.
    ''' </summary>
    Private Function GetGenTopPositionByPlatform(storePlatform As eTargetPlatform) As Integer

        Select Case storePlatform
            Case eTargetPlatform.STANDARDFILESYSTEM
                Return txtGenFolderFS.Top
            Case eTargetPlatform.STORAGE_DIRECTORY
                Return txtGenFolderIC.Top
            Case eTargetPlatform.INSIGHTXT
                Return txtGenFolderIXT.Top
            Case eTargetPlatform.TEAMCENTER_10
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Same as GetGenTopPositionByPlatform, but for the working folder box.
    ''' </summary>
    Private Function GetGenWorkPositionByPlatform(storePlatform As eTargetPlatform) As Integer

        Select Case storePlatform
            Case eTargetPlatform.STANDARDFILESYSTEM
                Return txtWorkFolderFS.Top
            Case eTargetPlatform.STORAGE_DIRECTORY
                Return txtWorkFolderIC.Top
            Case eTargetPlatform.INSIGHTXT
                Return txtWorkFolderIXT.Top
            Case eTargetPlatform.TEAMCENTER_10
                Return 0
        End Select
    End Function


#End Region

#Region "   Selectable combo items "
    ''' <summary>
    ''' Refills the platform combo. Outside URL mode it offers STANDARDFILESYSTEM and TEAMCENTER_10;
    ''' in URL mode it stays empty.
    ''' </summary>
    Private Sub SetPlatformsCombo()
        cmbPlatform.Items.Clear()

        ' The order of Add calls sets the order of the entries in the list.
        If Not _urlMode Then
            cmbPlatform.Items.Add(New PlatformComboItem(eTargetPlatform.STANDARDFILESYSTEM))
        End If
        If Not _urlMode Then
            cmbPlatform.Items.Add(New PlatformComboItem(eTargetPlatform.TEAMCENTER_10))
        End If
    End Sub
    ''' <summary>
    ''' Selects the entry matching _platform. If none matches, the selection is left unchanged and
    ''' _platform keeps its value.
    ''' </summary>
    Private Sub SelectPlatform()
        For Each item As PlatformComboItem In cmbPlatform.Items
            If _platform = item.Platform Then
                cmbPlatform.SelectedItem = item
                Return
            End If
        Next
    End Sub

#End Region

#Region "   Helper functions into the module"

    ''' <summary>
    ''' Marks each given box as invalid. Disabled boxes are left alone, so an error in a field the
    ''' user cannot edit shows no colour. The marking is cleared by the box's TextChanged handler or
    ''' by ColorMeWhite.
    ''' </summary>
    Private Sub SetTextboxErr(ParamArray txts() As TextBox)
        For Each tb As TextBox In txts
            If tb.Enabled Then tb.BackColor = Color.MistyRose
        Next
    End Sub


#End Region


End Class
#End Region
