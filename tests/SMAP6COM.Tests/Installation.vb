Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Document

' PFCOM, the settings, the CAD client and the property caches are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What an installation leaves for PFCOM's callers: an SMAP folder whose settings name the
''' database (on the SQL Server stand-in) and the folders, and the nut family of two variants
''' imported from its mother file in the standard folder.
''' </summary>
Public Class Installation
    Implements IDisposable

    ' the project's paths are Windows paths (MONO_IOMAP maps them)
    Public ReadOnly Root As String = (IO.Path.GetTempPath() & "smap6-com-" & Guid.NewGuid.ToString("N")).Replace("/"c, "\"c)
    Public ReadOnly SMAPFolder As String = Root & "\SMAP"
    Public ReadOnly Mother As String
    Public ReadOnly Family As Category
    ''' <summary>Database ids of the variants M10 and M12.</summary>
    Public ReadOnly M10, M12 As Integer
    Private ReadOnly m_Server As New SqlServerFixture
    Private ReadOnly m_Copied As Boolean = Parts.DeployMerkLng()
    Private ReadOnly m_RegSMAPFolder As String = CStr(RegServer.GetMachineTopSetting("SMAPFolder", ""))

    Public Sub New()
        IO.Directory.CreateDirectory(SMAPFolder)
        Settings.DBName = "Com" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Settings.StandardFolder = Root & "\std"
        Settings.GenFolder = Root & "\gen"
        Settings.WorkingFolder = Root & "\work"
        Settings.HTMLFolder = Root & "\html"
        Settings.SMAPFolder = SMAPFolder
        Settings.SaveSettings()
        Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, Nothing, Settings.eTargetPlatform.Classic, False)
        DBCache.UseDB = True

        IO.Directory.CreateDirectory(Settings.StandardFolder & "\Nuts")
        Mother = Settings.StandardFolder & "\Nuts\nuts.par"
        Parts.NewNutFile(Mother)
        Family = New Category
        Family.ReadSmapInfo(Mother, False)
        Family.Synchronize()
        For Each e As DictionaryEntry In Family
            Dim d As StdDocument = CType(e.Value, StdDocument)
            If d.VariantID = 0 Then M10 = d.ID Else M12 = d.ID
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RegServer.SaveMachineTopSetting("SMAPFolder", m_RegSMAPFolder)
        m_Server.Dispose()
        If m_Copied Then Parts.RemoveMerkLng()
        Try
            IO.Directory.Delete(Root, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class
