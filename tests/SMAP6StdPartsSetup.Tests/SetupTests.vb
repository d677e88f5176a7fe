Imports System.Diagnostics
Imports Microsoft.Win32
Imports SMAP6.Base
Imports SMAP6.StdPartsSetup

''' <summary>
''' Each test gets a new instance sharing one SqlServerFixture. The constructor records the machine
''' registry values the wizard may overwrite, and Dispose writes them back and removes the temporary
''' folder, so tests leave the machine as they found it.
''' </summary>
Public Class SetupTests
    Implements IClassFixture(Of SqlServerFixture), IDisposable

    Private ReadOnly m_Server As SqlServerFixture
    ''' <summary>
    ''' The GUID in "N" format is 32 hex digits with no dashes, so runs on one machine never share a
    ''' folder.
    ''' </summary>
    Private ReadOnly m_Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "smap6setup_" & Guid.NewGuid.ToString("N"))
    ''' <summary>The machine values the wizard writes, given back after each test.</summary>
    Private ReadOnly m_Machine As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Both settings are read before any test runs. Whatever GetMachineTopSetting returns, Nothing
    ''' included, is stored, so Dispose can tell a value to delete from one to restore.
    ''' </summary>
    Public Sub New(ByVal server As SqlServerFixture)
        m_Server = server
        IO.Directory.CreateDirectory(m_Folder)
        For Each name As String In {"SMAPFolder", "LocalDBServer"}
            m_Machine(name) = RegServer.GetMachineTopSetting(name)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(RegServer.MACHINE_SUB_KEY)
            For Each kv As KeyValuePair(Of String, Object) In m_Machine
                ' Nothing means there was no value before, so the value is deleted. The False
                ' argument stops DeleteValue from throwing when the test never wrote that value.
                If kv.Value Is Nothing Then key.DeleteValue(kv.Key, False) Else key.SetValue(kv.Key, kv.Value)
            Next
        End Using
        ' The recursive delete also removes the ini file, the ntlm_users file and any folder tree
        ' the wizard created under it.
        IO.Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>Sets the wizard's fields as a Save from the form on the file-system platform does.</summary>
    Private Sub SetFields(ByVal smap As String, ByVal server As String)
        modMain.SMAPFolder = smap
        modMain.StandardFolder = FileServer.BuildPath(smap, "Standard parts")
        modMain.WorkingFolder = FileServer.BuildPath(smap, "Working folder")
        modMain.TargetPlatform = Settings.eTargetPlatform.Classic
        modMain.DBServer = server
        ' The name is "Setup" plus the first 6 hex digits of a new GUID, for example
        ' "Setup3f9a0c". Each test therefore creates its own database on the shared server.
        modMain.DBName = "Setup" & Guid.NewGuid.ToString("N").Substring(0, 6)
        modMain.DBServerUser = "sa"
        modMain.DBServerPwd = "smap"
        ' the database browse sets the settings' values too
        Settings.DBServer = modMain.DBServer
        Settings.DBName = modMain.DBName
        Settings.DBServerUser = modMain.DBServerUser
        Settings.DBServerPwd = modMain.DBServerPwd
    End Sub

    <Fact>
    Public Sub SilentMode_SavesTheDefaultsForTheFolderAndCreatesItsFolders()
        Dim smap As String = IO.Path.Combine(m_Folder, "SMAP")
        ' the defaults name the local instance, which the machine setting points at the server
        RegServer.SaveMachineTopSetting("LocalDBServer", m_Server.Server)
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SMAP6StdPartsSetup.exe")
        Dim start As New ProcessStartInfo("mono", """" & exe & """ /S /SPF """ & smap & """ /VER 17.00") With {.UseShellExecute = False, .RedirectStandardError = True}
        ' The file is written only when the variable is not already set, so a value from the outer
        ' environment takes precedence. The child process gets the variable through the start
        ' info.
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("NTLM_USER_FILE")) Then
            ' the Windows login the local instance is reached with
            start.EnvironmentVariables("NTLM_USER_FILE") = IO.Path.Combine(m_Folder, "ntlm_users")
            IO.File.WriteAllText(start.EnvironmentVariables("NTLM_USER_FILE"), "WORKGROUP:smap:smap" & vbLf)
        End If
        Using p As Process = Process.Start(start)
            ' Standard error is read to the end before waiting. If the child filled the pipe
            ' buffer while nothing read it, the child and the test could deadlock.
            Dim err As String = p.StandardError.ReadToEnd
            ' 120000 ms is two minutes.
            Assert.True(p.WaitForExit(120000))
            Assert.True(p.ExitCode = 0, err)
        End Using
        Dim std As String = IO.Path.Combine(smap, "Standard parts")
        For Each f As String In {IO.Path.Combine(smap, "Working folder"), IO.Path.Combine(smap, "HTML"),
                                 IO.Path.Combine(std, "3D-Standard_Parts_V17.00", "Parent_Parts"),
                                 IO.Path.Combine(std, "Previews"), IO.Path.Combine(std, "Previews2"), IO.Path.Combine(std, "Navigation")}
            Assert.True(IO.Directory.Exists(f), f)
        Next
        Dim ini As String() = IO.File.ReadAllLines(IO.Path.Combine(smap, Settings.INI_FILE_NAME))
        Assert.Contains("DBName=StandardParts220", ini)
        ' The expected path is built with a literal backslash, not with Path.Combine, so the ini
        ' must hold exactly that form.
        Assert.Contains("StandardFolder=" & smap & "\Standard parts", ini)
        Assert.Contains("TargetPlatform=0", ini)
        Assert.Equal(smap, RegServer.GetMachineTopSetting("SMAPFolder"))
        ' The database the silent run names in the ini must exist on the fixture server. It is
        ' checked with the same credentials SetFields uses.
        Assert.True(DBCreator.IsDBExist(m_Server.Server, "xse220_", "StandardParts220", "sa", "smap"))
    End Sub

    <Theory>
    <InlineData("http://server/smap folder", modMain.TW_SMAP_FOLDER_INVALID_CHARS_ERROR)>
    <InlineData("http://server/smap6/a-folder-name-that-makes-the-address-longer-than-the-one-hundred-and-twenty-eight-characters-a-web-store-root-may-have", modMain.TW_SMAP_FOLDER_LONG_PATH_ERROR)>
    Public Sub SaveSettings_ReturnsTheBitOfABadFolderAndSavesNothing(ByVal smap As String, ByVal bit As Integer)
        SetFields(smap, m_Server.Server)
        modMain.TargetPlatform = Settings.eTargetPlatform.TDCE2
        Settings.SMAPFolder = m_Folder
        ' SaveSettings returns a Long. The Integer constant is widened so that both arguments of
        ' Assert.Equal have the same type.
        Assert.Equal(CLng(bit), modMain.SaveSettings("", False))
        Assert.Equal(m_Folder, Settings.SMAPFolder)
        Assert.False(DBCreator.IsDBExist(m_Server.Server, "xse220_", modMain.DBName, "sa", "smap"))
    End Sub

    <Fact>
    Public Sub SaveSettings_CreatesTheDatabaseWithItsSchemaAndStoresTheSettings()
        SetFields(m_Folder, m_Server.Server)
        Assert.Equal(0L, modMain.SaveSettings("", False))
        Assert.True(DBCreator.IsDBExist(m_Server.Server, "xse220_", modMain.DBName, "sa", "smap"))
        Dim dt As DataTable = Nothing
        ' The query succeeds only if the new database has a Documents table, which shows its
        ' schema was created.
        Assert.True(DB.Administrative.RunSQLQuery("SELECT COUNT(*) FROM dbo.Documents", dt))
        Assert.Contains("DBName=" & modMain.DBName, IO.File.ReadAllLines(IO.Path.Combine(m_Folder, Settings.INI_FILE_NAME)))
    End Sub

    <Fact>
    Public Sub SaveSettings_WithAServerThatDoesNotAnswer_ReturnsTheDatabaseBitAndSavesNothing()
        ' "host,port" is SQL Server's address form. The fixture supplies the port, which the test
        ' treats as one with no server answering.
        SetFields(m_Folder, "127.0.0.1," & SqlServerFixture.FreePort())
        Assert.Equal(CLng(modMain.TW_DB_DS_ERROR), modMain.SaveSettings("", False))
        ' When the database step fails, no ini file is written at all.
        Assert.False(IO.File.Exists(IO.Path.Combine(m_Folder, Settings.INI_FILE_NAME)))
    End Sub
End Class
