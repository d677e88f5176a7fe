' Runs the standard-parts setup. Main either does a silent configuration pass driven by
' command-line switches or opens the wizard form, and skips both when RegServer.UseSMAP reports a
' wrapper. The module fields mirror the persistent Settings object. LoadSettings copies Settings,
' plus the SMAP folder resolved by the license client, into them; the wizard or the silent path
' adjusts them; SaveSettings then checks and creates each folder, prepares the database through
' CreateDatabases and writes everything back. SaveSettings returns a sum of the TW_* values, zero
' on success and -1 when the user cancels database setup. LoadSettings has to run before
' SaveSettings so that _LoadedDBName, the license client and the folder fields hold the stored
' state.
Imports AlleVia
Imports AlleVia.Common
Imports AlleVia.Debug
Imports SE.CORE
Imports SMAP6.Base
Imports SMAP6.Base.RegServer
Imports System.Windows.Forms


Module modMain
    ''' <summary>
    ''' Defaults for the item type and the three content types. They seed _ItemTypeTC and the
    ''' _ContentType*IXT fields further down, so a save without loaded settings still writes these
    ''' values.
    ''' </summary>
    Friend Const ITEM_TYPE_DEF As String = "Design"
    Friend Const CONTENT_TYPE_PART_DEF As String = "Part"
    Friend Const CONTENT_TYPE_REV_DEF As String = "Part-Revision"
    Friend Const CONTENT_TYPE_DOC_DEF As String = "SESP-Document"

    ''' <summary>
    ''' The bits of the SaveSettings result, one per fault.
    ''' </summary>
    Friend Const TW_SMAP_FOLDER_ERROR As Integer = 2
    ''' <summary>
    ''' Faults are combined by addition, which works because each value is a distinct power of two.
    ''' For example, a result of 192 means both the working folder (64) and the standard folder
    ''' (128) failed, and 192 And TW_STD_FOLDER_ERROR is nonzero.
    ''' </summary>
    Friend Const TW_DB_DS_ERROR As Integer = 4
    Friend Const TW_DB_DS_URL_ERROR As Integer = 8
    Friend Const TW_REGISTRY_ERROR As Integer = 16
    Friend Const TW_WORK_FOLDER_ERROR As Integer = 64
    Friend Const TW_STD_FOLDER_ERROR As Integer = 128
    ''' <summary>
    ''' Set when two of the configured folders produce the same key in the duplicate check near the
    ''' end of SaveSettings.
    ''' </summary>
    Friend Const TW_DIFFERENT_FOLDERS_ERROR As Integer = 4096
    Friend Const TW_SMAP_FOLDER_LONG_PATH_ERROR As Integer = 16384
    Friend Const TW_SMAP_FOLDER_INVALID_CHARS_ERROR As Integer = 32768
    Friend Const TW_WORK_FOLDER_LONG_PATH_ERROR As Integer = 65536
    Friend Const TW_WORK_FOLDER_INVALID_CHARS_ERROR As Integer = 131072
    Friend Const TW_STD_FOLDER_LONG_PATH_ERROR As Integer = 262144
    Friend Const TW_STD_FOLDER_INVALID_CHARS_ERROR As Integer = 524288
    ''' <summary>
    ''' Chosen instead of TW_DB_DS_ERROR when CreateDatabases failed and errDBText holds a message.
    ''' </summary>
    Friend Const TW_DB_DS_ACCESS_ERROR As Integer = 1048576
    Friend Const TW_GEN_FOLDER_LONG_PATH_ERROR As Integer = 2097152
    Friend Const TW_GEN_FOLDER_INVALID_CHARS_ERROR As Integer = 4194304
    Friend Const TW_GEN_FOLDER_ERROR As Integer = 8388608

    ''' <summary>
    ''' Receives the message of a connection or language exception from CreateDatabases through its
    ''' ByRef parameter; SaveSettings reads it to choose which database fault bit to add.
    ''' </summary>
    Friend errDBText As String
    ''' <summary>
    ''' Replaced by a new instance on every LoadSettings call; SaveSettings pushes the SMAP folder
    ''' into it and persists it through SaveSMAPFolder.
    ''' </summary>
    Private LicClient As New Base.Licensing.LicenseClient
    ''' <summary>
    ''' Company name carried from LoadSettings to SaveSettings; SaveSettings turns Nothing into an
    ''' empty string before storing it.
    ''' </summary>
    Private _Firm As String
    Private _DisplayedPartName As String
    ''' <summary>
    ''' Both LoadSettings and SaveSettings reset this to False, and SaveSettings writes False to
    ''' Settings whatever the field holds.
    ''' </summary>
    Private _UseBeforePlace As Boolean = False
    ''' <summary>
    ''' Database name as read by LoadSettings. SaveSettings compares it, ignoring case, with the
    ''' name being saved and records it as OldDBName when they differ.
    ''' </summary>
    Private _LoadedDBName As String = String.Empty
    ''' <summary>
    ''' Outcome of CreateDatabases. SaveSettings maps Cancelled to a -1 return and Failed to one of
    ''' the database fault bits, while Successful adds nothing.
    ''' </summary>
    Private Enum CreateDBResult
        Successful = 0
        Cancelled = 1
        Failed = 2
    End Enum

    ''' <summary>
    ''' Entry point. Visual styles are enabled before any form is created. An exception from the
    ''' setup paths is swallowed, and control then continues to the resource cleanup at the end.
    ''' </summary>
    Sub Main()
        ' Turn on visual styles
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Try

            ' Initialization happens inside the Try, so a failure here also ends in the
            ' swallowed-exception path.
            CommonInit()

            ' When UseWrapper reports True, neither the silent save nor the wizard runs;
            ' interactive starts only show the strSMAPWarning message.
            Dim bUseWrapper As Boolean
            '2.3.1.1

            bUseWrapper = UseWrapper()

            'Parameters to run SMaPManag in silent mode
            Dim strStdPartsFolder As String = ""
            ' IsSilentMode fills these from /SPF and /VER, and both stay empty when the switches
            ' are absent. Even without /S, a /SPF value still reaches the wizard form in the
            ' interactive path.
            Dim strVersion As String = ""

            ' GetCommandLineArgs puts the program path at index 0, and IsSilentMode starts after
            ' it.
            If IsSilentMode(Environment.GetCommandLineArgs(), strStdPartsFolder, strVersion) Then
                If Not bUseWrapper Then
                    ' SaveAsSilent returns False only when no local SQL instance is found; the
                    ' result of SaveSettings itself is not reported back here.
                    If Not SaveAsSilent(strStdPartsFolder, strVersion) Then
                        Exit Sub
                    End If
                End If
            Else
                If Not bUseWrapper Then

                    ' The wizard is created only when ActivateWindow returns zero for strWizForm;
                    ' a nonzero result skips the wizard entirely.
                    If Not (ActivateWindow(strWizForm()) <> 0) Then

                        'Standard call: Running the application with the wizard
                        If Not RegServer.IsCorrectMDACVersion() Then
                            ' An MDAC version that fails the check stops setup before the form is
                            ' created.
                            MsgBox(RegServer.GetMDACMessage, vbCritical, LogMan.strApp)

                            Exit Sub
                        End If

                        ' ShowDialog blocks until the wizard closes. The form is disposed
                        ' explicitly because WinForms does not dispose a form shown modally when
                        ' it closes.
                        Dim fm As New frmMain(strStdPartsFolder)
                        fm.ShowDialog()
                        fm.Dispose()
                    End If

                Else
                    MsgBox(strSMAPWarning, vbInformation, LogMan.strApp)

                End If

            End If

        Catch ex As Exception

        End Try

        ' Runs after both silent and interactive runs, including after an exception has been
        ' swallowed above.
        Base.ConnectWebFileMan.DestoryResources()
    End Sub

    ''' <summary>
    ''' Any failure while reading RegServer.UseSMAP is treated as no wrapper, so setup proceeds
    ''' normally.
    ''' </summary>
    Private Function UseWrapper() As Boolean
        Try
            Return RegServer.UseSMAP
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans every argument after index 0 and compares it ignoring case. /S anywhere turns on
    ''' silent mode; /SPF and /VER take the following argument as their value, and a later
    ''' occurrence overwrites an earlier one. For example, "/s /spf D:\Parts /VER 18" yields True,
    ''' "D:\Parts" and "18". A switch given as the last argument has no next element, so the index
    ''' error is swallowed and the ByRef value stays unchanged. Values are compared against the
    ''' switches too, so a value written as "/S" also enables silent mode.
    ''' </summary>
    Private Function IsSilentMode(ByVal strCommand() As String, _
                                ByRef StdPartsFolder As String, _
                                ByRef Version As String) As Boolean
        Dim iC As Integer
        Dim Silent As Boolean = False
        For iC = 1 To strCommand.Length - 1
            'Silent mode?
            Silent = Silent OrElse (UCase(strCommand(iC)) = "/S")

            If UCase(strCommand(iC)) = "/SPF" Then
                Try
                    'Is a value for the SMaP folder defined at the command line?
                    StdPartsFolder = strCommand(iC + 1)
                Catch
                End Try
            End If

            If UCase(strCommand(iC)) = "/VER" Then
                Try
                    'Is a value for the SMaP version  defined at the command line?
                    Version = strCommand(iC + 1)
                Catch
                End Try
            End If

        Next

        Return Silent

    End Function

    ''' <summary>
    ''' Writes a complete configuration without user interaction. Stored settings are loaded first.
    ''' If LoadSettings reports anything other than zero, defaults are filled in for the platform,
    ''' folders and database. SaveSettings then runs in silent mode, so CreateDatabases skips its
    ''' prompts. Returns False only when no local SQL instance is available; any other failure,
    ''' including a nonzero SaveSettings result or an exception, is swallowed and True is returned.
    ''' </summary>
    Private Function SaveAsSilent(ByVal StdPartsFolder As String, _
                                 ByVal Version As String) As Boolean
        Dim iResult As Integer


        Try
            'Load existing settings
            Try
                'Load settings in a way that no Upgrades will be done
                If StdPartsFolder = "" Then
                    ' Without /SPF the SMAP folder comes from the license client's stored value;
                    ' with /SPF, LoadSettings puts the given folder on the license client first.
                    iResult = LoadSettings()
                Else
                    iResult = LoadSettings(StdPartsFolder)
                End If
            Catch ex As Exception
                ' An exception is handled like a failed load, so the defaults below are applied.
                iResult = -1
            End Try

            ' Any nonzero code replaces the platform, folders and database settings with defaults,
            ' even one that only reports a missing working folder (8). Only a SMAP folder that was
            ' already loaded is kept.
            If iResult <> 0 Then
                'No settings are loaded? Provide Default Values
                If SMAPFolder = "" Then
                    If StdPartsFolder = "" Then
                        ' The default location is wizDefaultStdPartsFolder on the root of the
                        ' drive the program starts from. For example, a startup path on drive C:
                        ' gives C:\ plus that folder name.
                        SMAPFolder = FileServer.BuildPath( _
                            IO.Directory.GetDirectoryRoot( _
                            System.Windows.Forms.Application.StartupPath), _
                            wizDefaultStdPartsFolder)
                    Else
                        Try
                            ' A given folder is converted to its UNC form where possible; if the
                            ' conversion throws, the path is used exactly as given.
                            SMAPFolder = FileServer.GetUNC(StdPartsFolder)
                        Catch ex As Exception
                            SMAPFolder = StdPartsFolder

                        End Try

                    End If

                End If

                ' Silent setup with defaults always configures the Classic platform.
                TargetPlatform = Settings.eTargetPlatform.Classic


                ' URL locations use the short subfolder names and file-system paths the long ones;
                ' SaveSettings and LoadSettings apply the same rule.
                If Not FileServer.IsURL(SMAPFolder) Then
                    StandardFolder = FileServer.BuildPath(SMAPFolder, strWizStandardF)
                    WorkingFolder = FileServer.BuildPath(SMAPFolder, strWizWorkingF)
                Else
                    StandardFolder = FileServer.BuildPath(SMAPFolder, strWizStandardFShort)
                    WorkingFolder = FileServer.BuildPath(SMAPFolder, strWizWorkingFShort)
                End If

                ' Check whether SQL 2017 Express is installed and select this instance as default
                DBServer = DB.Administrative.GetPrefferedLocalSqlInstance()
                ' When no reachable local instance exists, this text is returned, compared
                ' ignoring case; nothing is saved and False is returned.
                If DBServer.Equals("No Accessible Local Instance Found.", StringComparison.OrdinalIgnoreCase) Then
                    Return False
                End If

                DBName = wizDefaultDatabaseName()
                DBServerPwd = wizDBDefaultPwd()
                DBServerUser = wizDBDefaultUser()

                ' The values go both to the module properties, which CreateDatabases reads, and to
                ' Settings, which Settings.SaveSettings persists.
                Settings.DBName = DBName
                Settings.DBServer = DBServer
                Settings.DBServerPwd = DBServerPwd
                Settings.DBServerUser = DBServerUser
                Settings.IsLocalDBServer = True

            End If

            ' SilentMode True makes CreateDatabases connect directly without dialogs. The
            ' bit-coded result is discarded.
            SaveSettings(Version, True)

        Catch

        End Try

        Return True

    End Function


    '2.3.1.1
    ''' <summary>
    ''' Standardroutine zum Schreiben der Registry-Keys des Client
    ''' </summary>
    ''' <param name="Version"></param>
    ''' <returns>Fehlernummer in Bit-Kodierung (0 für ohne Fehler)</returns>
    ''' <remarks>Es werden keine Meldungen angezeigt!</remarks>
    Public Function SaveSettings(Optional ByVal Version As String = "", _
                                 Optional SilentMode As Boolean = False) As Long

        ' Checks run in a fixed order: SMAP folder, database, standard, generation, managed
        ' generation, working, managed working, HTML and versioned subfolders, then the duplicate
        ' check and the settings write. Most checks add their bit and continue, so several faults
        ' can come back together. A URL that is too long or has invalid characters returns at
        ' once. Nothing reaches Settings.SaveSettings unless the sum is still zero just before it.
        ' The SMAP folder and the database setup, however, are committed before the later folder
        ' checks run.
        Dim lRet As Long = 0
        Dim strNavigationFolder As String
        Dim col As Collection
        Dim strErr As String

        ' Settings receives the platform before any folder is checked; the URL length limits below
        ' are looked up per platform.
        Settings.TargetPlatform = _TargetPlatform

        ' Length and character checks apply only when the SMAP folder is a URL. Example: a URL
        ' longer than the platform limit that also fails validation gives 16384 + 32768 = 49152.
        If FileServer.IsURL(_SMAPFolder) Then
            'Maße des Root checken
            If Len(_SMAPFolder) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                lRet = lRet + TW_SMAP_FOLDER_LONG_PATH_ERROR
            End If
            'Generelle Prüfung
            If _TargetPlatform = Settings.eTargetPlatform.TDCE2 Then
                If FileServer.IsURL(_SMAPFolder) = True Then
                    If FileServer.IsValidURL(_SMAPFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                        lRet = lRet + TW_SMAP_FOLDER_INVALID_CHARS_ERROR
                    End If
                Else
                    If FileServer.IsValidPath(_SMAPFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                        lRet = lRet + TW_SMAP_FOLDER_INVALID_CHARS_ERROR
                    End If
                End If
            Else
                If FileServer.IsValidPath(_SMAPFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                    lRet = lRet + TW_SMAP_FOLDER_INVALID_CHARS_ERROR
                End If
            End If
        End If

        ' Existence is examined only when the URL checks passed. A missing folder is created if
        ' folder creation is enabled and is otherwise a TW_SMAP_FOLDER_ERROR; an existing folder
        ' must still pass IsValidPath.
        If lRet = 0 Then

            If FileServer.DirectoryExists(_SMAPFolder) = False Then
                If _CreatingOfFolders = True Then
                    Try
                        Call FileServer.CreateDir(_SMAPFolder)
                    Catch oExcept As Exception
                        lRet = lRet + 34
                    End Try
                Else

                    lRet = lRet + TW_SMAP_FOLDER_ERROR
                End If

            Else
                If FileServer.IsValidPath(_SMAPFolder) = False Then
                    lRet = lRet + TW_SMAP_FOLDER_ERROR
                End If
            End If
        End If

        ' Any SMAP folder fault ends the save here, before the license client, the database or
        ' Settings are touched.
        If lRet > 0 Then
            SaveSettings = lRet
            Exit Function
        End If

        ' From here on the SMAP folder is committed: Settings, the license client and its
        ' persisted copy all hold it, even if a later check fails.
        Settings.SMAPFolder = _SMAPFolder
        LicClient.SMAPFolder = _SMAPFolder
        LicClient.SaveSMAPFolder()

        If Len(_Firm) = 0 Then
            _Firm = String.Empty
        End If
        Settings.Firm = _Firm

        ' Database setup runs before the remaining folders are checked. Cancel returns -1 at once,
        ' which callers can tell apart from the positive fault sums; a failure adds one database
        ' bit and the save continues.
        Select Case CreateDatabases(errDBText, SilentMode)
            Case CreateDBResult.Cancelled
                lRet = -1
                Return lRet

            Case CreateDBResult.Failed
                ' An empty errDBText means the failure came without a connection or language
                ' exception message.
                If errDBText = String.Empty Then
                    lRet = lRet + TW_DB_DS_ERROR
                Else
                    lRet = lRet + TW_DB_DS_ACCESS_ERROR
                End If

        End Select

        ' Records the previous database name only when the name changed, ignoring case. For
        ' example, loaded "Parts" and saved "PARTS" leave OldDBName as LoadSettings set it.
        If UCase(Settings.DBName) <> UCase(_LoadedDBName) Then
            Settings.OldDBName = _LoadedDBName
        End If

        'Modell TC:INTEGRATION:2008.07.03 BEGIN
        If Not String.IsNullOrEmpty(_StandardFolder) Then
            ' The standard folder must not be empty. For a URL, length and character faults return
            ' immediately. A missing folder is created when allowed; a missing folder with
            ' creation disabled adds no fault here. The path is stored on Settings whenever it is
            ' non-empty, even if creation failed.
            If FileServer.IsURL(_StandardFolder) Then
                Dim bError As Boolean = False
                'Maße des Root checken
                If Len(_StandardFolder) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                    lRet = lRet + TW_STD_FOLDER_LONG_PATH_ERROR
                    bError = True
                End If
                'Generelle Prüfung
                If FileServer.IsValidURL(_StandardFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                    lRet = lRet + TW_STD_FOLDER_INVALID_CHARS_ERROR
                    bError = True
                End If
                If bError Then
                    SaveSettings = lRet
                    Exit Function
                End If
            End If
            If FileServer.DirectoryExists(_StandardFolder) = False Then
                If _CreatingOfFolders = True Then

                    Try
                        Call FileServer.CreateDir(_StandardFolder)
                    Catch ex As Exception
                        lRet = lRet + TW_STD_FOLDER_ERROR
                    End Try

                End If
            Else
                If FileServer.IsValidPath(_StandardFolder) = False Then
                    lRet = lRet + TW_STD_FOLDER_ERROR
                End If
            End If
            Settings.StandardFolder = _StandardFolder

        Else
            'leeres Verzeichnis ist nicht erlaubt
            lRet = lRet + TW_STD_FOLDER_ERROR
        End If

        ' The generation folder depends on the platform. Classic reuses the standard folder. TDCE2
        ' does so only for a URL SMAP folder and otherwise keeps the loaded value. TCIntegration
        ' uses a fixed subfolder of the SMAP folder. MngIntegration chooses between an old and a
        ' new subfolder name.
        Select Case _TargetPlatform
            Case Settings.eTargetPlatform.Classic
                _GenFolder = _StandardFolder
            Case Settings.eTargetPlatform.TDCE2
                If (FileServer.IsURL(SMAPFolder)) Then
                    _GenFolder = _StandardFolder
                End If
            Case Settings.eTargetPlatform.TCIntegration
                _GenFolder = FileServer.BuildPath(_SMAPFolder, strWizGenTCF)
            Case Settings.eTargetPlatform.MngIntegration
                ' 18.07.2012 - Aggiunta Maschera Info
                'SMAP-109 Gestione Info Menus
                _GenFolder = GetInsightXTGenFolderName(_SMAPFolder)
        End Select

        ' Checked like the standard folder, except that an existing generation folder is not
        ' passed through IsValidPath; an empty value adds TW_GEN_FOLDER_ERROR and is not written
        ' to Settings.
        If Not String.IsNullOrEmpty(_GenFolder) Then
            If FileServer.IsURL(_GenFolder) Then
                Dim bError As Boolean = False
                'Maße des Root checken
                If Len(_GenFolder) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                    lRet = lRet + TW_GEN_FOLDER_LONG_PATH_ERROR
                    bError = True
                End If

                'Generelle Prüfung
                If FileServer.IsValidURL(_GenFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                    lRet = lRet + TW_GEN_FOLDER_INVALID_CHARS_ERROR
                    bError = True
                End If

                If bError Then
                    SaveSettings = lRet
                    Exit Function
                End If
            End If
            If FileServer.DirectoryExists(_GenFolder) = False Then
                If _CreatingOfFolders = True Then

                    Try
                        Call FileServer.CreateDir(_GenFolder)
                    Catch ex As Exception
                        lRet = lRet + TW_GEN_FOLDER_ERROR
                    End Try

                End If
            End If
            Settings.GenFolder = _GenFolder
        Else
            'leeres Verzeichnis ist nicht erlaubt
            lRet = lRet + TW_GEN_FOLDER_ERROR
        End If

        'IXT12 Manage Connection
        If _TargetPlatform = Settings.eTargetPlatform.MngIntegration Then
            ' Only for MngIntegration: the second generation folder is required, and spaces are
            ' removed before URL validation, so a URL with spaces is judged on its other
            ' characters. It reuses the generation fault bits and is neither created nor checked
            ' for existence.
            If Not String.IsNullOrEmpty(_GenFolderMng) Then
                If FileServer.IsURL(_GenFolderMng) Then
                    Dim bError As Boolean = False
                    'Maße des Root checken
                    If Len(_GenFolderMng) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                        lRet = lRet + TW_GEN_FOLDER_LONG_PATH_ERROR
                        bError = True
                    End If

                    'Generelle Prüfung

                    If FileServer.IsValidURL(_GenFolderMng.Replace(" ", ""), Core.DbLanguage, strErr, 0, 0) = False Then
                        lRet = lRet + TW_GEN_FOLDER_INVALID_CHARS_ERROR
                        bError = True
                    End If

                    If bError Then
                        SaveSettings = lRet
                        Exit Function
                    End If
                End If
                Settings.GenFolderManage = _GenFolderMng
            Else
                'leeres Verzeichnis ist nicht erlaubt
                lRet = lRet + TW_GEN_FOLDER_ERROR
            End If
        End If

        ' For both integration platforms the working folder is derived as the long-named working
        ' subfolder of the SMAP folder, replacing any value set through the WorkingFolder
        ' property.
        If TargetPlatform = Settings.eTargetPlatform.TCIntegration OrElse _
        TargetPlatform = Settings.eTargetPlatform.MngIntegration Then
            '2.1.3.4
            _WorkingFolder = FileServer.BuildPath(SMAPFolder, strWizWorkingF)
        End If

        ' Same pattern as the standard folder: empty is a fault, URL length or character faults
        ' return at once, a missing folder is created when allowed, and an existing one must pass
        ' IsValidPath.
        If Not String.IsNullOrEmpty(_WorkingFolder) Then
            If FileServer.IsURL(_WorkingFolder) Then
                Dim bError As Boolean = False
                'Maße des Root checken
                If Len(_WorkingFolder) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                    lRet = lRet + TW_WORK_FOLDER_LONG_PATH_ERROR
                    bError = True
                End If

                'Generelle Prüfung

                If FileServer.IsValidURL(_WorkingFolder, Core.DbLanguage, strErr, 0, 0) = False Then
                    lRet = lRet + TW_WORK_FOLDER_INVALID_CHARS_ERROR
                    bError = True
                End If

                If bError Then
                    SaveSettings = lRet
                    Exit Function
                End If
            End If
            If FileServer.DirectoryExists(_WorkingFolder) = False Then
                If _CreatingOfFolders = True Then
                    Try
                        Call FileServer.CreateDir(_WorkingFolder)
                    Catch ex As Exception
                        lRet = lRet + TW_WORK_FOLDER_ERROR
                    End Try

                End If
            Else
                If FileServer.IsValidPath(_WorkingFolder) = False Then
                    lRet = lRet + TW_WORK_FOLDER_ERROR
                End If
            End If
            Settings.WorkingFolder = _WorkingFolder
        Else
            'leeres Verzeichnis ist nicht erlaubt
            lRet = lRet + TW_WORK_FOLDER_ERROR
        End If

        'IXT12 Manage Connection
        If _TargetPlatform = Settings.eTargetPlatform.MngIntegration Then
            ' The MngIntegration working folder follows the managed generation folder check, with
            ' spaces stripped before URL validation and the working-folder bits used.
            If Not String.IsNullOrEmpty(_WorkingFolderMng) Then
                If FileServer.IsURL(_WorkingFolderMng) Then
                    Dim bError As Boolean = False
                    'Maße des Root checken
                    If Len(_WorkingFolderMng) > FileServer.URL_MAX_ROOT_LENGTH(_TargetPlatform) Then
                        lRet = lRet + TW_WORK_FOLDER_LONG_PATH_ERROR
                        bError = True
                    End If

                    'Generelle Prüfung

                    If FileServer.IsValidURL(_WorkingFolderMng.Replace(" ", ""), Core.DbLanguage, strErr, 0, 0) = False Then
                        lRet = lRet + TW_WORK_FOLDER_INVALID_CHARS_ERROR
                        bError = True
                    End If

                    If bError Then
                        SaveSettings = lRet
                        Exit Function
                    End If
                End If
                Settings.WorkingFolderManage = _WorkingFolderMng
            Else
                lRet = lRet + TW_WORK_FOLDER_ERROR
            End If
        End If

        'Modell TC:INTEGRATION:2008.07.03 END
        _CategoryDescriptionFolder = FileServer.BuildPath(_SMAPFolder, "HTML")
        ' The HTML folder is rebuilt as the SMAP folder plus HTML every time, overriding the
        ' CategoryDescriptionFolder property; it is created if missing but not validated.
        If FileServer.DirectoryExists(_CategoryDescriptionFolder) = False Then
            If _CreatingOfFolders = True Then

                Try
                    Call FileServer.CreateDir(_CategoryDescriptionFolder)
                Catch ex As Exception
                    lRet = lRet + 256
                End Try

            End If

        End If

        Settings.HTMLFolder = _CategoryDescriptionFolder

        ' The versioned subfolder name is the parts base name plus "_V" and a version, and a /VER
        ' value overrides VersionOfStandardParts. Example: version "18" with a file-system SMAP
        ' folder gives the standard folder plus strWiz3DStandardParts & "_V18"; without /VER the
        ' default gives "_V17.00". URL SMAP folders use the short base name.
        If Not FileServer.IsURL(_SMAPFolder) Then
            'Version hinzufügen
            'Version über Kommandozeile überdefinieren
            If Len(Version) > 0 Then
                _StandardPartsVersioningSubFolder = _
                    FileServer.BuildPath(_StandardFolder, _
                                         strWiz3DStandardParts & "_V" & Version)
            Else
                _StandardPartsVersioningSubFolder = _
                    FileServer.BuildPath(_StandardFolder, _
                        strWiz3DStandardParts & "_V" & _VersionOfStandardParts)
            End If
        Else
            'Version hinzufügen
            'Version über Kommandozeile überdefinieren
            If Len(Version) > 0 Then
                _StandardPartsVersioningSubFolder = _
                    FileServer.BuildPath(_StandardFolder, _
                                         strWiz3DStandardPartsShort & "_V" & Version)
            Else
                _StandardPartsVersioningSubFolder = _
                    FileServer.BuildPath(_StandardFolder, _
                        strWiz3DStandardPartsShort & "_V" & _VersionOfStandardParts)
            End If

        End If

        ' The subfolders from here on are created without checking for existence first. Each
        ' creation failure adds a fixed value to the result, and the two preview folders and the
        ' navigation folder share the same value.
        If _CreatingOfFolders = True Then
            Try
                Call FileServer.CreateDir(_StandardPartsVersioningSubFolder)
            Catch ex As Exception
                lRet = lRet + 1024
            End Try
        End If

        ' Parent parts live inside the versioned folder, so they follow the version chosen above.
        If Not FileServer.IsURL(_SMAPFolder) Then
            _ParentPartsSubfolder = _
                FileServer.BuildPath(_StandardPartsVersioningSubFolder, strWizParentParts)
        Else
            _ParentPartsSubfolder = _
                FileServer.BuildPath(_StandardPartsVersioningSubFolder, strWizParentPartsShort)
        End If

        If _CreatingOfFolders = True Then
            Try
                Call FileServer.CreateDir(_ParentPartsSubfolder)
            Catch ex As Exception
                lRet = lRet + 2048
            End Try
        End If

        '3D Standardteile: Vorschau
        _PreviewsSubfolder = _
            FileServer.BuildPath(_StandardFolder, strPreviews)

        ' Both preview folders and the navigation folder sit directly under the standard folder,
        ' independent of the version.
        If _CreatingOfFolders = True Then
            Try
                Call FileServer.CreateDir(_PreviewsSubfolder)
            Catch ex As Exception
                lRet = lRet + 512
            End Try

        End If

        '3D Standardteile: Vorschau2
        _PreviewsSubfolder2 = _
            FileServer.BuildPath(_StandardFolder, strPreviews2)

        If _CreatingOfFolders = True Then
            Try
                Call FileServer.CreateDir(_PreviewsSubfolder2)
            Catch ex As Exception
                lRet = lRet + 512
            End Try

        End If

        strNavigationFolder = FileServer.BuildPath(_StandardFolder, strNavigation)

        If _CreatingOfFolders Then
            Try
                Call FileServer.CreateDir(strNavigationFolder)
            Catch ex As Exception
                lRet = lRet + 512
            End Try

        End If

        ' The remaining options are copied to Settings without validation.
        Settings.ContentTypePartIXT = _ContentTypePartIXT
        Settings.ContentTypeRevIXT = _ContentTypeRevIXT
        Settings.ContentTypeDocIXT = _ContentTypeDocIXT
        Settings.ItemTypeTC = _ItemTypeTC
        Settings.ItemIDPatternTC = _ItemIdPatternTC
        Settings.RevisionPatternTC = _RevisionPatternTC
        ' A positive property id selects the standard property and clears the custom name; zero or
        ' a negative id selects the custom name and stores -1 as the id. With the default id 5,
        ' the part name goes to standard property 5. LoadSettings reverses this mapping.
        If (_PropertyIdForStoringPartName > 0) Then
            Settings.WritePartNameIn = Settings.eWritePartNameIn.Standard
            Settings.WritePartNameInStandard = _PropertyIdForStoringPartName
            Settings.WritePartNameInCustom = String.Empty
        Else
            Settings.WritePartNameIn = Settings.eWritePartNameIn.Custom
            Settings.WritePartNameInStandard = -1
            Settings.WritePartNameInCustom = _PropertyNameForStoringPartName
        End If

        'über Obere Registry. Die Formulierung lautet ab Version 1.3 -->
        '... und erfüllen. 
        _UseBeforePlace = False
        Settings.UseBeforePlace = False

        ' Overwrite mode is written unconditionally and has no module field.
        Settings.OverwritePartsMode = Settings.eOverwritePartsMode.Overwrite

        ' LoadSettings turns the stored mode back into this flag, treating anything other than
        ' Embed as linking.
        If _EmbedObjectInDraft Then
            Settings.PlaceToDraftMode = Settings.ePlaceToDraftMode.Embed
        Else
            Settings.PlaceToDraftMode = Settings.ePlaceToDraftMode.Link

        End If

        Settings.UseHTML = _UseCategoryDescription

        Settings.CopyToWorkingFolder = _CopyToWorkingFolder
        Settings.AccessCopyToWorkingFolder = _AccessCopyToWorkingFolder

        Settings.ReadOnlyAfterGenerate = _ReadOnlyAfterGenerate

        'Version als Teil des Regeltexts
        Settings.AddVersion = _bAddVersion

        ' Duplicate check: each folder relevant to the platform is added with its own path as key,
        ' and Collection.Add throws when a key is already present, comparing keys without regard
        ' to case. For example, a Classic setup whose working folder equals the standard folder
        ' fails on the working folder and gets TW_DIFFERENT_FOLDERS_ERROR once; the remaining
        ' folders are not compared after the first clash. TCIntegration compares only the three
        ' common folders.
        col = New Collection

        Try
            col.Add(_SMAPFolder, _SMAPFolder)

            col.Add(_StandardFolder, _StandardFolder)
            col.Add(_CategoryDescriptionFolder, _CategoryDescriptionFolder)
            Select Case _TargetPlatform
                Case Settings.eTargetPlatform.Classic
                    col.Add(_WorkingFolder, _WorkingFolder)
                Case Settings.eTargetPlatform.TDCE2
                    col.Add(_WorkingFolder, _WorkingFolder)
                    If Not FileServer.IsURL(SMAPFolder) Then
                        col.Add(_GenFolder, _GenFolder)
                    End If

                Case Settings.eTargetPlatform.MngIntegration
                    col.Add(_GenFolderMng, _GenFolderMng)
                    col.Add(_WorkingFolderMng, _WorkingFolderMng)
            End Select

        Catch ex As Exception
            lRet = lRet + TW_DIFFERENT_FOLDERS_ERROR
        End Try


        ' The settings write is skipped if any fault was collected, including the database, HTML
        ' and subfolder failures above.
        If lRet > 0 Then
            SaveSettings = lRet
            Exit Function
        End If

        ' Settings.SaveSettings returning False and throwing are handled the same way.
        Try
            If Not Settings.SaveSettings Then
                lRet = lRet + TW_REGISTRY_ERROR
            End If
        Catch ex As Exception
            lRet = lRet + TW_REGISTRY_ERROR
        End Try

        If lRet > 0 Then
            SaveSettings = lRet
            Exit Function
        End If

        ' The database type goes to the machine-wide settings only after everything else was
        ' saved; LoadSettings resets it to "3" whenever it completes.
        RegServer.SaveMachineTopSetting("DBType", _DBType)

        SaveSettings = lRet
    End Function

    ''' <summary>
    ''' Chooses the MngIntegration generation folder under the given SMAP folder. The older folder
    ''' name wins when that directory already exists; otherwise the current default name is
    ''' returned. The directory is not created here.
    ''' </summary>
    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase")>
    Friend Function GetInsightXTGenFolderName(smapFolder As String) As String
        ' 06.12.2012 - 3.6.3.5 =>  3.6.3.7
        ' Previous 'GenIXT' folder name
        Dim folder As String
        Dim strOld As String

        strOld = FileServer.BuildPath(smapFolder, strWizGenIXTOldF)
        If FileServer.DirectoryExists(strOld) Then
            'Exists the old folder?
            GetInsightXTGenFolderName = strOld
        Else
            'Use the new (and default) folder
            ' 06.12.2012 - 3.6.3.6 =>  3.6.3.7
            folder = FileServer.BuildPath(smapFolder, strWizGenIXTF)
            GetInsightXTGenFolderName = folder

        End If
    End Function


    '2.2.2.6
    ''' <summary>
    ''' Gets the settings stored in the registry and initializes the values.
    ''' </summary>
    Public Function LoadSettings(Optional ByVal SMAPFolder As String = "") As Integer
        ' Reads stored settings through Settings.LoadSettings and copies them into the module
        ' fields that the wizard and SaveSettings use. The return is a sum of codes. 2 means the
        ' SMAP folder could not be resolved and returns before any field is copied. 65536 reports
        ' a library error. 4, 8 and 16 report a missing SMAP, working or standard folder after a
        ' successful load. For example, a load whose working and standard folders are both missing
        ' returns 24, and the fields are still filled.
        Dim lRet As Integer
        Dim iResult As Settings.LOAD_SETTINGS_RESULT

        Dim newSettings As Settings

        ' The new instance replaces the one used so far; SaveSettings later writes the SMAP folder
        ' through it.
        LicClient = New Base.Licensing.LicenseClient

        lRet = 0

        newSettings = New Settings
        If Not String.IsNullOrWhiteSpace(SMAPFolder) Then
            'The real SMAP Folder given at command line precedes the folder given in registry
            LicClient.SMAPFolder = SMAPFolder
        End If

        iResult = Settings.LoadSettings(LicClient, True)
        Select Case iResult
            Case Settings.LOAD_SETTINGS_RESULT.NoError
                If Not FileServer.DirectoryExists(Settings.SMAPFolder) Then
                    lRet = lRet + 4
                End If
                If Not FileServer.DirectoryExists(Settings.WorkingFolder) Then
                    lRet = lRet + 8
                End If
                If Not FileServer.DirectoryExists(Settings.StandardFolder) Then
                    lRet = lRet + 16
                End If
            Case Settings.LOAD_SETTINGS_RESULT.DLLError
                lRet = lRet + 65536
            Case Settings.LOAD_SETTINGS_RESULT.SMAPFolderError
                lRet = lRet + 2
                LoadSettings = lRet
                Exit Function
        End Select

        _Firm = Settings.Firm
        _DBServer = Settings.DBServer
        _LoadedDBName = Settings.DBName
        Settings.OldDBName = _LoadedDBName
        ' A blank server name or a database name ending in .mdb, checked ignoring case, resets the
        ' database to the default name on the preferred local SQL instance with default
        ' credentials.
        If (Settings.DBServer.Length = 0) OrElse Settings.DBName.ToLower.EndsWith(".mdb") Then
            DBName = wizDefaultDatabaseName()
            DBServer = DB.Administrative.GetPrefferedLocalSqlInstance()
            DBServerPwd = wizDBDefaultPwd()
            DBServerUser = wizDBDefaultUser()

            Settings.DBName = DBName
            Settings.DBServer = DBServer
            Settings.DBServerPwd = DBServerPwd
            Settings.DBServerUser = DBServerUser
            Settings.IsLocalDBServer = True
        Else
            ' Always use the Name of the new default DB
            If Settings.VerzionSAC < 400 Then
                ' When VerzionSAC is below 400, for example 350, the stored server is kept but the
                ' database name is switched to the default.
                DBName = wizDefaultDatabaseName()
                Settings.DBName = DBName
            End If

        End If

        ' For VerzionSAC of 400 or more, the stored name is taken unless it ends in .mdb. In the
        ' branches above, DBName was already set through its property, which writes the same
        ' field.
        If Not (Settings.DBName.ToLower.EndsWith(".mdb")) AndAlso (Settings.VerzionSAC >= 400) Then
            _DBName = Settings.DBName
        End If

        ' The database type is fixed to "3" regardless of what was stored; SaveSettings writes it
        ' back.
        _DBType = "3"
        _DBServerUser = Settings.DBServerUser
        _DBServerPwd = Settings.DBServerPwd

        '2.0.1.1
        _SMAPFolder = LicClient.SMAPFolder


        ' The working, standard and generation folders come from Settings, while the SMAP folder
        ' above comes from the license client, so a folder given with /SPF replaces only the SMAP
        ' folder.
        _WorkingFolder = Settings.WorkingFolder
        _WorkingFolderMng = Settings.WorkingFolderManage
        _StandardFolder = Settings.StandardFolder
        _GenFolder = Settings.GenFolder

        '2.3.1.3 
        _GenFolderMng = Settings.GenFolderManage

        _ContentTypePartIXT = Settings.ContentTypePartIXT
        _ContentTypeRevIXT = Settings.ContentTypeRevIXT
        _ContentTypeDocIXT = Settings.ContentTypeDocIXT
        _ItemTypeTC = Settings.ItemTypeTC
        _ItemIdPatternTC = Settings.ItemIDPatternTC
        _RevisionPatternTC = Settings.RevisionPatternTC

        _TargetPlatform = Settings.TargetPlatform

        ' The name uses "_V" and the default version. Example:
        ' StandardFolder\<strWiz3DStandardParts>_V17.00.
        If Not FileServer.IsURL(_SMAPFolder) Then
            ' Only the default version is used here; a version given with /VER is applied later by
            ' SaveSettings, which rebuilds these paths.
            _StandardPartsVersioningSubFolder = _
                FileServer.BuildPath(_StandardFolder, _
                    strWiz3DStandardParts & "_V" & _VersionOfStandardParts)
            _ParentPartsSubfolder = _
                FileServer.BuildPath(_StandardPartsVersioningSubFolder, _
                    strWizParentParts)
        Else
            _StandardPartsVersioningSubFolder = _
                FileServer.BuildPath(_StandardFolder, _
                    strWiz3DStandardPartsShort & "_V" & _VersionOfStandardParts)
            _ParentPartsSubfolder = _
                FileServer.BuildPath(_StandardPartsVersioningSubFolder, _
                    strWizParentPartsShort)
        End If
        _PreviewsSubfolder = _
            FileServer.BuildPath(_StandardFolder, strPreviews)

        _PreviewsSubfolder2 = _
            FileServer.BuildPath(_StandardFolder, strPreviews2)

        _Prefix = Settings.SeparatorPrefix
        _Suffix = Settings.SeparatorSuffix

        _CategoryDescriptionFolder = Settings.HTMLFolder

        _UseBeforePlace = False

        ' Any mode other than Embed becomes False; SaveSettings writes only Embed or Link back.
        _EmbedObjectInDraft = (Settings.PlaceToDraftMode = Settings.ePlaceToDraftMode.Embed)

        _UseCategoryDescription = Settings.UseHTML

        _CopyToWorkingFolder = Settings.CopyToWorkingFolder
        _AccessCopyToWorkingFolder = Settings.AccessCopyToWorkingFolder

        ' Mirror of the mapping in SaveSettings: Standard mode yields the property id and an empty
        ' name, while Custom yields -1 and the stored name.
        If (Settings.WritePartNameIn = Settings.eWritePartNameIn.Standard) Then
            _PropertyIdForStoringPartName = Settings.WritePartNameInStandard
            _PropertyNameForStoringPartName = String.Empty
        Else
            _PropertyIdForStoringPartName = -1
            _PropertyNameForStoringPartName = Settings.WritePartNameInCustom
        End If

        _ReadOnlyAfterGenerate = Settings.ReadOnlyAfterGenerate

        _bAddVersion = Settings.AddVersion

        LoadSettings = lRet

    End Function

    ''' <summary>
    ''' Prepares the database before saving. In silent mode all checks and dialogs are skipped and
    ''' only ConnectDB runs. Otherwise the server must answer, and if no database with the "xse220_"
    ''' prefix exists, the user is asked about older ones. For the prefixes xse219_ through xse105_,
    ''' Yes migrates, No goes on to connect and Cancel aborts. For xse104_ or xsmp10se_, No returns
    ''' Successful without connecting and Yes connects. Connection and language exceptions copy
    ''' their message to ErrText; any other exception returns Failed and leaves ErrText untouched.
    ''' </summary>
    Private Function CreateDatabases(ByRef ErrText As String, SilentMode As Boolean) As CreateDBResult

        Try
            If (Not SilentMode) Then
                If Not DBCreator.IsServerOn(DBServer, DBServerUser, DBServerPwd) Then
                    ' An unreachable server is turned into a DBCannotConnectException, so it ends
                    ' in the same Catch as connection failures raised inside DBCreator and returns
                    ' Failed.
                    Throw New DB.DBCannotConnectException("")
                End If

                If Not DBCreator.IsDBExist(DBServer, "xse220_", DBName, DBServerUser, DBServerPwd) Then

                    ' DB Migration from xse219 or before
                    Dim dbPrefix As String = Nothing
                    ' Prefixes are checked in the order written, and the first prefix with an
                    ' existing database is the one migrated, even if databases with later prefixes
                    ' also exist.
                    If IsMigrationDB(dbPrefix, "xse219_", "xse110_", "xse109_", "xse108_", "xse107_", "xse106_", "xse105_") Then

                        Dim result As DialogResult = System.Windows.Forms.MessageBox.Show( _
                            Singleton(Of LRS).Instance("wizOldDBMigrateCreateNew", "#<wizOldDBMigrateCreateNew>"), _
                            LogMan.strApp, _
                            MessageBoxButtons.YesNoCancel, _
                            MessageBoxIcon.Exclamation, _
                            MessageBoxDefaultButton.Button1, _
                            CType(&H40000, MessageBoxOptions))

                        If result = DialogResult.Cancel Then
                            Return CreateDBResult.Cancelled
                        End If

                        If result = DialogResult.Yes Then
                            Dim errMsg As String = String.Empty
                            ' DBName is passed for both name arguments, and dbPrefix carries the
                            ' prefix that IsMigrationDB found.
                            Dim migrateResult As Boolean = DBCreator.MigrateDB( _
                                DBServer, _
                                DBServerUser, _
                                DBServerPwd, _
                                DBName, _
                                DBName, _
                                dbPrefix, _
                                errMsg)

                            ' A failed migration is shown here together with errMsg and returns
                            ' Failed without setting ErrText.
                            If Not migrateResult Then
                                System.Windows.Forms.MessageBox.Show( _
                                    (Singleton(Of LRS).Instance("wizMigrationErr", "#<wizMigrationErr>") & Environment.NewLine & errMsg), _
                                    LogMan.strApp, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error, _
                                    MessageBoxDefaultButton.Button1, _
                                    CType(&H40000, MessageBoxOptions))

                                Return CreateDBResult.Failed
                            End If


                        End If


                    Else 'If IsMigrationDB(dbPrefix, "xse219_", "xse110_", ....

                        ' Databases with these prefixes are not migrated. The user only chooses
                        ' whether to go on; No leaves the database untouched and reports success.
                        If DBCreator.IsDBExist(DBServer, "xse104_", DBName, DBServerUser, DBServerPwd) OrElse _
                            DBCreator.IsDBExist(DBServer, "xsmp10se_", DBName, DBServerUser, DBServerPwd) Then
                            If System.Windows.Forms.MessageBox.Show( _
                                Singleton(Of LRS).Instance("wizOldDBCreateNew", "#<wizOldDBCreateNew>"), LogMan.strApp, _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Exclamation, _
                                MessageBoxDefaultButton.Button1, _
                                CType(&H40000, MessageBoxOptions)) = DialogResult.No Then
                                Return CreateDBResult.Successful
                            Else
                                'Create new database
                            End If
                        End If

                    End If 'If IsMigrationDB(dbPrefix, "xse219_", "xse110_", ....

                End If

            End If

            ' Reached on silent runs, after a migration, after answering No to migration, and when
            ' no older database exists; it receives the standard property cache and the current
            ' platform.
            DBCreator.ConnectDB(DBServer, _
                                  DBName, _
                                  DBServerUser, _
                                  DBServerPwd, _
                                  Document.Cache.StdProperties, _
                                  TargetPlatform, _
                                  False)


            Return CreateDBResult.Successful

        Catch ex As DB.DBCannotConnectException
            ErrText = ex.Message

            Return CreateDBResult.Failed
        Catch ex As MultiLangException
            ErrText = ex.Message

            Return CreateDBResult.Failed
        Catch ex As Exception

            Return CreateDBResult.Failed
        End Try


    End Function

    ''' <summary>
    ''' Checks the presence of the existing databases
    ''' </summary>
    ''' <param name="pref"></param>
    ''' <param name="prefixes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsMigrationDB(ByRef pref As String, ByVal ParamArray prefixes() As String) As Boolean

        ' Prefixes are tried in the given order with the module's server, database name and
        ' credentials, and the first hit sets pref and returns True. With no hit the loop ends,
        ' the function returns False by default, and pref keeps the caller's value.
        For Each s As String In prefixes
            If DBCreator.IsDBExist(DBServer, s, DBName, DBServerUser, DBServerPwd) Then
                pref = s
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Defaults to True; LoadSettings overwrites it from Settings.AddVersion and SaveSettings
    ''' writes it back.
    ''' </summary>
    Private _bAddVersion As Boolean = True

    Friend Property AddVersion() As Boolean
        Get
            Return _bAddVersion
        End Get
        Set(ByVal value As Boolean)
            _bAddVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Set through DBName by LoadSettings and SaveAsSilent and directly by LoadSettings;
    ''' CreateDatabases reads it for every existence check and for the connection.
    ''' </summary>
    Private _DBName As String
    Friend Property DBName() As String
        Get
            Return _DBName
        End Get
        Set(ByVal value As String)
            _DBName = value
        End Set
    End Property

    Private _IsLocalDBServer As Boolean = True
    Friend Property IsLocalDBServer() As Boolean
        Get
            Return _IsLocalDBServer
        End Get
        Set(ByVal value As Boolean)
            _IsLocalDBServer = value
        End Set
    End Property
    Private _DBServerUser As String = String.Empty
    Friend Property DBServerUser() As String
        Get
            Return _DBServerUser
        End Get
        Set(ByVal value As String)
            _DBServerUser = value
        End Set
    End Property

    Private _DBServerPwd As String = String.Empty
    Friend Property DBServerPwd() As String
        Get
            Return _DBServerPwd
        End Get
        Set(ByVal value As String)
            _DBServerPwd = value
        End Set
    End Property
    Private _DBServer As String = String.Empty
    Friend Property DBServer() As String
        Get
            Return _DBServer
        End Get
        Set(ByVal value As String)
            _DBServer = value
        End Set
    End Property

    Private _AppDBName As String
    Friend Property AppDBName() As String
        Get
            Return _AppDBName
        End Get
        Set(ByVal value As String)
            _AppDBName = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to other code; only LoadSettings changes it, to "3", and SaveSettings stores it as
    ''' the machine setting DBType.
    ''' </summary>
    Private _DBType As String = "3"
    Friend ReadOnly Property DBType() As String
        Get
            Return _DBType
        End Get

    End Property

    ''' <summary>
    ''' Whether this is a URL decides the short or long subfolder names and whether SaveSettings
    ''' runs the URL length and character checks.
    ''' </summary>
    Private _SMAPFolder As String
    Friend Property SMAPFolder() As String
        Get
            Return _SMAPFolder
        End Get
        Set(ByVal Value As String)
            _SMAPFolder = Value
        End Set
    End Property

    Private _WorkingFolder As String
    Friend Property WorkingFolder() As String
        Get
            Return _WorkingFolder
        End Get
        Set(ByVal Value As String)
            _WorkingFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only for MngIntegration, where SaveSettings requires it to be non-empty.
    ''' </summary>
    Private _WorkingFolderMng As String
    Friend Property WorkingFolderManaged() As String
        Get
            Return _WorkingFolderMng
        End Get
        Set(ByVal Value As String)
            _WorkingFolderMng = Value
        End Set
    End Property

    'Modell TC:INTEGRATION:2008.07.03
    Private _GenFolder As String
    ''' <summary>
    ''' SaveSettings recomputes it for Classic, TCIntegration, MngIntegration and for TDCE2 with a
    ''' URL SMAP folder; only TDCE2 with a file-system SMAP folder keeps the value set here.
    ''' </summary>
    Friend Property GenFolder() As String
        Get
            Return _GenFolder
        End Get
        Set(ByVal Value As String)
            _GenFolder = Value
        End Set
    End Property

    Private _GenFolderMng As String
    Friend Property GenFolderManaged() As String
        Get
            Return _GenFolderMng
        End Get
        Set(ByVal Value As String)
            _GenFolderMng = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the folder rules in SaveSettings; SaveAsSilent sets Classic when it applies
    ''' defaults.
    ''' </summary>
    Private _TargetPlatform As Settings.eTargetPlatform
    Friend Property TargetPlatform() As Settings.eTargetPlatform
        Get
            Return _TargetPlatform
        End Get
        Set(ByVal value As Settings.eTargetPlatform)
            _TargetPlatform = value
        End Set
    End Property

    ''' <summary>
    ''' The item type and the two patterns are stored by SaveSettings exactly as held here.
    ''' </summary>
    Private _ItemTypeTC As String = ITEM_TYPE_DEF

    Friend Property ItemTypeTC() As String
        Get
            Return _ItemTypeTC
        End Get
        Set(ByVal value As String)
            _ItemTypeTC = value
        End Set
    End Property
    Private _ItemIdPatternTC As String = String.Empty
    Friend Property ItemIdPatternTC() As String
        Get
            Return _ItemIdPatternTC
        End Get
        Set(ByVal value As String)
            _ItemIdPatternTC = value
        End Set
    End Property

    Private _RevisionPatternTC As String = String.Empty
    Friend Property RevisionPatternTC() As String
        Get
            Return _RevisionPatternTC
        End Get
        Set(ByVal value As String)
            _RevisionPatternTC = value
        End Set
    End Property

    Private _ContentTypePartIXT As String = CONTENT_TYPE_PART_DEF
    Friend Property ContentTypePartIXT() As String
        Get
            Return _ContentTypePartIXT
        End Get
        Set(ByVal value As String)
            _ContentTypePartIXT = value
        End Set
    End Property
    Private _ContentTypeRevIXT As String = CONTENT_TYPE_REV_DEF
    Friend Property ContentTypeRevIXT() As String
        Get
            Return _ContentTypeRevIXT
        End Get
        Set(ByVal value As String)
            _ContentTypeRevIXT = value
        End Set
    End Property

    Private _ContentTypeDocIXT As String = CONTENT_TYPE_DOC_DEF
    Friend Property ContentTypeDocIXT() As String
        Get
            Return _ContentTypeDocIXT
        End Get
        Set(ByVal value As String)
            _ContentTypeDocIXT = value
        End Set
    End Property

    Private _StandardFolder As String
    Friend Property StandardFolder() As String
        Get
            Return _StandardFolder
        End Get
        Set(ByVal Value As String)
            _StandardFolder = Value
        End Set
    End Property

    Private _Prefix As String
    Friend Property Prefix() As String
        Get
            Return _Prefix
        End Get
        Set(ByVal Value As String)
            _Prefix = Value
        End Set
    End Property

    Private _Suffix As String
    Friend Property Suffix() As String
        Get
            Return _Suffix
        End Get
        Set(ByVal Value As String)
            _Suffix = Value
        End Set
    End Property

    Private _CategoryDescriptionFolder As String
    Friend Property CategoryDescriptionFolder() As String
        Get
            Return _CategoryDescriptionFolder
        End Get
        Set(ByVal Value As String)
            _CategoryDescriptionFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed by LoadSettings with the default version and by SaveSettings with the /VER version
    ''' when given; it has no setter.
    ''' </summary>
    Private _StandardPartsVersioningSubFolder As String

    Friend ReadOnly Property StandardPartsVersioningSubFolder() As String
        Get
            Return _StandardPartsVersioningSubFolder
        End Get
    End Property
    Private _ParentPartsSubfolder As String
    Friend ReadOnly Property ParentPartsSubfolder() As String
        Get
            Return _ParentPartsSubfolder
        End Get
    End Property

    Private _PreviewsSubfolder As String
    Friend ReadOnly Property PreviewsSubfolder() As String
        Get
            Return _PreviewsSubfolder
        End Get
    End Property

    Private _PreviewsSubfolder2 As String
    Friend ReadOnly Property PreviewsSubfolder2() As String
        Get
            Return _PreviewsSubfolder2
        End Get
    End Property

    Private _UseIdenticalParts As Boolean = True
    Friend Property UseIdenticalParts() As Boolean
        Get
            Return _UseIdenticalParts
        End Get
        Set(ByVal Value As Boolean)
            _UseIdenticalParts = Value
        End Set
    End Property

    ''' <summary>
    ''' True makes SaveSettings write the Embed placement mode and False makes it write Link.
    ''' </summary>
    Private _EmbedObjectInDraft As Boolean = True
    Friend Property EmbedObjectInDraft() As Boolean
        Get
            Return _EmbedObjectInDraft
        End Get
        Set(ByVal value As Boolean)
            _EmbedObjectInDraft = value
        End Set
    End Property

    Private _UseCategoryDescription As Boolean = True
    Friend Property UseCategoryDescription() As Boolean
        Get
            Return _UseCategoryDescription
        End Get
        Set(ByVal Value As Boolean)
            _UseCategoryDescription = Value
        End Set
    End Property

    Private _CopyToWorkingFolder As Boolean = False
    Friend Property CopyToWorkingFolder() As Boolean
        Get
            Return _CopyToWorkingFolder
        End Get
        Set(ByVal Value As Boolean)
            _CopyToWorkingFolder = Value
        End Set
    End Property

    Private _AccessCopyToWorkingFolder As Boolean = True
    Friend Property AccessCopyToWorkingFolder() As Boolean
        Get
            Return _AccessCopyToWorkingFolder
        End Get
        Set(ByVal Value As Boolean)
            _AccessCopyToWorkingFolder = Value
        End Set
    End Property
    ''' <summary>
    ''' The default 5 means a fresh setup writes the part name to standard property 5; zero or less
    ''' switches SaveSettings to the custom property name.
    ''' </summary>
    Private _PropertyIdForStoringPartName As Integer = 5
    Friend Property PropertyIdForStoringPartName() As Integer
        Get
            Return _PropertyIdForStoringPartName
        End Get
        Set(ByVal value As Integer)
            _PropertyIdForStoringPartName = value
        End Set
    End Property

    Private _PropertyNameForStoringPartName As String = String.Empty
    Friend Property PropertyNameForStoringPartName() As String
        Get
            Return _PropertyNameForStoringPartName
        End Get
        Set(ByVal value As String)
            _PropertyNameForStoringPartName = value
        End Set
    End Property

    ''' <summary>
    ''' When False, SaveSettings creates no folders. A missing SMAP folder is then a fault, while
    ''' missing standard, generation, working, HTML and sub folders are not reported.
    ''' </summary>
    Private _CreatingOfFolders As Boolean = True
    Friend Property CreatingOfFolders() As Boolean
        Get
            Return _CreatingOfFolders
        End Get
        Set(ByVal value As Boolean)
            _CreatingOfFolders = value
        End Set
    End Property
    ''' <summary>
    ''' Used as the suffix after "_V" in the versioned subfolder name, giving "_V17.00" unless it is
    ''' changed or overridden by /VER.
    ''' </summary>
    Private _VersionOfStandardParts As String = "17.00"

    Friend Property VersionOfStandardParts() As String
        Get
            Return _VersionOfStandardParts
        End Get
        Set(ByVal value As String)
            _VersionOfStandardParts = value
        End Set
    End Property

    Private _ReadOnlyAfterGenerate As Boolean = False
    Friend Property ReadOnlyAfterGenerate() As Boolean
        Get
            Return _ReadOnlyAfterGenerate
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnlyAfterGenerate = Value
        End Set
    End Property
End Module
