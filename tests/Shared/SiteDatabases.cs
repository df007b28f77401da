using System.Collections.Generic;
using MySqlConnector;

namespace BackEnd.Tests
{
	// For the test servers whose databases and logins all hold a suffix of their own (compiled by the
	// test projects that use MySqlConnector): drops them.
	public static class SiteDatabases
	{
		public static void DropBySuffix(MySqlConnection connection, string suffix)
		{
			List<string> drops = new List<string>();
			using (MySqlDataReader reader = new MySqlCommand("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME LIKE '%" + suffix + "%'", connection).ExecuteReader())
				while (reader.Read())
					drops.Add("DROP DATABASE `" + reader.GetString(0) + "`");
			using (MySqlDataReader reader = new MySqlCommand("SELECT User, Host FROM mysql.user WHERE User LIKE '%" + suffix + "%'", connection).ExecuteReader())
				while (reader.Read())
					drops.Add("DROP USER '" + reader.GetString(0) + "'@'" + reader.GetString(1) + "'");
			foreach (string drop in drops)
				new MySqlCommand(drop, connection).ExecuteNonQuery();
		}
	}
}
