Imports Microsoft.Win32

Namespace Base
    ''' <summary>Machine-wide values of the suite in the registry (HKLM\SOFTWARE\AlleVia\SMAP6).</summary>
    Public NotInheritable Class RegServer
        ''' <summary>
        ''' The key under HKLM that holds the machine-wide values. GetMachineTopSetting reads it and
        ''' SaveMachineTopSetting writes it, both through OpenMachineKey.
        ''' </summary>
        Public Const MACHINE_SUB_KEY As String = "SOFTWARE\AlleVia\SMAP6"
        ''' <summary>Oldest MDAC (data access components) version the database layer works with.</summary>
        Private Shared ReadOnly MIN_MDAC As New Version(2, 8)

        ''' <summary>
        ''' The values are the Windows access-mask flags that choose the 64-bit or 32-bit registry
        ''' view. OpenSubKey turns them into a RegistryView.
        ''' </summary>
        Public Enum RegWow64Options
            None = 0
            KEY_WOW64_64KEY = &H100
            KEY_WOW64_32KEY = &H200
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Only an exact match picks a view. None, or both flags or-ed together, keeps
        ''' RegistryView.Default. If opening the base key fails, the fallback opens the subkey under
        ''' root in the process's own view. Either path gives Nothing when the subkey does not
        ''' exist.
        ''' </summary>
        Public Shared Function OpenSubKey(ByVal root As RegistryKey, ByVal subKey As String, ByVal writable As Boolean, ByVal options As RegWow64Options) As RegistryKey
            Dim view As RegistryView = RegistryView.Default
            If options = RegWow64Options.KEY_WOW64_64KEY Then view = RegistryView.Registry64
            If options = RegWow64Options.KEY_WOW64_32KEY Then view = RegistryView.Registry32
            Try
                Dim hive As RegistryHive = If(root.Name = Registry.CurrentUser.Name, RegistryHive.CurrentUser, RegistryHive.LocalMachine)
                Return RegistryKey.OpenBaseKey(hive, view).OpenSubKey(subKey, writable)
            Catch ex As Exception
                Return root.OpenSubKey(subKey, writable)
            End Try
        End Function

        ''' <summary>The machine key; created when bWrite is set.</summary>
        Friend Shared Function OpenMachineKey(ByVal bWrite As Boolean) As RegistryKey
            ' CreateSubKey opens the key if it exists and creates it otherwise, so the first save
            ' works on a machine where the key is missing. Writing under HKLM needs the rights for
            ' it.
            If bWrite Then Return Registry.LocalMachine.CreateSubKey(MACHINE_SUB_KEY)
            Return Registry.LocalMachine.OpenSubKey(MACHINE_SUB_KEY, False)
        End Function

        ''' <summary>
        ''' Gives def both when the key is missing and when the value is missing. The key is
        ''' disposed by the Using block. A found value comes back as the type it is stored with.
        ''' </summary>
        Public Shared Function GetMachineTopSetting(ByVal name As String, Optional ByVal def As Object = Nothing) As Object
            Dim key As RegistryKey = OpenMachineKey(False)
            If key Is Nothing Then Return def
            Using key
                Return key.GetValue(name, def)
            End Using
        End Function

        Public Shared Sub SaveMachineTopSetting(ByVal name As String, ByVal value As String)
            Using key As RegistryKey = OpenMachineKey(True)
                key.SetValue(name, value)
            End Using
        End Sub

        ''' <summary>True when another SMAP installation (a wrapper) serves the CAD instead of this one.</summary>
        Public Shared ReadOnly Property UseSMAP As Boolean
            Get
                ' Only the exact text "1" counts. A missing value reads as "0", so the property is
                ' False.
                Return CStr(GetMachineTopSetting("UseSMAP", "0")) = "1"
            End Get
        End Property

        Public Shared ReadOnly Property UseSmap9 As Boolean
            Get
                Return CStr(GetMachineTopSetting("UseSmap9", "0")) = "1"
            End Get
        End Property

        ''' <summary>Path of the SmapX wrapper assembly, Nothing when none is registered.</summary>
        Public Shared ReadOnly Property UseSmapX As String
            Get
                ' With no value the default Nothing passes through CType, so callers test for
                ' Nothing rather than for an empty string.
                Return CType(GetMachineTopSetting("SmapXWrapper"), String)
            End Get
        End Property

        ''' <summary>Path of the parts-management wrapper assembly, Nothing when none is registered.</summary>
        Public Shared ReadOnly Property UseSmapPM As String
            Get
                Return CType(GetMachineTopSetting("PMWrapper"), String)
            End Get
        End Property

        Public Shared ReadOnly Property InstallPathSMAP As String
            Get
                Return CType(GetMachineTopSetting("InstallPath"), String)
            End Get
        End Property

        ''' <summary>The installed MDAC version; the managed data providers of the framework count as 2.8.</summary>
        Public Shared Function GetMDACVersion() As Version
            ' With no data-access key, the minimum is returned, so a machine without the key
            ' passes IsCorrectMDACVersion.
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\DataAccess", False)
            If key Is Nothing Then Return MIN_MDAC
            Using key
                Dim v As Version = Nothing
                ' An empty or malformed version string fails TryParse and falls through to the
                ' minimum. For example, "2.81.1117.0" parses, and its minor part 81 is above 8.
                If Version.TryParse(CStr(key.GetValue("FullInstallVer", "")), v) Then Return v
            End Using
            Return MIN_MDAC
        End Function

        Public Shared Function IsCorrectMDACVersion() As Boolean
            Return GetMDACVersion() >= MIN_MDAC
        End Function

        Public Shared Function GetMDACMessage() As String
            ' {0} in the resource text becomes the minimum version, formatted as "2.8".
            Return String.Format(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("errMDACVersion", "Microsoft Data Access Components {0} or later are required."), MIN_MDAC)
        End Function
    End Class
End Namespace
