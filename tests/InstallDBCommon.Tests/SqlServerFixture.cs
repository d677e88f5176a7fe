/*
 * Sets up a SQL Server endpoint, the static Settings and a temp data folder for the install
 * database tests, and tears them down in Dispose. The constructor takes the server from
 * SMAP6_SQL_SERVER, or else starts SqlServerStandIn.dll with dotnet on a free loopback port and
 * waits until it accepts connections. It then writes the shared Settings fields and creates the
 * parts folder, and only after that initialises logging. Settings and the NTLM_USER_FILE variable
 * are process-wide, so they stay set after Dispose, which only stops a process the constructor
 * started and removes the data folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using SMAP6.Base;

namespace InstallDBCommon.Tests
{
    /// <summary>
    /// The SQL Server the tests use: the one SMAP6_SQL_SERVER names (as .ci/run starts it), else the
    /// stand-in of stubs/SqlServer started here on a free port. The install database is reached with
    /// Integrated Security, so NTLM_USER_FILE names a login when it is not set. StandardFolder is a
    /// new temp folder holding 3D-Standard_Parts_V17.00\Parent_Parts; the log starts as the loader starts it.
    /// </summary>
    public class SqlServerFixture : IDisposable
    {
        /// <summary>
        /// Null when SMAP6_SQL_SERVER gives the server, so Dispose only kills a process this
        /// constructor started.
        /// </summary>
        private readonly Process _process;
        private readonly string _data;

        public SqlServerFixture()
        {
            // A fresh GUID gives each fixture its own folder under temp, holding the server data,
            // the login file and the standard folder.
            _data = Path.Combine(Path.GetTempPath(), "qdbtest_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(_data);
            string server = Environment.GetEnvironmentVariable("SMAP6_SQL_SERVER");
            if (string.IsNullOrEmpty(server))
            {
                // Binding to port 0 lets the OS pick a free port; the listener is stopped at once
                // so the started server can bind that port number itself.
                var l = new TcpListener(IPAddress.Loopback, 0);
                l.Start();
                int port = ((IPEndPoint)l.LocalEndpoint).Port;
                l.Stop();
                var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
                // Walks up from the test binaries to the folder holding SMAP6Suite.sln, and builds
                // the path to the server's build output from there.
                while (!File.Exists(Path.Combine(dir.FullName, "SMAP6Suite.sln")))
                {
                    dir = dir.Parent;
                }
                string dll = Path.Combine(dir.FullName, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServerStandIn.dll");
                _process = Process.Start(new ProcessStartInfo("dotnet", "\"" + dll + "\" " + port + " \"" + Path.Combine(_data, "server") + "\"") { UseShellExecute = false });
                server = "127.0.0.1," + port;
                // Polls up to 200 times, 100 ms apart, so about 20 seconds in all; the first
                // successful connection ends the wait, and if none succeeds the constructor goes
                // on anyway.
                for (int i = 0; i < 200; i++)
                {
                    try
                    {
                        using (var c = new TcpClient())
                        {
                            c.Connect(IPAddress.Loopback, port);
                            break;
                        }
                    }
                    catch (SocketException)
                    {
                        System.Threading.Thread.Sleep(100);
                    }
                }
            }
            // A login file is written only when the variable is empty, so a file the environment
            // already names is kept.
            if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("NTLM_USER_FILE")))
            {
                File.WriteAllText(Path.Combine(_data, "ntlm_users"), "WORKGROUP:smap:smap\n");
                Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(_data, "ntlm_users"));
            }
            Settings.DBServer = server;
            Settings.DBServerUser = "sa";
            Settings.DBServerPwd = "smap";
            Settings.StandardFolder = Path.Combine(_data, "Standard");
            ParentPartsFolder = Path.Combine(Settings.StandardFolder, "3D-Standard_Parts_V17.00", "Parent_Parts");
            Directory.CreateDirectory(ParentPartsFolder);
            LoggerUtils.Init(typeof(SqlServerFixture), Constants.STANDARD_PARTS_DB_LOADER_ERR_LOG_NAME);
        }

        public string ParentPartsFolder { get; }

        public void Dispose()
        {
            if (_process != null)
            {
                if (!_process.HasExited)
                {
                    _process.Kill();
                }
                _process.Dispose();
            }
            try
            {
                // IOException is swallowed so a folder still in use does not fail the run; that
                // folder is then left behind.
                Directory.Delete(_data, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
