Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Base.Licensing

Namespace Utilities
    ''' <summary>
    ''' What a program of the suite checks before it starts its work: the CAD system installed in
    ''' a version the suite supports, a licence, and the settings.
    ''' </summary>
    Public NotInheritable Class AppStarter
        ''' <summary>Oldest CAD major version supported (the version the database names carry).</summary>
        Public Const MIN_CAD_VERSION As Integer = 220
        ''' <summary>Products that let a program of the suite start; a catalogue licence does too.</summary>
        Private Shared ReadOnly START_PRODUCTS As LIC_PRODUCTS() = {LIC_PRODUCTS.PF, LIC_PRODUCTS.STANDARD, LIC_PRODUCTS.PROFESSIONAL}

        Private Sub New()
        End Sub

        ''' <summary>The CAD system is installed in a supported version; else bShowMessage says why.</summary>
        Public Shared Function CheckCADVersion(ByVal bShowMessage As Boolean) As Boolean
            Dim major As Integer
            Try
                Dim installData As Object = CreateObject("SolidEdge.InstallData")
                major = CInt(installData.GetMajorVersion())
            Catch ex As Exception
                Report(Singleton(Of LRS).Instance("strCADNotInstalled", "The CAD system is not installed."), ex.Message, bShowMessage)
                Return False
            End Try
            If major < MIN_CAD_VERSION Then
                Report(String.Format(Singleton(Of LRS).Instance("strCADVersionNotSupported", "CAD version {0} is not supported; version {1} or later is needed."), major, MIN_CAD_VERSION), Nothing, bShowMessage)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Takes the licence a program needs to start (one of PF, STANDARD, PROFESSIONAL, or a
        ''' catalogue licence) and, with bLoadSettings, loads the settings from the licence client's
        ''' SMAP folder. False when either fails; the reason is logged, as a message with
        ''' bShowMessage.
        ''' </summary>
        Public Shared Function StartCheck(ByVal lic As LicenseClient, ByVal bLoadSettings As Boolean, ByVal bShowMessage As Boolean, ByVal caption As String) As Boolean
            Dim licensed As Boolean = False
            Dim detail As String = Nothing
            Try
                licensed = lic IsNot Nothing AndAlso (lic.GetLicense(START_PRODUCTS, True) OrElse lic.CatLicInfo(True).Length > 0)
            Catch ex As Exception
                detail = ex.Message
            End Try
            If Not licensed Then
                Report(caption & ": " & String.Format(Singleton(Of LRS).Instance("strLicNoStartLicense", "no licence. The licence server granted none of {0} and offers no catalogue licence."), String.Join(", ", START_PRODUCTS)), detail, bShowMessage)
                Return False
            End If
            If Not bLoadSettings Then Return True

            Dim res As Settings.LOAD_SETTINGS_RESULT = Settings.LoadSettings(lic)
            If res = Settings.LOAD_SETTINGS_RESULT.NoError Then Return True
            Dim why As String
            Select Case res
                Case Settings.LOAD_SETTINGS_RESULT.SMAPFolderError
                    why = String.Format(Singleton(Of LRS).Instance("strStartSMAPFolderError", "the SMAP folder '{0}' was not found."), lic.SMAPFolder)
                Case Settings.LOAD_SETTINGS_RESULT.ERR_LOADING
                    why = String.Format(Singleton(Of LRS).Instance("strStartSettingsError", "the settings '{0}' could not be read."), Settings.IniFilePath)
                Case Settings.LOAD_SETTINGS_RESULT.ERR_WRITE_PERMISSION
                    why = Singleton(Of LRS).Instance("strStartWriteError", "the SMAP folder is not writable.")
                Case Else
                    why = String.Format(Singleton(Of LRS).Instance("strStartLoadError", "the settings could not be loaded ({0})."), res)
            End Select
            Report(caption & ": " & why, Nothing, bShowMessage)
            Return False
        End Function

        Private Shared Sub Report(ByVal txt As String, ByVal txtLong As String, ByVal bShowMessage As Boolean)
            SharedLogBase.Log(txt, MsgBoxStyle.Critical, If(bShowMessage, LogMan.LOG_MODE.ALL, LogMan.LOG_MODE.ADD), txtLong)
        End Sub
    End Class
End Namespace
