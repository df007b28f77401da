using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

using Connectivity.Core.Util;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// Runs a script file on the active transaction's connection, one batch after another.
	/// Batches end at a line that ends with the current delimiter (";" until a "DELIMITER x" line
	/// changes it, as the mariadb client reads scripts) and at a "GO" line.
	/// </summary>
	public static class SQLScript
	{
		private static readonly Regex s_delimiterLine = new Regex(@"^\s*DELIMITER\s+(\S+)\s*$", RegexOptions.IgnoreCase);
		private static readonly Regex s_goLine = new Regex(@"^\s*GO\s*$", RegexOptions.IgnoreCase);

		public static void ExecuteScript(string path)
		{
			ExecuteScript(path, DefaultTimeout, null);
		}

		public static void ExecuteScript(string path, SqlParameter[] parameters)
		{
			ExecuteScript(path, DefaultTimeout, parameters);
		}

		public static void ExecuteScript(string path, int timeout)
		{
			ExecuteScript(path, timeout, null);
		}

		private static void ExecuteScript(string path, int timeout, SqlParameter[] parameters)
		{
			foreach (string batch in SplitBatches(File.ReadAllText(path)))
			{
				SqlAccess.ExecuteNonQuery(CommandType.Text, batch, timeout, true, CloneParameters(parameters));
			}
		}

		private static SqlParameter[] CloneParameters(SqlParameter[] parameters)
		{
			if (parameters == null)
				return null;
			SqlParameter[] clones = new SqlParameter[parameters.Length];
			for (int i = 0; i < parameters.Length; i++)
			{
				clones[i] = (SqlParameter)((ICloneable)parameters[i]).Clone();
			}
			return clones;
		}

		private static int DefaultTimeout
		{
			get
			{
				try
				{
					return DatabaseConfiguration.Instance().Timeouts.DefaultCommand;
				}
				catch (Exception)
				{
					return 100;
				}
			}
		}

		/// <summary>
		/// The batches of a script, each without its closing delimiter when that is not ";";
		/// batches holding nothing but comments are left out.
		/// </summary>
		internal static List<string> SplitBatches(string script)
		{
			List<string> batches = new List<string>();
			StringBuilder current = new StringBuilder();
			string delimiter = ";";

			foreach (string rawLine in script.Replace("\r\n", "\n").Split('\n'))
			{
				string line = rawLine.TrimEnd();
				Match match = s_delimiterLine.Match(line);
				if (match.Success)
				{
					AddBatch(batches, current);
					delimiter = match.Groups[1].Value;
					continue;
				}
				if (s_goLine.IsMatch(line))
				{
					AddBatch(batches, current);
					continue;
				}
				if (delimiter != ";" && line.EndsWith(delimiter))
				{
					current.Append(line.Substring(0, line.Length - delimiter.Length)).Append('\n');
					AddBatch(batches, current);
					continue;
				}
				current.Append(line).Append('\n');
				if (delimiter == ";" && line.EndsWith(";") && !line.TrimStart().StartsWith("--"))
				{
					AddBatch(batches, current);
				}
			}
			AddBatch(batches, current);
			return batches;
		}

		private static void AddBatch(List<string> batches, StringBuilder current)
		{
			string batch = current.ToString();
			current.Length = 0;
			foreach (string line in batch.Split('\n'))
			{
				string trimmed = line.Trim();
				if (trimmed.Length > 0 && !trimmed.StartsWith("--") && !trimmed.StartsWith("#"))
				{
					batches.Add(batch.Trim());
					return;
				}
			}
		}
	}
}
