using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Security;
using System.Threading;

namespace FlexReport.TestSupport
{
    /// <summary>
    /// Starts the SQL Server stand-in (stubs/SqlServerStandIn, run with `dotnet`) on a free 127.0.0.1 port with a
    /// fresh data folder; every new database there gets the suite schema (database/FlexReport.sql).
    /// </summary>
    public sealed class SqlStandIn : IDisposable
    {
        private readonly Process process;
        private readonly string dataDir;
        private readonly int port;

        static SqlStandIn()
        {
            AppDomain.CurrentDomain.DomainUnload += (sender, e) => EmptyTimerSchedule();
        }

        /// <summary>
        /// Mono's AppDomain.Unload aborts the test domain's threads after this event. SqlClient leaves timers in the
        /// domain's Timer-Scheduler; when the abort finds that thread sorting them, List.Sort wraps the abort in an
        /// InvalidOperationException, the runner's unhandled-exception handler calls Environment.Exit, and that and
        /// the unload wait on each other for ever. With the schedule emptied under its lock, nothing is left to
        /// sort (Sort leaves lists of one or none alone), and a dying domain's timers need not fire.
        /// </summary>
        private static void EmptyTimerSchedule()
        {
            const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
            Type type = typeof(Timer).GetNestedType("Scheduler", BindingFlags.NonPublic);
            object scheduler = type?.GetField("instance", BindingFlags.NonPublic | BindingFlags.Static)?.GetValue(null);
            if (!(type?.GetField("list", Private)?.GetValue(scheduler) is IList timers)) return;
            lock (scheduler) timers.Clear();
        }

        private SqlStandIn(Process process, string dataDir, int port)
        {
            this.process = process;
            this.dataDir = dataDir;
            this.port = port;
        }

        /// <summary>"127.0.0.1,PORT"</summary>
        public string Server { get { return "127.0.0.1," + port; } }

        public static SqlStandIn Start()
        {
            string root = SuiteRoot();
            string dll = new[] { "Release", "Debug" }
                .Select(c => Path.Combine(root, "stubs", "SqlServerStandIn", "bin", c, "SqlServerStandIn.dll"))
                .Where(File.Exists).OrderByDescending(File.GetLastWriteTimeUtc).FirstOrDefault();
            if (dll == null) throw new FileNotFoundException("SQL Server stand-in not built (stubs/SqlServerStandIn).");
            string schema = Path.Combine(root, "database", "FlexReport.sql");
            string dataDir = Path.Combine(Path.GetTempPath(), "flexreport-sql-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dataDir);

            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            var psi = new ProcessStartInfo("dotnet",
                "\"" + dll + "\" --port " + port + " --data \"" + dataDir + "\" --schema \"" + schema + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            };
            var process = Process.Start(psi);
            process.OutputDataReceived += (s, e) => { };
            process.ErrorDataReceived += (s, e) => { if (e.Data != null) Console.Error.WriteLine("[sql stand-in] " + e.Data); };
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            var standIn = new SqlStandIn(process, dataDir, port);
            DateTime until = DateTime.UtcNow.AddSeconds(60);
            while (true)
            {
                if (process.HasExited)
                {
                    standIn.Dispose();
                    throw new InvalidOperationException("SQL Server stand-in exited with code " + process.ExitCode);
                }
                try
                {
                    using (var c = new TcpClient()) { c.Connect(IPAddress.Loopback, port); }
                    return standIn;
                }
                catch (SocketException)
                {
                    if (DateTime.UtcNow > until) { standIn.Dispose(); throw new TimeoutException("SQL Server stand-in did not listen on " + port); }
                    Thread.Sleep(100);
                }
            }
        }

        /// <summary>SQL login string for a database on this stand-in, ending with ';'.</summary>
        public string ConnectionString(string database)
        {
            return "Data Source=" + Server + ";Initial Catalog=" + database + ";User ID=flexreport;Password=flexreport;";
        }

        /// <summary>Writes a master config (design/config.md) at path, its default "ConnectionStringServer"
        /// pointing at this stand-in's database; returns path.</summary>
        public string WriteSuiteConfig(string path, string database)
        {
            string full = Path.GetFullPath(path);
            string dir = Path.GetDirectoryName(full);
            Directory.CreateDirectory(dir);
            string mdb = Path.Combine(dir, database + ".mdb");
            string access = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=\"" + mdb + "\"";
            string windows = "Data Source=" + Server + ";Initial Catalog=" + database + ";Integrated Security=True;";
            File.WriteAllText(full,
                "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
                "<configuration>\n" +
                "  <configSections>\n" +
                "    <section name=\"dataConfiguration\" type=\"System.Configuration.IgnoreSectionHandler, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089\" />\n" +
                "  </configSections>\n" +
                "  <connectionStrings>\n" +
                Add("FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString", access, "System.Data.OleDb") +
                Add("ConnectionStringServer", ConnectionString(database), "System.Data.SqlClient") +
                Add("Connectionstring", windows, "System.Data.SqlClient") +
                "  </connectionStrings>\n" +
                "  <dataConfiguration defaultDatabase=\"ConnectionStringServer\" />\n" +
                "</configuration>\n");
            return path;
        }

        private static string Add(string name, string connectionString, string provider)
        {
            return "    <add name=\"" + SecurityElement.Escape(name) + "\" connectionString=\"" + SecurityElement.Escape(connectionString) +
                   "\" providerName=\"" + provider + "\" />\n";
        }

        private static string SuiteRoot()
        {
            var meta = typeof(SqlStandIn).Assembly.GetCustomAttributes<AssemblyMetadataAttribute>()
                .FirstOrDefault(a => a.Key == "SuiteRoot");
            if (meta != null && Directory.Exists(Path.Combine(meta.Value, "stubs"))) return meta.Value;
            // Fall back to walking up from this assembly (a moved clone).
            string dir = Path.GetDirectoryName(typeof(SqlStandIn).Assembly.Location);
            while (dir != null && !File.Exists(Path.Combine(dir, "FlexReport.slnx"))) dir = Path.GetDirectoryName(dir);
            return dir ?? throw new DirectoryNotFoundException("suite root not found");
        }

        /// <summary>Runs one statement on a database; the values are the parameters @p0, @p1, ...</summary>
        public void Exec(string database, string text, params object[] values)
        {
            using (var connection = new SqlConnection(ConnectionString(database)))
            using (var command = new SqlCommand(text, connection))
            {
                for (int i = 0; i < values.Length; i++) command.Parameters.AddWithValue("@p" + i, values[i]);
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The rows of a query, each as its columns joined by '|', sorted.</summary>
        public List<string> Rows(string database, string query)
        {
            var rows = new List<string>();
            using (var connection = new SqlConnection(ConnectionString(database)))
            using (var command = new SqlCommand(query, connection))
            {
                connection.Open();
                using (var reader = command.ExecuteReader())
                    while (reader.Read())
                        rows.Add(string.Join("|", Enumerable.Range(0, reader.FieldCount).Select(i => Convert.ToString(reader.GetValue(i)))));
            }
            rows.Sort(StringComparer.Ordinal);
            return rows;
        }

        public void Dispose()
        {
            try { if (!process.HasExited) { process.Kill(); process.WaitForExit(5000); } } catch (InvalidOperationException) { }
            try { Directory.Delete(dataDir, true); } catch (IOException) { } catch (UnauthorizedAccessException) { }
        }
    }
}
