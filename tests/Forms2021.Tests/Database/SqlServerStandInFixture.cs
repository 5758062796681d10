using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace Forms2021.Tests.Database
{
    /// <summary>
    /// Runs the SQL Server stand-in (stubs/SqlServerStandIn, copied beside the tests by the project
    /// reference) on a free loopback port with a fresh data file, for the tests of one class.
    /// </summary>
    public sealed class SqlServerStandInFixture : IDisposable
    {
        private readonly Process _server;
        private readonly string _dataFile = Path.Combine(Path.GetTempPath(), "standin_" + Guid.NewGuid().ToString("N") + ".db");

        public SqlServerStandInFixture()
        {
            var folder = AppDomain.CurrentDomain.BaseDirectory;
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var arguments = $"\"{Path.Combine(folder, "SqlServerStandIn.exe")}\" {port} \"{Path.Combine(folder, "Forms2021.sql")}\" \"{_dataFile}\"";
            _server = Process.Start(new ProcessStartInfo("mono", arguments) { UseShellExecute = false, RedirectStandardOutput = true });
            // The stand-in prints one line once the schema has run and the port listens.
            if (_server.StandardOutput.ReadLine() == null) throw new InvalidOperationException("The SQL Server stand-in did not start.");
            ConnectionString = $"Data Source=127.0.0.1,{port};Initial Catalog=Forms2021;User ID=sa;Password=stand-in;Encrypt=False;Pooling=False;Connect Timeout=20";
        }

        public string ConnectionString { get; }

        public void Dispose()
        {
            if (!_server.HasExited) _server.Kill();
            _server.WaitForExit(5000);
            File.Delete(_dataFile);
        }
    }
}
