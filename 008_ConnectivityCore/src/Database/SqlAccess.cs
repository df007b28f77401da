using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;

using MySqlConnector;

using Connectivity.Core.Util;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// Runs commands on the connection (and transaction) of the active TransactionContext.
	/// The database is MariaDB: the SqlParameter arrays the code builds are handed to the provider
	/// as they are, a stored procedure parameter @Foo being the MariaDB parameter p_Foo and the
	/// return value the last parameter OUT p_RETURN_VALUE (0 when the procedure has none).
	/// </summary>
	public static partial class SqlAccess
	{
		private const string PARAMETER_PREFIX = "p_";
		private const string RETURN_VALUE_PARAMETER = "p_RETURN_VALUE";
		private const string MASTER_DATABASE = "master";
		private const string PARAMS_ROWSET_PROCEDURE = "sp_procedure_params_rowset";

		// SQL text the code builds runs in MariaDB's MSSQL mode ([name] quoting, "..." names);
		// scripts and procedures run in the server's default mode. The connections in MSSQL mode:
		private static readonly ConditionalWeakTable<DbConnection, object> s_mssqlMode = new ConditionalWeakTable<DbConnection, object>();
		private const string SET_MSSQL_MODE = "SET SESSION sql_mode = CONCAT_WS(',', NULLIF(@@SESSION.sql_mode, ''), 'MSSQL')";
		private const string SET_DEFAULT_MODE = "SET SESSION sql_mode = @@GLOBAL.sql_mode";

		// T-SQL runs a bare procedure name sent as text; so does this.
		private static readonly Regex s_bareProcedureName = new Regex(@"^\s*[A-Za-z_][A-Za-z0-9_]*\s*$");

		// SQL Server dialect in the code's SQL text and its MariaDB form (see MapDialect).
		private static readonly Regex s_dboSchema = new Regex(@"(?<![\w\]`])\[?dbo\]?\.", RegexOptions.IgnoreCase);
		private static readonly Regex s_myPermissions = new Regex(@"\bfn_my_permissions\s*\(\s*null\s*,\s*'server'\s*\)", RegexOptions.IgnoreCase);
		private static readonly Regex s_ifExistsBlock = new Regex(@"^\s*if\s+(not\s+)?exists\s*(\(.*\))\s*BEGIN\s+(.*?)\s*END\s*;?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
		private static readonly Regex s_useDatabase = new Regex(@"^\s*use\s+(\[[^\]]+\]|\S+)\s+(?=\S)", RegexOptions.IgnoreCase);
		private static readonly Regex s_execProcedure = new Regex(@"^EXEC(?:UTE)?\s+([\w.]+)\s*(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
		private static readonly Regex s_tableVariable = new Regex(@"^[ \t]*DECLARE\s+@(\w+)\s+TABLE\s*(\(.*\))[ \t]*;?[ \t\r]*$", RegexOptions.IgnoreCase | RegexOptions.Multiline);
		private static readonly Regex s_textSplit = new Regex(@"\buf_TextSplitToBigIntArray\s*\(\s*N?'([^']*)'\s*,\s*N?','\s*\)", RegexOptions.IgnoreCase);
		private static readonly Regex s_userAccess = new Regex(@"^\s*ALTER\s+DATABASE\s+(?:\[((?:[^\]]|\]\])+)\]|(\S+))\s+SET\s+(SINGLE_USER|MULTI_USER)\b.*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
		private static readonly Regex s_dropRoutines = new Regex(@"^\s*DROP\s+(PROCEDURE|FUNCTION)\s+([\w`]+(?:\s*,\s*[\w`]+)+)\s*;?\s*$", RegexOptions.IgnoreCase);
		private static readonly Regex s_grantServerPermission = new Regex(@"\bGRANT\s+VIEW\s+(SERVER\s+STATE|ANY\s+DEFINITION)\s+TO\s+", RegexOptions.IgnoreCase);

		public static DbDataReader ExecuteReader(CommandType commandType, string commandText)
		{
			return ExecuteReader(commandType, commandText, (SqlParameter[])null);
		}

		/// <summary>
		/// With output parameters the rows are read first (the values arrive after the last row)
		/// and handed back from memory.
		/// </summary>
		public static DbDataReader ExecuteReader(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			List<KeyValuePair<SqlParameter, DbParameter>> outputs;
			DbCommand command = CreateCommand(commandType, commandText, DefaultTimeout, commandParameters, out outputs);
			if (outputs.Count == 0)
			{
				return Typed(command.ExecuteReader());
			}
			DataSet set = Fill(command);
			CopyOutputs(outputs);
			return Typed(set.CreateDataReader());
		}

		public static int ExecuteNonQuery(CommandType commandType, string commandText)
		{
			return ExecuteNonQuery(commandType, commandText, DefaultTimeout, (SqlParameter[])null);
		}

		public static int ExecuteNonQuery(CommandType commandType, string commandText, int timeout)
		{
			return ExecuteNonQuery(commandType, commandText, timeout, (SqlParameter[])null);
		}

		public static int ExecuteNonQuery(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			return ExecuteNonQuery(commandType, commandText, DefaultTimeout, commandParameters);
		}

		public static int ExecuteNonQuery(CommandType commandType, string commandText, int timeout, params SqlParameter[] commandParameters)
		{
			return ExecuteNonQuery(commandType, commandText, timeout, false, commandParameters);
		}

		/// <summary>
		/// A batch of a script (SQLScript) runs in the server's default sql_mode, as the script was written.
		/// </summary>
		internal static int ExecuteNonQuery(CommandType commandType, string commandText, int timeout, bool script, params SqlParameter[] commandParameters)
		{
			List<KeyValuePair<SqlParameter, DbParameter>> outputs;
			using (DbCommand command = CreateCommand(commandType, commandText, timeout, commandParameters, out outputs, script))
			{
				int result = command.ExecuteNonQuery();
				CopyOutputs(outputs);
				return result;
			}
		}

		public static object ExecuteScalar(CommandType commandType, string commandText)
		{
			return ExecuteScalar(commandType, commandText, (SqlParameter[])null);
		}

		public static object ExecuteScalar(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			List<KeyValuePair<SqlParameter, DbParameter>> outputs;
			using (DbCommand command = CreateCommand(commandType, commandText, DefaultTimeout, commandParameters, out outputs))
			{
				object result = command.ExecuteScalar();
				CopyOutputs(outputs);
				return result;
			}
		}

		/// <summary>
		/// Runs the stored procedure with the values given in the order of its parameters.
		/// </summary>
		public static object ExecuteScalar(string spName, params object[] parameterValues)
		{
			SqlParameter[] commandParameters = SqlParameterCache.GetSpParameterSet(spName);
			if (parameterValues != null)
			{
				for (int i = 0; i < commandParameters.Length && i < parameterValues.Length; i++)
				{
					commandParameters[i].Value = parameterValues[i];
				}
			}
			return ExecuteScalar(CommandType.StoredProcedure, spName, commandParameters);
		}

		public static DataSet ExecuteDataset(CommandType commandType, string commandText)
		{
			return ExecuteDataset(commandType, commandText, (SqlParameter[])null);
		}

		public static DataSet ExecuteDataset(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			List<KeyValuePair<SqlParameter, DbParameter>> outputs;
			using (DbCommand command = CreateCommand(commandType, commandText, DefaultTimeout, commandParameters, out outputs))
			{
				DataSet set = Fill(command);
				CopyOutputs(outputs);
				return set;
			}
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

		private static DataSet Fill(DbCommand command)
		{
			DataSet set = new DataSet();
			set.EnforceConstraints = false;
			using (MySqlDataAdapter adapter = new MySqlDataAdapter((MySqlCommand)command))
			{
				adapter.Fill(set);
			}
			return set;
		}

		private static DbCommand CreateCommand(CommandType commandType, string commandText, int timeout,
			SqlParameter[] commandParameters, out List<KeyValuePair<SqlParameter, DbParameter>> outputs)
		{
			return CreateCommand(commandType, commandText, timeout, commandParameters, out outputs, false);
		}

		private static DbCommand CreateCommand(CommandType commandType, string commandText, int timeout,
			SqlParameter[] commandParameters, out List<KeyValuePair<SqlParameter, DbParameter>> outputs, bool script)
		{
			TransactionContext context = TransactionBase.ActiveTransactionContext;
			if (context == null)
			{
				throw new InvalidOperationException("No active transaction context for " + commandText);
			}

			if (commandType == CommandType.Text && s_bareProcedureName.IsMatch(commandText))
			{
				commandType = CommandType.StoredProcedure;
				commandText = commandText.Trim();
			}

			// SQL Server finds a system procedure (sp_...) from any database; here they live in master.
			if (commandType == CommandType.StoredProcedure && commandText.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) &&
				commandText.IndexOf('.') < 0 && !commandText.Equals(PARAMS_ROWSET_PROCEDURE, StringComparison.OrdinalIgnoreCase) &&
				!MASTER_DATABASE.Equals(context.Connection.Database, StringComparison.OrdinalIgnoreCase))
			{
				commandText = MASTER_DATABASE + "." + commandText;
			}

			if (commandType == CommandType.Text && !script)
			{
				commandText = MapDialect(commandText);
			}

			SetSqlMode(context, commandType == CommandType.Text && !script);

			DbCommand command = context.Connection.CreateCommand();
			command.Transaction = context.Transaction;
			command.CommandType = commandType;
			command.CommandText = commandText;
			command.CommandTimeout = timeout;

			outputs = new List<KeyValuePair<SqlParameter, DbParameter>>();
			if (commandParameters != null)
			{
				foreach (SqlParameter parameter in commandParameters)
				{
					if (parameter == null)
						continue;
					DbParameter providerParameter = command.CreateParameter();
					providerParameter.ParameterName = ProviderName(parameter, commandType);
					if (parameter.Direction == ParameterDirection.ReturnValue)
					{
						providerParameter.Direction = ParameterDirection.Output;
						providerParameter.Value = 0;
					}
					else
					{
						providerParameter.Direction = parameter.Direction;
						providerParameter.Value = ToProviderValue(parameter.Value);
					}
					command.Parameters.Add(providerParameter);
					if (parameter.Direction != ParameterDirection.Input)
					{
						outputs.Add(new KeyValuePair<SqlParameter, DbParameter>(parameter, providerParameter));
					}
				}
			}
			return command;
		}

		/// <summary>
		/// The SQL Server dialect of the code's SQL text in its MariaDB form: the schema dbo is left
		/// out (master.dbo.X is master.X, where the system views live), fn_my_permissions(null, 'server')
		/// is the view master.fn_my_permissions, a batch "[use db] if [not] exists (...) BEGIN ... END" (one
		/// statement a line, EXEC sp args being CALL sp(args)) is a compound statement (after USE db),
		/// and the server permissions VIEW SERVER STATE and
		/// VIEW ANY DEFINITION are MariaDB's PROCESS and SHOW VIEW on *.*; table variables see
		/// MapTableVariables. ALTER DATABASE x SET SINGLE_USER WITH ROLLBACK IMMEDIATE ends the other
		/// sessions on x (MULTI_USER: nothing to do).
		/// </summary>
		internal static string MapDialect(string commandText)
		{
			string text = s_dboSchema.Replace(commandText, string.Empty);
			text = s_myPermissions.Replace(text, MASTER_DATABASE + ".fn_my_permissions");
			text = s_grantServerPermission.Replace(text, delegate(Match match)
			{
				string permission = match.Groups[1].Value.StartsWith("SERVER", StringComparison.OrdinalIgnoreCase) ? "PROCESS" : "SHOW VIEW";
				return "GRANT " + permission + " ON *.* TO ";
			});
			Match userAccess = s_userAccess.Match(text);
			if (userAccess.Success)
			{
				string database = userAccess.Groups[1].Success ? userAccess.Groups[1].Value.Replace("]]", "]") : userAccess.Groups[2].Value;
				return userAccess.Groups[3].Value.Equals("MULTI_USER", StringComparison.OrdinalIgnoreCase) ? "DO 0" :
					"BEGIN NOT ATOMIC FOR p IN (SELECT ID FROM information_schema.PROCESSLIST WHERE DB = '" + database.Replace("'", "''") +
					"' AND ID <> CONNECTION_ID()) DO KILL p.ID; END FOR; END";
			}
			Match dropRoutines = s_dropRoutines.Match(text);
			if (dropRoutines.Success)
			{
				// DROP PROCEDURE/FUNCTION takes one name here: one statement per name.
				StringBuilder drops = new StringBuilder();
				foreach (string name in dropRoutines.Groups[2].Value.Split(','))
					drops.Append("DROP ").Append(dropRoutines.Groups[1].Value).Append(' ').Append(name.Trim()).Append(";\n");
				return drops.ToString();
			}
			text = MapTableVariables(text);
			text = MapSearchDialect(text);
			string use = string.Empty;
			Match useMatch = s_useDatabase.Match(text);
			if (useMatch.Success)
			{
				use = "USE " + useMatch.Groups[1].Value + ";\n";
				text = text.Substring(useMatch.Length);
			}
			Match block = s_ifExistsBlock.Match(text);
			if (block.Success)
			{
				StringBuilder compound = new StringBuilder("BEGIN NOT ATOMIC IF ");
				compound.Append(block.Groups[1].Success ? "NOT " : string.Empty).Append("EXISTS ").Append(block.Groups[2].Value).Append(" THEN");
				foreach (string line in block.Groups[3].Value.Split('\n'))
				{
					string statement = line.Trim().TrimEnd(';');
					Match exec = s_execProcedure.Match(statement);
					if (exec.Success)
						statement = "CALL " + exec.Groups[1].Value + "(" + exec.Groups[2].Value.Trim() + ")";
					if (statement.Length > 0)
						compound.Append(' ').Append(statement).Append(';');
				}
				compound.Append(" END IF; END");
				text = compound.ToString();
			}
			return use + text;
		}

		/// <summary>
		/// A batch with table variables (the search's auxiliary tables, one statement a line before the
		/// query): "DECLARE @t TABLE (...)" is a temporary table t made anew, @t is t, the lines that
		/// fill it are statements of their own, and the table-valued uf_TextSplitToBigIntArray(N'1,2', N',')
		/// is the JSON_TABLE of those numbers (column Value).
		/// </summary>
		private static string MapTableVariables(string text)
		{
			MatchCollection declarations = s_tableVariable.Matches(text);
			if (declarations.Count == 0)
				return text;
			int split = 0;
			text = s_textSplit.Replace(text, delegate(Match match)
			{
				return "JSON_TABLE(CONCAT('[', '" + match.Groups[1].Value + "', ']'), '$[*]' COLUMNS (Value BIGINT PATH '$')) AS split" + (++split);
			});
			text = s_tableVariable.Replace(text, "DROP TEMPORARY TABLE IF EXISTS $1; CREATE TEMPORARY TABLE $1 $2;");
			foreach (Match declaration in declarations)
			{
				string name = declaration.Groups[1].Value;
				text = Regex.Replace(text, "@" + name + @"\b", name);
				text = Regex.Replace(text, @"^([ \t]*INSERT\s+INTO\s+(" + name + @"\b|vw_AuditLog\b.*\bFROM\s+" + name + @"\b).*?)[ \t;]*$", "$1;",
					RegexOptions.IgnoreCase | RegexOptions.Multiline);
			}
			return text;
		}

		private static void SetSqlMode(TransactionContext context, bool mssql)
		{
			object marker;
			if (s_mssqlMode.TryGetValue(context.Connection, out marker) == mssql)
				return;
			using (DbCommand command = context.Connection.CreateCommand())
			{
				command.Transaction = context.Transaction;
				command.CommandText = mssql ? SET_MSSQL_MODE : SET_DEFAULT_MODE;
				command.ExecuteNonQuery();
			}
			if (mssql)
				s_mssqlMode.Add(context.Connection, context);
			else
				s_mssqlMode.Remove(context.Connection);
		}

		private static string ProviderName(SqlParameter parameter, CommandType commandType)
		{
			string name = parameter.ParameterName == null ? string.Empty : parameter.ParameterName.TrimStart('@');
			if (commandType != CommandType.StoredProcedure)
			{
				return "@" + name;
			}
			if (parameter.Direction == ParameterDirection.ReturnValue)
			{
				return RETURN_VALUE_PARAMETER;
			}
			return PARAMETER_PREFIX + name;
		}

		private static void CopyOutputs(List<KeyValuePair<SqlParameter, DbParameter>> outputs)
		{
			foreach (KeyValuePair<SqlParameter, DbParameter> output in outputs)
			{
				object value = output.Value.Value;
				output.Key.Value = value == null ? DBNull.Value : value;
			}
		}

		/// <summary>
		/// The value as the provider takes it: SqlTypes unwrapped (their nulls become DBNull),
		/// enums as their numbers, a char as a one-letter string.
		/// </summary>
		internal static object ToProviderValue(object value)
		{
			if (value == null)
				return DBNull.Value;
			INullable nullable = value as INullable;
			if (nullable != null)
			{
				if (nullable.IsNull)
					return DBNull.Value;
				if (value is SqlString) return ((SqlString)value).Value;
				if (value is SqlDateTime) return ((SqlDateTime)value).Value;
				if (value is SqlInt64) return ((SqlInt64)value).Value;
				if (value is SqlInt32) return ((SqlInt32)value).Value;
				if (value is SqlInt16) return ((SqlInt16)value).Value;
				if (value is SqlByte) return ((SqlByte)value).Value;
				if (value is SqlBoolean) return ((SqlBoolean)value).Value;
				if (value is SqlGuid) return ((SqlGuid)value).Value;
				if (value is SqlDouble) return ((SqlDouble)value).Value;
				if (value is SqlSingle) return ((SqlSingle)value).Value;
				if (value is SqlDecimal) return ((SqlDecimal)value).Value;
				if (value is SqlMoney) return ((SqlMoney)value).Value;
				if (value is SqlBinary) return ((SqlBinary)value).Value;
			}
			if (value is Enum)
				return Convert.ChangeType(value, Enum.GetUnderlyingType(value.GetType()));
			if (value is char)
				return value.ToString();
			return value;
		}
	}
}
