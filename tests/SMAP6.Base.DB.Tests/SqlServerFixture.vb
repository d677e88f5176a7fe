Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports SMAP6.Base

''' <summary>
''' The SQL Server the tests use: the one SMAP6_SQL_SERVER names (e.g. "127.0.0.1,14330", as
''' .ci/run starts it), else the stand-in of stubs/SqlServer started here on a free port.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Server has the "host,port" form that SQL Server connection strings accept.
    ''' </summary>
    Public ReadOnly Server As String
    Private ReadOnly m_Process As Process
    Private ReadOnly m_Data As String

    Public Sub New()
        Server = Environment.GetEnvironmentVariable("SMAP6_SQL_SERVER")
        If String.IsNullOrEmpty(Server) Then
            Dim port As Integer = FreePort()
            m_Data = IO.Path.Combine(IO.Path.GetTempPath, "smap6db_" & Guid.NewGuid.ToString("N"))
            IO.Directory.CreateDirectory(m_Data)
            Dim dir As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not IO.File.Exists(IO.Path.Combine(dir.FullName, "SMAP6Suite.sln"))
                dir = dir.Parent
            End While
            Dim dll As String = IO.Path.Combine(dir.FullName, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServerStandIn.dll")
            m_Process = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ " & port & " """ & m_Data & """") With {.UseShellExecute = False})
            Server = "127.0.0.1," & port
            ' WaitForPort tries up to 200 times with 100 ms pauses, about 20 seconds, and returns
            ' without error even if the server never answers.
            WaitForPort(port)
        End If
        Settings.DBServer = Server
        Settings.DBServerUser = "sa"
        Settings.DBServerPwd = "smap"
        ' A fresh "Test" plus eight hex characters name gives each fixture its own settings
        ' database.
        Settings.DBName = "Test" & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Sub

    Friend Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port; the listener is stopped again at once so the
        ' server can bind to it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Private Shared Sub WaitForPort(ByVal port As Integer)
        For i As Integer = 1 To 200
            Try
                Using c As New TcpClient
                    c.Connect(IPAddress.Loopback, port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' m_Process is Nothing when an external server was named, so that server and its data are
        ' left alone.
        If m_Process IsNot Nothing Then
            If Not m_Process.HasExited Then m_Process.Kill()
            m_Process.Dispose()
            Try
                ' Deleting the data folder ignores IOException, so cleanup never fails the run.
                IO.Directory.Delete(m_Data, True)
            Catch ex As IO.IOException
            End Try
        End If
    End Sub
End Class
