/*
 * Checks from the command line that a SQL Server instance accepts a login and that the login holds
 * the sysadmin role, reporting the outcome through the process exit code. Main parses the
 * arguments into the static fields, then connects and queries role membership. Any exception from
 * either step goes to RecordFailure, and the process exits with 1; otherwise it exits with 0.
 * ProcessArgs must run before CheckConnectivity, because CheckConnectivity reads the fields that
 * ProcessArgs sets.
 */
using System;
using System.IO;

namespace SQLConnectCheck
{
    class Program
    {
        /// <summary>
        /// Stays empty until -S sets it, and ProcessArgs rejects an empty value, so a connection is
        /// never attempted with only the instance suffix.
        /// </summary>
        static string m_serverName = string.Empty;
        /// <summary>
        /// Used unless -U or -P overrides it.
        /// </summary>
        static string m_userName = "sa";
        static string m_userPassword = "<sa-password>";

        static void Main(string[] args)
        {
            try
            {
                ProcessArgs(args);
                CheckConnectivity();

                // Reached only when parsing, connecting and the role check all completed without
                // throwing.
                Environment.Exit(0);
            }
            catch (Exception ex)
            {
                RecordFailure(ex);
                Environment.Exit(1);
            }
        }

        /// <summary>
        /// Writes the full exception text, including the stack trace, to one file and only the
        /// message to another, overwriting files from earlier runs; if creating the folder or
        /// writing fails, the details go to the console instead.
        /// </summary>
        static void RecordFailure(Exception ex)
        {
            try
            {
                string f = "%temp%";
                // For example, if %temp% expands to C:\Temp, the folder is C:\Temp\EDMLog\.
                string s = Path.Combine(Environment.ExpandEnvironmentVariables(f), @"EDMLog\");
                if (!Directory.Exists(s))
                    Directory.CreateDirectory(s);

                Console.WriteLine(ex.Message);

                File.WriteAllText(Path.Combine(s, "SQLConnectCheckLog.txt"), ex.ToString());
                File.WriteAllText(Path.Combine(s, "SQLConnectCheckOutput.txt"), ex.Message);
            }
            catch (Exception exx)
            {
                // try your best to log exception but if its not possible then report it on the console
                try
                {
                    Console.WriteLine();
                    Console.WriteLine(Resources.FailedToWriteToOutputFiles);
                    Console.WriteLine(exx.Message);
                    Console.WriteLine();
                    Console.WriteLine(Resources.OriginalException);
                    Console.WriteLine(ex.Message);
                }
                catch
                {
                    Console.WriteLine("can't even write to the console");
                }
            }
        }

        static void CheckConnectivity()
        {
            // create connection
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            // The fixed instance name is appended to the server, so -Sdb01 gives
            // db01\AUTODESKVAULT.
            builder.DataSource = m_serverName + "\\AUTODESKVAULT";
            builder.UserID = m_userName;
            builder.Password = m_userPassword;
            string connectionString = builder.ConnectionString;
            Console.WriteLine("Connecting to SQL Server - '{0}'", builder.DataSource);
            SqlConnection dbConn = new SqlConnection(connectionString);
            dbConn.Open();
            Console.WriteLine("Connection succeeded");

            // check if the user has sysadmin permissions
            SqlCommand checkIfUserIsSA = new SqlCommand("select IS_SRVROLEMEMBER('sysadmin')", dbConn);
            int result = 0;
            // IS_SRVROLEMEMBER returns 1 for a member and 0 for a non-member, so a 0 result fails
            // the check.
            result = (int)checkIfUserIsSA.ExecuteScalar();
            if (result == 0)
            {
                // throw an error and stop the installation
                throw new ApplicationException(string.Format(Resources.UserNotSA, m_userName));
            }
        }

        // interprets the commandline arguments
        static void ProcessArgs(string[] args)
        {
            if (args == null || args.Length == 0)
            {
                throw new System.ArgumentException(Resources.InvalidCommandlineSyntax);
            }
            else
            {
                // Each value follows its prefix with no space, as in -Ujoe; the match is
                // case-sensitive, a repeated prefix overwrites the earlier value, and any other
                // argument aborts.
                foreach (string s in args)
                {
                    if (s.StartsWith("-U"))
                    {
                        m_userName = s.Substring("-U".Length);
                    }
                    else if (s.StartsWith("-P"))
                    {
                        m_userPassword = s.Substring("-P".Length);
                    }
                    else if (s.StartsWith("-S"))
                    {
                        m_serverName = s.Substring("-S".Length);
                    }
                    else
                    {
                        throw new System.ArgumentException(Resources.InvalidCommandlineSyntax);
                    }
                }
                // A bare -U empties the user name and is rejected here, while an empty -P is
                // accepted.
                if (m_serverName == string.Empty)
                {
                    throw new System.ArgumentException(Resources.ServerNameIsRequired);
                }
                else if (m_userName == string.Empty)
                {
                    throw new System.ArgumentException(Resources.UserNameIsRequired);
                }
            }
        }
    }
}
