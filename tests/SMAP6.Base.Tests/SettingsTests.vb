Imports SMAP6.Base
Imports SMAP6.Base.Licensing
Imports Xunit

''' <summary>Settings kept in SMAPINIFile.sac of the SMAP folder the licence client names.</summary>
<Collection("Settings")>
Public Class SettingsTests
    Implements IDisposable

    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-settings-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Points a licence client at the temp folder, so LoadSettings reads and writes the ini file
    ''' there.
    ''' </summary>
    Private Function Client() As LicenseClient
        Dim lic As New LicenseClient
        lic.SMAPFolder = folder
        Return lic
    End Function

    <Fact>
    Public Sub SavedSettingsLoadBack()
        Settings.SMAPFolder = folder
        Settings.StandardFolder = IO.Path.Combine(folder, "Standard parts")
        Settings.WorkingFolder = IO.Path.Combine(folder, "Working folder")
        Settings.DBServer = "127.0.0.1,14330"
        Settings.DBName = "StandardParts220"
        Settings.TargetPlatform = Settings.eTargetPlatform.TCIntegration
        Assert.True(Settings.SaveSettings())

        ' Clearing the values after saving proves that the asserts below read them back from the
        ' file.
        Settings.StandardFolder = ""
        Settings.WorkingFolder = ""
        Settings.DBServer = ""
        Settings.DBName = ""
        Settings.TargetPlatform = Settings.eTargetPlatform.Classic

        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.NoError, Settings.LoadSettings(Client(), True))
        Assert.Equal(IO.Path.Combine(folder, "Standard parts"), Settings.StandardFolder)
        Assert.Equal(IO.Path.Combine(folder, "Working folder"), Settings.WorkingFolder)
        Assert.Equal("127.0.0.1,14330", Settings.DBServer)
        Assert.Equal("StandardParts220", Settings.DBName)
        ' Saved as TCIntegration, the platform reads back as TEAMCENTER_10.
        Assert.Equal(Settings.eTargetPlatform.TEAMCENTER_10, Settings.TargetPlatform)
        ' Saving writes SAC_VERSION and loading sets VerzionSAC from it; a file without a version
        ' gives 0, as the next test shows.
        Assert.Equal(Settings.SAC_VERSION, Settings.VerzionSAC)
    End Sub

    <Fact>
    Public Sub ValueMissingFromTheFileGetsItsDefault()
        ' The file holds only DBName under [SMAP].
        IO.File.WriteAllLines(IO.Path.Combine(folder, Settings.INI_FILE_NAME), {"[SMAP]", "DBName=Parts"})
        ' These are set away from their defaults first, so the asserts show that missing keys are
        ' reset to Classic, True and 0.
        Settings.TargetPlatform = Settings.eTargetPlatform.MngIntegration
        Settings.AccessCopyToWorkingFolder = False

        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.NoError, Settings.LoadSettings(Client(), False))
        Assert.Equal("Parts", Settings.DBName)
        Assert.Equal(Settings.eTargetPlatform.Classic, Settings.TargetPlatform)
        Assert.True(Settings.AccessCopyToWorkingFolder)
        Assert.Equal(0, Settings.VerzionSAC)
    End Sub

    <Fact>
    Public Sub MissingSMAPFolderIsReported()
        Dim lic As New LicenseClient
        lic.SMAPFolder = IO.Path.Combine(folder, "missing")
        ' A missing SMAP folder is reported as SMAPFolderError.
        Assert.Equal(Settings.LOAD_SETTINGS_RESULT.SMAPFolderError, Settings.LoadSettings(lic, True))
    End Sub
End Class
