using System;
using System.Data.Common;
using System.Text;
using System.Text.RegularExpressions;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// The SQL Server dialect of the property search's SQL text (Properties.Search/Get, the query
	/// knowledge the products register) in its MariaDB form, and the sql_variant property value.
	/// </summary>
	public static partial class SqlAccess
	{
		// The T-SQL types CAST(x AS type) names that MariaDB's CAST doesn't take, at the end of a CAST.
		private static readonly Regex s_castType = new Regex(
			@"\s+AS\s+(BIGINT|INT|SMALLINT|TINYINT|BIT|REAL|FLOAT(?:\s*\(\s*53\s*\))?|NVARCHAR(?:\s*\(\s*(\d+|MAX)\s*\))?|NTEXT|TEXT|UNIQUEIDENTIFIER|IMAGE)\s*$",
			RegexOptions.IgnoreCase);
		private static readonly Regex s_cast = new Regex(@"\bCAST\s*\(", RegexOptions.IgnoreCase);

		/// <summary>
		/// CAST(x AS t) to a T-SQL type is the cast to its MariaDB counterpart (integers SIGNED, bit
		/// UNSIGNED, real FLOAT, float DOUBLE, nvarchar CHAR of its length, 30 when it has none as in
		/// T-SQL, uniqueidentifier CHAR(36)); a backslash in a string literal is itself, as in T-SQL
		/// (the search's LIKE patterns end with ESCAPE '\').
		/// </summary>
		private static string MapSearchDialect(string text)
		{
			if (text.IndexOf('\\') >= 0)
				text = LiteralBackslashes(text);
			return s_cast.IsMatch(text) ? MapCasts(text) : text;
		}

		private static string MapCasts(string text)
		{
			StringBuilder mapped = new StringBuilder();
			int done = 0;
			for (Match cast = s_cast.Match(text); cast.Success; cast = s_cast.Match(text, done))
			{
				int open = cast.Index + cast.Length;
				int close = ClosingParenthesis(text, open);
				if (close < 0)
					break;
				string inner = MapCasts(text.Substring(open, close - open));
				Match type = s_castType.Match(inner);
				if (type.Success)
					inner = inner.Substring(0, type.Index) + " AS " + MariaDbType(type.Groups[1].Value, type.Groups[2].Value);
				mapped.Append(text, done, open - done).Append(inner).Append(')');
				done = close + 1;
			}
			return mapped.Append(text, done, text.Length - done).ToString();
		}

		private static string MariaDbType(string type, string length)
		{
			switch (Regex.Replace(type, @"\(.*$", string.Empty).Trim().ToUpperInvariant())
			{
				case "BIT": return "UNSIGNED";
				case "REAL": return "FLOAT";
				case "FLOAT": return "DOUBLE";
				case "UNIQUEIDENTIFIER": return "CHAR(36)";
				case "IMAGE": return "BINARY";
				case "NTEXT":
				case "TEXT": return "CHAR";
				case "NVARCHAR": return length.Length == 0 ? "CHAR(30)" : length.Equals("MAX", StringComparison.OrdinalIgnoreCase) ? "CHAR" : "CHAR(" + length + ")";
				default: return "SIGNED";
			}
		}

		// The index of the parenthesis closing the one before start (string literals skipped), or -1.
		private static int ClosingParenthesis(string text, int start)
		{
			int depth = 0;
			for (int i = start; i < text.Length; i++)
			{
				char c = text[i];
				if (c == '\'')
					i = text.IndexOf('\'', i + 1) < 0 ? text.Length : text.IndexOf('\'', i + 1);
				else if (c == '(')
					depth++;
				else if (c == ')' && depth-- == 0)
					return i;
			}
			return -1;
		}

		// Doubles the backslashes inside '...' literals (T-SQL's '' inside a literal is a quote).
		private static string LiteralBackslashes(string text)
		{
			StringBuilder mapped = new StringBuilder(text.Length + 8);
			bool literal = false;
			foreach (char c in text)
			{
				if (c == '\'')
					literal = !literal;
				mapped.Append(c);
				if (literal && c == '\\')
					mapped.Append('\\');
			}
			return mapped.ToString();
		}

		/// <summary>
		/// The property value column stands in for a sql_variant: the reader hands its text in the
		/// type a typed getter asks for (see VariantDataReader).
		/// </summary>
		private static DbDataReader Typed(DbDataReader reader)
		{
			return new VariantDataReader(reader);
		}
	}
}
