/*
 * Extension methods that read one column of a DbDataReader as a System.Data.SqlTypes value,
 * checking IsDBNull before GetValue so that GetValue is only called on non-NULL columns. The typed
 * getters convert whatever the column holds with Convert, while GetSqlValue chooses the SqlType
 * from the column's declared field type.
 */
using System;
using System.Data.Common;
using System.Data.SqlTypes;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The SqlDataReader getters the builders call, for the provider's reader: NULL gives the
	/// SqlType's Null.
	/// </summary>
	public static class SqlDataReaderExtensions
	{
		public static SqlString GetSqlString(this DbDataReader reader, int i)
		{
			if (reader.IsDBNull(i))
				return SqlString.Null;
			object value = reader.GetValue(i);
			// A non-string column is converted to text, so an int column holding 42 gives
			// SqlString "42".
			return new SqlString(value as string ?? Convert.ToString(value));
		}

		public static SqlBoolean GetSqlBoolean(this DbDataReader reader, int i)
		{
			return reader.IsDBNull(i) ? SqlBoolean.Null : new SqlBoolean(Convert.ToBoolean(reader.GetValue(i)));
		}

		public static SqlInt32 GetSqlInt32(this DbDataReader reader, int i)
		{
			// Convert.ToInt32 accepts other numeric types, so a long 7 gives 7, while a value
			// outside the Int32 range throws OverflowException.
			return reader.IsDBNull(i) ? SqlInt32.Null : new SqlInt32(Convert.ToInt32(reader.GetValue(i)));
		}

		public static SqlInt64 GetSqlInt64(this DbDataReader reader, int i)
		{
			return reader.IsDBNull(i) ? SqlInt64.Null : new SqlInt64(Convert.ToInt64(reader.GetValue(i)));
		}

		public static SqlSingle GetSqlSingle(this DbDataReader reader, int i)
		{
			return reader.IsDBNull(i) ? SqlSingle.Null : new SqlSingle(Convert.ToSingle(reader.GetValue(i)));
		}

		/// <summary>
		/// The value as its SqlType (integers by their size), or the plain value for other types.
		/// </summary>
		public static object GetSqlValue(this DbDataReader reader, int i)
		{
			Type type = reader.GetFieldType(i);
			bool isNull = reader.IsDBNull(i);
			object value = isNull ? null : reader.GetValue(i);
			if (type == typeof(int)) return isNull ? SqlInt32.Null : new SqlInt32(Convert.ToInt32(value));
			// Unsigned integers are widened to SqlInt64, and a ulong above Int64.MaxValue makes
			// Convert.ToInt64 throw OverflowException.
			if (type == typeof(long) || type == typeof(uint) || type == typeof(ulong)) return isNull ? SqlInt64.Null : new SqlInt64(Convert.ToInt64(value));
			if (type == typeof(short)) return isNull ? SqlInt16.Null : new SqlInt16(Convert.ToInt16(value));
			// From here on, the direct casts require GetValue to return exactly the declared field
			// type.
			if (type == typeof(string)) return isNull ? SqlString.Null : new SqlString((string)value);
			if (type == typeof(bool)) return isNull ? SqlBoolean.Null : new SqlBoolean((bool)value);
			if (type == typeof(DateTime)) return isNull ? SqlDateTime.Null : new SqlDateTime((DateTime)value);
			if (type == typeof(double)) return isNull ? SqlDouble.Null : new SqlDouble((double)value);
			if (type == typeof(float)) return isNull ? SqlSingle.Null : new SqlSingle((float)value);
			if (type == typeof(decimal)) return isNull ? SqlDecimal.Null : new SqlDecimal((decimal)value);
			if (type == typeof(Guid)) return isNull ? SqlGuid.Null : new SqlGuid((Guid)value);
			// Unmatched types come back unwrapped, and a NULL comes back as DBNull.Value rather
			// than null.
			return isNull ? (object)DBNull.Value : value;
		}
	}
}
