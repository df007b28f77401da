/*
 * Tests SQLConnectCheck.exe by starting it as a child process against a local MariaDB on the port
 * from BACKEND_DB_PORT, or 3330 by default. Run starts the tool, gives it its own temp folder, and
 * returns the exit code with the captured stdout. Admin runs setup SQL as root with an empty
 * password. The tests expect exit 0 for root and exit 1 for a login with only EXECUTE on master, a
 * missing -S or a wrong password, and they clean up in finally.
 */
using System;
using System.Diagnostics;
using System.IO;
using MySqlConnector;
using Xunit;

namespace SQLConnectCheck.Tests
{
    /// <summary>
    /// Runs SQLConnectCheck.exe the way the installer does, against the private MariaDB (scripts/db.sh),
    /// whose `master` database holds IS_SRVROLEMEMBER.
    /// </summary>
    public class SQLConnectCheckTests
    {
        static readonly string Port = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";

        static int Run(string tempFolder, out string output, params string[] args)
        {
            // Under Mono the exe cannot be started directly, so mono is the program and the next
            // line passes the quoted exe path as its first argument.
            ProcessStartInfo info = new ProcessStartInfo(Type.GetType("Mono.Runtime") != null ? "mono" : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SQLConnectCheck.exe"));
            info.Arguments = (Type.GetType("Mono.Runtime") != null ? "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SQLConnectCheck.exe") + "\" " : "") + string.Join(" ", args);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            // The tool writes its logs under the temp variable, so each test hands it a fresh
            // folder it can read and delete.
            info.EnvironmentVariables["temp"] = tempFolder;
            using (Process p = Process.Start(info))
            {
                // Stdout is read to the end before WaitForExit, so a full pipe cannot block the
                // child while the wait never returns.
                output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        static void Admin(string sql)
        {
            using (MySqlConnection c = new MySqlConnection("Server=127.0.0.1;Port=" + Port + ";User ID=root;Password="))
            {
                c.Open();
                new MySqlCommand(sql, c).ExecuteNonQuery();
            }
        }

        [Fact]
        public void SysadminLoginPassesAndOtherLoginIsRefusedWithLogs()
        {
            string temp = Path.Combine(Path.GetTempPath(), "sqlcc_" + Guid.NewGuid().ToString("N"));
            // Eight hex characters of a GUID keep each run's login name apart.
            string user = "sqlcc_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            Admin("CREATE USER '" + user + "'@'localhost' IDENTIFIED BY 'pw1'; GRANT EXECUTE ON master.* TO '" + user + "'@'localhost'");
            try
            {
                string output;
                Assert.Equal(0, Run(temp, out output, "-S127.0.0.1," + Port, "-Uroot", "-P"));
                Assert.Contains("Connection succeeded", output);

                Assert.Equal(1, Run(temp, out output, "-S127.0.0.1," + Port, "-U" + user, "-Ppw1"));
                Assert.Contains(user, output);
                // The first subfolder the tool created under temp is taken as its log folder.
                string logs = Directory.GetDirectories(temp)[0];
                Assert.Contains(user, File.ReadAllText(Path.Combine(logs, "SQLConnectCheckOutput.txt")));
                Assert.Contains("ApplicationException", File.ReadAllText(Path.Combine(logs, "SQLConnectCheckLog.txt")));
            }
            finally
            {
                // This runs even when an assertion fails, so the login is not left on the server.
                Admin("DROP USER IF EXISTS '" + user + "'@'localhost'");
                if (Directory.Exists(temp)) Directory.Delete(temp, true);
            }
        }

        [Fact]
        public void MissingServerOrBadPasswordEndsWithOne()
        {
            string temp = Path.Combine(Path.GetTempPath(), "sqlcc_" + Guid.NewGuid().ToString("N"));
            try
            {
                string output;
                Assert.Equal(1, Run(temp, out output, "-Uroot"));
                Assert.Contains("-S", output);
                Assert.Equal(1, Run(temp, out output, "-S127.0.0.1," + Port, "-Uroot", "-Pwrong"));
                Assert.Contains("Access denied", output);
            }
            finally
            {
                if (Directory.Exists(temp)) Directory.Delete(temp, true);
            }
        }
    }
}
