/*
 * Turns a SQL Server style data source and login into a MySqlConnector connection string and runs
 * single-value queries over it. The caller builds the string with SqlConnectionStringBuilder,
 * passes it to SqlConnection and calls Open. It then gives the connection to SqlCommand, which
 * runs on the same inner MySqlConnection. Disposing SqlConnection disposes that shared connection,
 * so commands must run before it.
 */
using System;
using MySqlConnector;

// The three SQL Server client classes this program uses, over MySqlConnector: the private MariaDB stands
// in for SQL Server. A data source "host[,port][\instance]" names the server; the login connects to the
// `master` database, where IS_SRVROLEMEMBER lives.
namespace SQLConnectCheck
{
    class SqlConnectionStringBuilder
    {
        public string DataSource { get; set; }
        public string UserID { get; set; }
        public string Password { get; set; }

        public string ConnectionString
        {
            get
            {
                // A null DataSource becomes an empty server name instead of throwing here.
                string server = DataSource ?? string.Empty;
                // Anything from the backslash on is dropped, so "db,3307\SQL1" becomes "db,3307".
                int instance = server.IndexOf('\\');
                if (instance >= 0)
                {
                    server = server.Substring(0, instance);
                }
                MySqlConnectionStringBuilder builder = new MySqlConnectionStringBuilder();
                int comma = server.IndexOf(',');
                if (comma >= 0)
                {
                    // For "db, 3307" the port is 3307 and the server is "db". A port that is not
                    // an unsigned whole number makes uint.Parse throw.
                    builder.Port = uint.Parse(server.Substring(comma + 1).Trim());
                    server = server.Substring(0, comma);
                }
                builder.Server = server.Trim();
                builder.UserID = UserID;
                builder.Password = Password;
                builder.Database = "master";
                return builder.ConnectionString;
            }
        }
    }

    class SqlConnection : IDisposable
    {
        internal readonly MySqlConnection Connection;

        public SqlConnection(string connectionString)
        {
            Connection = new MySqlConnection(connectionString);
        }

        public void Open()
        {
            Connection.Open();
        }

        public void Dispose()
        {
            Connection.Dispose();
        }
    }

    class SqlCommand
    {
        private readonly MySqlCommand m_command;

        public SqlCommand(string commandText, SqlConnection connection)
        {
            m_command = new MySqlCommand(commandText, connection.Connection);
        }

        public object ExecuteScalar()
        {
            // Returns the first column of the first row, or null when the query returns no rows.
            // The connection must already be open.
            return m_command.ExecuteScalar();
        }
    }
}
