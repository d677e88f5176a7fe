Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base.Licensing

Namespace Base
    ''' <summary>
    ''' The suite's settings. The SMAP folder is kept by the licence client (registry); every other
    ''' value is kept in SMAPINIFile.sac inside the SMAP folder, so all workstations using one SMAP
    ''' folder share them.
    ''' </summary>
    Public Class Settings
        ''' <summary>
        ''' IniFilePath joins this name to SMAPFolder. Workstations that point at one folder
        ''' therefore read and write the same file.
        ''' </summary>
        Public Const INI_FILE_NAME As String = "SMAPINIFile.sac"
        ''' <summary>Version of the settings file that SaveSettings writes.</summary>
        Public Const SAC_VERSION As Integer = 400
        ''' <summary>
        ''' SaveSettings writes this as the first line. ReadIni skips it because it contains no '='.
        ''' </summary>
        Private Const INI_SECTION As String = "[SMAP]"

        ''' <summary>
        ''' The names after CATIA reuse earlier values. The file stores the number, not the name,
        ''' and a test against one name also holds for every alias of the same value.
        ''' </summary>
        Public Enum eTargetPlatform
            Classic = 0
            TDCE2 = 1
            TCIntegration = 2
            MngIntegration = 3
            EDS_Vault = 4
            CATIA_ENOVIA = 5
            vPDM_Toplant = 6
            eProtoDB = 7
            eProtoDBOnly = 8
            Unigraphics = 9
            TeamBox = 10
            CATIA = 11
            'names used by other versions of the callers
            STANDARDFILESYSTEM = Classic
            Standalone = Classic
            WINDOWS = Classic
            STORAGE_DIRECTORY = TDCE2
            INSIGHTCLASSIC = TDCE2
            INSIGHT = TDCE2
            TEAMCENTER_10 = TCIntegration
            Teamcenter = TCIntegration
            INSIGHTXT = MngIntegration
            STEP7 = MngIntegration
        End Enum

        Public Enum eWritePartNameIn
            Standard = 0
            Custom = 1
            INCAB = Standard
            INVAULT = Custom
        End Enum

        Public Enum ePlaceToDraftMode
            Link = 0
            Embed = 1
            LinkOLE = Link
            EmbedObject = Embed
        End Enum

        Public Enum eOverwritePartsMode
            Overwrite = 0
            OverwriteIdenticalParts = 1
            DontOverwrite = 2
        End Enum

        Public Enum eDisplayPartNameFrom
            eStandard = 0
            eCustom = 1
        End Enum

        ''' <summary>
        ''' Returned by LoadSettings. ERR_LOADING stands both for a missing settings file and for
        ''' one that could not be read.
        ''' </summary>
        Public Enum LOAD_SETTINGS_RESULT
            NoError = 0
            SMAPFolderError = 1
            ERR_LOADING = 2
            ERR_LICENSE = 3
            ERR_WRITE_PERMISSION = 4
            DLLError = 5
        End Enum

        ' folders
        Public Shared SMAPFolder As String = String.Empty
        Public Shared StandardFolder As String = String.Empty
        Public Shared WorkingFolder As String = String.Empty
        Public Shared WorkingFolderManage As String = String.Empty
        Public Shared GenFolder As String = String.Empty
        Public Shared GenFolderManage As String = String.Empty
        Public Shared HTMLFolder As String = String.Empty
        ' database
        Public Shared DBServer As String = String.Empty
        Public Shared DBName As String = String.Empty
        Public Shared DBServerUser As String = String.Empty
        Public Shared DBServerPwd As String = String.Empty
        Public Shared OldDBName As String = String.Empty
        Public Shared IsLocalDBServer As Boolean = True
        ''' <summary>
        ''' Kept as text, as it is written to and read from the file.
        ''' </summary>
        Public Shared DBType As String = "3"
        Public Shared UGSAppDBName As String = String.Empty
        ' GUID authority
        Public Shared GUIDServer As String = String.Empty
        Public Shared GUIDDBName As String = String.Empty
        Public Shared GUIDUserName As String = String.Empty
        Public Shared GUIDDBType As GUID_DB = GUID_DB.MsSQL
        Public Shared GUIDAuthorityMode As GUID_AUTHORITY = GUID_AUTHORITY.MY
        ' behaviour
        Public Shared Firm As String = String.Empty
        Public Shared TargetPlatform As eTargetPlatform = eTargetPlatform.Classic
        Public Shared WritePartNameIn As eWritePartNameIn = eWritePartNameIn.Standard
        Public Shared WritePartNameInStandard As Integer = ePropID.Name
        Public Shared WritePartNameInCustom As String = String.Empty
        Public Shared DisplayPartNameFrom As eDisplayPartNameFrom = eDisplayPartNameFrom.eStandard
        Public Shared DisplayPartNameFromStandard As Integer = ePropID.Name
        Public Shared DisplayPartNameFromCustom As String = String.Empty
        Public Shared UseBeforePlace As Boolean = False
        Public Shared OverwritePartsMode As eOverwritePartsMode = eOverwritePartsMode.Overwrite
        Public Shared PlaceToDraftMode As ePlaceToDraftMode = ePlaceToDraftMode.Embed
        Public Shared UseHTML As Boolean = True
        Public Shared CopyToWorkingFolder As Boolean = False
        Public Shared AccessCopyToWorkingFolder As Boolean = True
        Public Shared ReadOnlyAfterGenerate As Boolean = False
        Public Shared AddVersion As Boolean = True
        Public Shared SeparatorPrefix As String = String.Empty
        Public Shared SeparatorSuffix As String = String.Empty
        Public Shared PFA As Boolean = False
        Public Shared AllowUserChangeDisplayResult As Boolean = True
        Public Shared AllowUserChangeProperties As Boolean = True
        ' Teamcenter and Insight XT
        Public Shared ItemTypeTC As String = "Design"
        Public Shared ItemIDPatternTC As String = String.Empty
        Public Shared RevisionPatternTC As String = String.Empty
        Public Shared ContentTypePartIXT As String = "Part"
        Public Shared ContentTypeRevIXT As String = "Part-Revision"
        Public Shared ContentTypeDocIXT As String = "SESP-Document"
        ' languages
        Public Shared DefaultLanguage As Language = Language.English
        ''' <summary>
        ''' This list is built once from the initial DefaultLanguage. Assigning DefaultLanguage
        ''' later does not change it, and ReadIni replaces the list object as a whole.
        ''' </summary>
        Public Shared SupportedLanguages As New List(Of Language)({DefaultLanguage})
        ''' <summary>Status names shown instead of the review states, 1-based.</summary>
        Public Shared ReviewAliases As New Collection
        ''' <summary>
        ''' QuickSearchInfo is neither written by ToPairs nor read by ReadIni, so LoadSettings
        ''' leaves it as it was.
        ''' </summary>
        Public Shared QuickSearchInfo As New QSearchInfo
        ''' <summary>Version of the settings file that was loaded; 0 when none was.</summary>
        Public Shared VerzionSAC As Integer = 0
        ''' <summary>Categories older than this are imported again.</summary>
        Public Shared VersionToCheck As New SmapVersion("1.0")

        ''' <summary>
        ''' Also true for INSIGHTXT and STEP7, which share the value of MngIntegration.
        ''' </summary>
        Public Shared ReadOnly Property ManagedPlatform As Boolean
            Get
                Return TargetPlatform = eTargetPlatform.MngIntegration
            End Get
        End Property

        ''' <summary>
        ''' Derived from the current SMAPFolder, so it only names the right file once LoadSettings
        ''' or a caller has set that folder.
        ''' </summary>
        Public Shared ReadOnly Property IniFilePath As String
            Get
                Return FileServer.BuildPath(SMAPFolder, INI_FILE_NAME)
            End Get
        End Property

        ''' <summary>
        ''' Takes the SMAP folder from the licence client and reads SMAPINIFile.sac from it. A value
        ''' missing from the file (or no file) gets its default. With bCheckWrite the SMAP folder must be
        ''' writable.
        ''' </summary>
        Public Shared Function LoadSettings(lic As LicenseClient, Optional bCheckWrite As Boolean = False, Optional lm As LogMan = Nothing) As LOAD_SETTINGS_RESULT
            ' Checks run in order: licence client, folder, file, parsing, then write access. The
            ' first failure is returned, and the remaining steps do not run.
            If lic Is Nothing Then Return LOAD_SETTINGS_RESULT.ERR_LICENSE
            Dim folder As String
            Try
                ' When no folder was set on the client, the getter reads it from the registry. A
                ' failure there is reported through the lm argument, not SharedLogBase.lm; with lm
                ' Nothing, LogTo writes it to the error log file.
                folder = lic.SMAPFolder
            Catch ex As Exception
                SharedLogBase.LogTo(lm, ex, LogMan.LOG_MODE.ALL)
                Return LOAD_SETTINGS_RESULT.DLLError
            End Try
            ' A blank or missing folder returns before SMAPFolder or any value is changed.
            If String.IsNullOrWhiteSpace(folder) OrElse Not FileServer.DirectoryExists(folder) Then
                Return LOAD_SETTINGS_RESULT.SMAPFolderError
            End If
            ' Must be set before IniFilePath is used, because that path is derived from it.
            SMAPFolder = folder
            If Not FileServer.FileExists(IniFilePath) Then
                ' With no file, every value is reset to its default and VerzionSAC becomes 0. The
                ' result is still ERR_LOADING, so the caller knows nothing was read. SMAPFolder
                ' keeps the new folder, so a following SaveSettings creates the file there.
                ReadIni(Nothing)
                Return LOAD_SETTINGS_RESULT.ERR_LOADING
            End If
            Try
                ' ReadIni assigns values one after another. If it throws partway, for example on a
                ' non-number in SupportedLanguages, the values before that point come from the
                ' file and the later ones keep their previous state.
                ReadIni(IniFilePath)
            Catch ex As Exception
                SharedLogBase.LogTo(lm, ex, LogMan.LOG_MODE.ALL)
                Return LOAD_SETTINGS_RESULT.ERR_LOADING
            End Try
            ' The write probe runs only after a successful read, so a read-only folder still gets
            ' its values loaded.
            If bCheckWrite AndAlso Not CanWrite(SMAPFolder) Then Return LOAD_SETTINGS_RESULT.ERR_WRITE_PERMISSION
            Return LOAD_SETTINGS_RESULT.NoError
        End Function

        ''' <summary>The settings the installation saved (its SMAP folder), before any licence is asked for.</summary>
        Public Shared Sub LoadOEMSettings()
            ' The result is ignored. A new LicenseClient has no folder set, so its SMAPFolder is
            ' the one the installation saved in the registry.
            LoadSettings(New LicenseClient)
        End Sub

        ''' <summary>Writes every value into SMAPINIFile.sac of the SMAP folder.</summary>
        Public Shared Function SaveSettings() As Boolean
            ' The folder is not created here. Errors from writing the file reach the caller.
            If String.IsNullOrEmpty(SMAPFolder) OrElse Not FileServer.DirectoryExists(SMAPFolder) Then Return False
            Dim lines As New List(Of String)
            lines.Add(INI_SECTION)
            For Each kv As KeyValuePair(Of String, String) In ToPairs()
                lines.Add(kv.Key & "=" & kv.Value)
            Next
            ' The whole file is replaced, so keys that ToPairs does not produce are lost. UTF8
            ' here writes a byte order mark, which ReadAllLines with UTF8 strips again.
            IO.File.WriteAllLines(IniFilePath, lines.ToArray, System.Text.Encoding.UTF8)
            ' VerzionSAC now matches the version just written to disk.
            VerzionSAC = SAC_VERSION
            Return True
        End Function

        ''' <summary>
        ''' Feeds both SaveSettings and DEFAULTS, and the order of the adds is the order of the
        ''' lines in the file. Booleans become "True" or "False", the form ReadIni accepts. Enums
        ''' are written as numbers, and Nothing becomes "". The VerzionSAC entry always carries
        ''' SAC_VERSION, not the loaded version.
        ''' </summary>
        Private Shared Function ToPairs() As List(Of KeyValuePair(Of String, String))
            Dim l As New List(Of KeyValuePair(Of String, String))
            Dim add = Sub(k As String, v As Object) l.Add(New KeyValuePair(Of String, String)(k, If(v Is Nothing, "", CStr(v))))
            add("VerzionSAC", SAC_VERSION)
            add("StandardFolder", StandardFolder)
            add("WorkingFolder", WorkingFolder)
            add("WorkingFolderManage", WorkingFolderManage)
            add("GenFolder", GenFolder)
            add("GenFolderManage", GenFolderManage)
            add("HTMLFolder", HTMLFolder)
            add("DBServer", DBServer)
            add("DBName", DBName)
            add("DBServerUser", DBServerUser)
            add("DBServerPwd", DBServerPwd)
            add("OldDBName", OldDBName)
            add("IsLocalDBServer", IsLocalDBServer)
            add("DBType", DBType)
            add("UGSAppDBName", UGSAppDBName)
            add("GUIDServer", GUIDServer)
            add("GUIDDBName", GUIDDBName)
            add("GUIDUserName", GUIDUserName)
            add("GUIDDBType", CInt(GUIDDBType))
            add("GUIDAuthorityMode", CInt(GUIDAuthorityMode))
            add("Firm", Firm)
            add("TargetPlatform", CInt(TargetPlatform))
            add("WritePartNameIn", CInt(WritePartNameIn))
            add("WritePartNameInStandard", WritePartNameInStandard)
            add("WritePartNameInCustom", WritePartNameInCustom)
            add("DisplayPartNameFrom", CInt(DisplayPartNameFrom))
            add("DisplayPartNameFromStandard", DisplayPartNameFromStandard)
            add("DisplayPartNameFromCustom", DisplayPartNameFromCustom)
            add("UseBeforePlace", UseBeforePlace)
            add("OverwritePartsMode", CInt(OverwritePartsMode))
            add("PlaceToDraftMode", CInt(PlaceToDraftMode))
            add("UseHTML", UseHTML)
            add("CopyToWorkingFolder", CopyToWorkingFolder)
            add("AccessCopyToWorkingFolder", AccessCopyToWorkingFolder)
            add("ReadOnlyAfterGenerate", ReadOnlyAfterGenerate)
            add("AddVersion", AddVersion)
            add("SeparatorPrefix", SeparatorPrefix)
            add("SeparatorSuffix", SeparatorSuffix)
            add("PFA", PFA)
            add("AllowUserChangeDisplayResult", AllowUserChangeDisplayResult)
            add("AllowUserChangeProperties", AllowUserChangeProperties)
            add("ItemTypeTC", ItemTypeTC)
            add("ItemIDPatternTC", ItemIDPatternTC)
            add("RevisionPatternTC", RevisionPatternTC)
            add("ContentTypePartIXT", ContentTypePartIXT)
            add("ContentTypeRevIXT", ContentTypeRevIXT)
            add("ContentTypeDocIXT", ContentTypeDocIXT)
            add("DefaultLanguage", CInt(DefaultLanguage))
            ' The languages are written by number. For example, languages with values 1 and 7 give
            ' "1,7".
            add("SupportedLanguages", String.Join(",", SupportedLanguages.Select(Function(x) CInt(x).ToString).ToArray))
            ' Collection items are walked through Cast. An alias containing '|' comes back as two
            ' aliases, and empty aliases are dropped when reading.
            add("ReviewAliases", String.Join("|", ReviewAliases.Cast(Of Object).Select(Function(x) CStr(x)).ToArray))
            add("VersionToCheck", VersionToCheck.ToString)
            Return l
        End Function

        ''' <summary>The values a settings file that lacks them gives (the initial ones).</summary>
        Private Shared ReadOnly DEFAULTS As List(Of KeyValuePair(Of String, String)) = ToPairs()

        ''' <summary>Sets every value from the file; a value the file lacks (or no file) gives its default.</summary>
        Private Shared Sub ReadIni(path As String)
            ' DEFAULTS is filled by ToPairs during class initialization. Shared initializers run
            ' in text order, and DEFAULTS comes after every field, so it holds the initial values,
            ' not ones changed later. Keys are matched without regard to case.
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each kv As KeyValuePair(Of String, String) In DEFAULTS
                d(kv.Key) = kv.Value
            Next
            ' DEFAULTS carries 400 for this key. Overriding it with "0" makes a file without the
            ' key, or no file at all, load as version 0.
            d("VerzionSAC") = "0"
            If path IsNot Nothing Then
                For Each line As String In IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
                    Dim i As Integer = line.IndexOf("="c)
                    ' A line is split at its first '='. The key is trimmed, and the value keeps
                    ' its spaces. Lines without '=' or starting with '=' are skipped. With a
                    ' repeated key, the last line wins, and unknown keys are kept but never read.
                    If i > 0 Then d(line.Substring(0, i).Trim) = line.Substring(i + 1)
                Next
            End If
            Dim s = Function(k As String) d(k)
            ' Empty or non-numeric text gives 0, which for the enums means their first member.
            ' CInt rounds to even, so "2.5" gives 2.
            Dim n = Function(k As String) If(IsNumeric(d(k)), CInt(d(k)), 0)
            ' Only "True", in any case, is true. "1" or "yes" reads as False.
            Dim b = Function(k As String) d(k).Equals("True", StringComparison.OrdinalIgnoreCase)
            VerzionSAC = n("VerzionSAC")
            StandardFolder = s("StandardFolder")
            WorkingFolder = s("WorkingFolder")
            WorkingFolderManage = s("WorkingFolderManage")
            GenFolder = s("GenFolder")
            GenFolderManage = s("GenFolderManage")
            HTMLFolder = s("HTMLFolder")
            DBServer = s("DBServer")
            DBName = s("DBName")
            DBServerUser = s("DBServerUser")
            DBServerPwd = s("DBServerPwd")
            OldDBName = s("OldDBName")
            IsLocalDBServer = b("IsLocalDBServer")
            DBType = s("DBType")
            UGSAppDBName = s("UGSAppDBName")
            GUIDServer = s("GUIDServer")
            GUIDDBName = s("GUIDDBName")
            GUIDUserName = s("GUIDUserName")
            GUIDDBType = CType(n("GUIDDBType"), GUID_DB)
            GUIDAuthorityMode = CType(n("GUIDAuthorityMode"), GUID_AUTHORITY)
            Firm = s("Firm")
            TargetPlatform = CType(n("TargetPlatform"), eTargetPlatform)
            WritePartNameIn = CType(n("WritePartNameIn"), eWritePartNameIn)
            WritePartNameInStandard = n("WritePartNameInStandard")
            WritePartNameInCustom = s("WritePartNameInCustom")
            DisplayPartNameFrom = CType(n("DisplayPartNameFrom"), eDisplayPartNameFrom)
            DisplayPartNameFromStandard = n("DisplayPartNameFromStandard")
            DisplayPartNameFromCustom = s("DisplayPartNameFromCustom")
            UseBeforePlace = b("UseBeforePlace")
            OverwritePartsMode = CType(n("OverwritePartsMode"), eOverwritePartsMode)
            PlaceToDraftMode = CType(n("PlaceToDraftMode"), ePlaceToDraftMode)
            UseHTML = b("UseHTML")
            CopyToWorkingFolder = b("CopyToWorkingFolder")
            AccessCopyToWorkingFolder = b("AccessCopyToWorkingFolder")
            ReadOnlyAfterGenerate = b("ReadOnlyAfterGenerate")
            AddVersion = b("AddVersion")
            SeparatorPrefix = s("SeparatorPrefix")
            SeparatorSuffix = s("SeparatorSuffix")
            PFA = b("PFA")
            AllowUserChangeDisplayResult = b("AllowUserChangeDisplayResult")
            AllowUserChangeProperties = b("AllowUserChangeProperties")
            ItemTypeTC = s("ItemTypeTC")
            ItemIDPatternTC = s("ItemIDPatternTC")
            RevisionPatternTC = s("RevisionPatternTC")
            ContentTypePartIXT = s("ContentTypePartIXT")
            ContentTypeRevIXT = s("ContentTypeRevIXT")
            ContentTypeDocIXT = s("ContentTypeDocIXT")
            DefaultLanguage = CType(n("DefaultLanguage"), Language)
            ' A non-numeric entry makes CInt throw, which LoadSettings turns into ERR_LOADING. An
            ' empty value gives an empty list.
            SupportedLanguages = d("SupportedLanguages").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) CType(CInt(x), Language)).ToList
            ReviewAliases = New Collection
            For Each a As String In d("ReviewAliases").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                ReviewAliases.Add(a)
            Next
            VersionToCheck = New SmapVersion(d("VersionToCheck"))
        End Sub

        Private Shared Function CanWrite(folder As String) As Boolean
            ' The GUID in "N" form, 32 hex digits, gives a name that cannot clash with existing
            ' files or with another workstation probing the same folder.
            Dim probe As String = FileServer.BuildPath(folder, "~smap" & Guid.NewGuid.ToString("N") & ".tmp")
            Try
                ' A failure either to create or to delete the probe gives False. If only the
                ' delete fails, the probe file stays in the folder.
                IO.File.WriteAllText(probe, String.Empty)
                IO.File.Delete(probe)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
