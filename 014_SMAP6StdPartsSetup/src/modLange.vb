' Supplies the setup wizard's user-facing text and its default names for folders, database and
' server. Most functions pass a key and a fallback string of the form "#<key>" to Singleton(Of
' LRS).Instance and return whatever that call gives back. Callers therefore always get a string,
' either the looked-up text or the marked fallback. Only strWizLongPath and strWizWelcome1 process
' the returned text further. The Friend and later Public functions return fixed literals or
' constants without any lookup, so those names stay the same whatever text source is in use.
Imports SMAP6
Imports SMAP6.Base
Imports AlleVia.Common
Module modLange
    ''' <summary>
    ''' Appended to the default database name, so changing it changes that name: "220" gives
    ''' "StandardParts220".
    ''' </summary>
    Public Const SEVersion As String = "220" ' SE Version
    ''' <summary>
    ''' Each platform-name function passes its key and the "#&lt;key&gt;" fallback, and returns the
    ''' Instance result unchanged.
    ''' </summary>
    Public Function strPlatformFilesystem() As String
        Return Singleton(Of LRS).Instance("strFilesystem", "#<strFilesystem>")
    End Function


    Public Function strPlatformInsight() As String

        Return Singleton(Of LRS).Instance("strInsight", "#<strInsight>")
    End Function
    Public Function strPlatformInsightXT() As String

        Return Singleton(Of LRS).Instance("strInsightXT", "#<strInsightXT>")
    End Function

    Public Function strPlatformTeamcenter() As String

        Return Singleton(Of LRS).Instance("strTeamcenter", "#<strTeamcenter>")
    End Function

    ''' <summary>
    ''' Wizard message functions follow the same pattern; a key can differ from the function name,
    ''' e.g. strWizDatabaseFile uses "strAccessFiles".
    ''' </summary>
    Public Function WizWizardInfoLoaded() As String
        Return Singleton(Of LRS).Instance("wizWizardInfoLoaded", "#<wizWizardInfoLoaded>")
    End Function
    Public Function strWizDatabaseFile() As String
        Return Singleton(Of LRS).Instance("strAccessFiles", "#<strAccessFiles>")
    End Function
    Public Function strWizWizardFinish() As String
        Return Singleton(Of LRS).Instance("wizWizardFinish", "#<wizWizardFinish>")
    End Function
    Public Function strWizNeedSamePlatform() As String
        Return Singleton(Of LRS).Instance("WizNeedSamePlatform", "#<WizNeedSamePlatform>")
    End Function
    Public Function strWizContentItemTypeIsEmpty() As String
        Return Singleton(Of LRS).Instance("WizContentItemTypeIsEmpty", "#<WizContentItemTypeIsEmpty>")
    End Function
    Public Function strWizSaveFailed() As String
        Return Singleton(Of LRS).Instance("wizSaveFailed", "#<wizSaveFailed>")
    End Function

    Public Function strWizForm() As String
        Return Singleton(Of LRS).Instance("wizForm", "#<wizForm>")
    End Function
    Public Function strWizRepairSMAPFolderSetting() As String
        Return Singleton(Of LRS).Instance("wizRepairSMAPFolderSetting", "#<wizRepairSMAPFolderSetting>")
    End Function
    Public Function strWizRepairPartsFolderSetting() As String
        Return Singleton(Of LRS).Instance("wizRepairPartsFolderSetting", "#<wizRepairPartsFolderSetting>")
    End Function
    Public Function strWizRepairGenFolderSetting() As String
        Return Singleton(Of LRS).Instance("WizRepairGenFolderSetting", "#<WizRepairGenFolderSetting>")
    End Function
    Public Function strWizRepairWorkingFolderSetting() As String
        Return Singleton(Of LRS).Instance("wizRepairWorkingFolderSetting", "#<wizRepairWorkingFolderSetting>")
    End Function
    Public Function strWizRepairDatabaseSetting() As String
        Return Singleton(Of LRS).Instance("wizRepairDatabaseSetting", "#<wizRepairDatabaseSetting>")
    End Function
    Public Function strWizSavingOfSettingsFailed() As String
        Return Singleton(Of LRS).Instance("wizSavingOfSettingsFailed", "#<wizSavingOfSettingsFailed>")
    End Function
    Public Function strWizNotSameFolders() As String
        Return Singleton(Of LRS).Instance("wizNotSameFolders", "#<wizNotSameFolders>")
    End Function
    Public Function strAdminOnly() As String
        Return Singleton(Of LRS).Instance("strAdminOnly", "#<strAdminOnly>")
    End Function
    Public Function strInitPlatformErr() As String
        Return Singleton(Of LRS).Instance("strInitPlatformErr", "#<strInitPlatformErr>")
    End Function

    Public Function strSMAPWarning() As String
        Return Singleton(Of LRS).Instance("strSMAPWarning", "#<strSMAPWarning>")
    End Function
    Public Function strFileName() As String
        Return Singleton(Of LRS).Instance("strFileName", "#<strFileName>")
    End Function

    Public Function strWizURLDatabaseSetting() As String
        Return Singleton(Of LRS).Instance("wizURLDatabaseSetting", "#<wizURLDatabaseSetting>")
    End Function
    ''' <summary>
    ''' String.Format puts maxLength into any {0} in the looked-up text; the fallback
    ''' "#&lt;wizLongPath&gt;" has no placeholder and comes back unchanged.
    ''' </summary>
    Public Function strWizLongPath(ByVal maxLength As Integer) As String
        Return String.Format(Singleton(Of LRS).Instance("wizLongPath", "#<wizLongPath>"), maxLength)
    End Function
    Public Function strWizNonSupportedCharacters() As String
        Return Singleton(Of LRS).Instance("wizNonSupportedCharacters", "#<wizNonSupportedCharacters>")
    End Function
    Public Function strWizURLIsNotRecommended() As String
        Return Singleton(Of LRS).Instance("WizURLIsNotRecommended", "#<WizURLIsNotRecommended>")
    End Function
    Public Function strWizInsightXTIsNotSupported() As String
        Return Singleton(Of LRS).Instance("strWizInsightXTIsNotSupported", "#<strWizInsightXTIsNotSupported>")
    End Function
    Public Function strWizInsightIsNotSupported() As String
        Return Singleton(Of LRS).Instance("strWizInsightIsNotSupported", "#<strWizInsightIsNotSupported>")
    End Function
    Public Function strWizWelcome1() As String
        ' Built-in English text used when the lookup did not yield a real message.
        Const Default_Text = "This wizard allows you to set locations of Standard Parts folders, " &
"working database, platform, etc. Administrator privileges are required to make the settings."
        Dim res As String = Singleton(Of LRS).Instance("wizWelcome1", "#<wizWelcome1>")
        ' InStr returns the 1-based position of the key, and any non-zero position counts as True:
        ' for the fallback "#<wizWelcome1>" it returns 3, so Default_Text is used. Any returned
        ' text containing "wizWelcome1" is replaced in the same way.
        If InStr(res, "wizWelcome1") Then strWizWelcome1 = Default_Text Else strWizWelcome1 = res
    End Function
    ''' <summary>
    ''' Default locations and connection values for the wizard are plain returns with no lookup;
    ''' this one reuses Core.ROOT_FOLDER.
    ''' </summary>
    Friend Function wizDefaultStdPartsFolder() As String
        Return Core.ROOT_FOLDER
    End Function

    Friend Function wizDefaultDatabaseFolder() As String
        Return "Database"
    End Function
    ''' <summary>
    ''' Combines the fixed prefix with SEVersion, giving "StandardParts220" for the current
    ''' constant.
    ''' </summary>
    Friend Function wizDefaultDatabaseName() As String
        Return "StandardParts" & SEVersion
    End Function
    Friend Function wizLocalServer() As String
        Return "localhost"
    End Function
    Friend Function wizDBDefaultUser() As String
        Return ""
    End Function
    Friend Function wizDBDefaultPwd() As String
        Return ""
    End Function

    ''' <summary>
    ''' Folder and category names are fixed literals rather than looked-up text, so they do not
    ''' change with the text source.
    ''' </summary>
    Public Function strWiz3DStandardParts() As String
        Return "3D-Standard_Parts"
    End Function
    Public Function strWizParentParts() As String
        Return "Parent_Parts"
    End Function
    Public Function strPreviews() As String
        Return "Previews"
    End Function
    Public Function strPreviews2() As String
        Return "Previews2"
    End Function
    Public Function strWizStandardF() As String
        Return "Standard parts"
    End Function
    Public Function strWizGenTCF() As String
        Return "Teamcenter"
    End Function
    Public Function strWizGenIXTF() As String
        ' Two separate folder names are kept for the same kind of generated content, "SolidEdgeSP"
        ' and "InsightXT", so either one can be referred to.
        Return "SolidEdgeSP"
    End Function
    Public Function strWizGenIXTOldF() As String
        Return "InsightXT"
    End Function
    Public Function strWizWorkingF() As String
        Return "Working folder"
    End Function
    Public Function strNavigation() As String
        Return "Navigation"
    End Function
    ''' <summary>
    ''' Abbreviated forms matching strWiz3DStandardParts, strWizParentParts, strWizStandardF and
    ''' strWizWorkingF, in that order.
    ''' </summary>
    Public Function strWiz3DStandardPartsShort() As String
        Return "3DStdParts"
    End Function
    Public Function strWizParentPartsShort() As String
        Return "ParentParts"
    End Function
    Public Function strWizStandardFShort() As String
        Return "StdParts"
    End Function
    Public Function strWizWorkingFShort() As String
        Return "WrkFolder"
    End Function

End Module
