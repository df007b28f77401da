/*
 * Wraps a provider reader and adds conversion only to its typed getters. Each getter asks Text
 * whether the column's declared field type is string. If it is, the getter parses that text with
 * invariant rules. If not, the getter forwards to the wrapped reader's own getter. Every other
 * member passes straight through, so GetValue, GetString and the indexers return the stored text
 * with no conversion.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Globalization;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// The reader SqlAccess hands out. SQL Server keeps a property value as a sql_variant that
	/// reads back in the type it was stored with; here the value column is text, so a typed getter
	/// called on a text value converts it (numbers and dates as the provider writes them,
	/// invariant; a bit as 1/0). Everything else is the provider's reader as it is.
	/// </summary>
	internal sealed class VariantDataReader : DbDataReader
	{
		/// <summary>
		/// The wrapped reader, which this wrapper owns: Read, NextResult, Close and Dispose all go
		/// to it, so callers should close or dispose only the wrapper.
		/// </summary>
		private readonly DbDataReader m_reader;

		public VariantDataReader(DbDataReader reader)
		{
			m_reader = reader;
		}

		/// <summary>
		/// Chooses the path by the column's declared type, not by the value in the row, so a
		/// non-string column never reaches the parsing branch.
		/// </summary>
		private string Text(int ordinal)
		{
			return m_reader.GetFieldType(ordinal) == typeof(string) ? m_reader.GetString(ordinal) : null;
		}

		public override long GetInt64(int ordinal)
		{
			string text = Text(ordinal);
			// NumberStyles.Integer allows only whitespace and a leading sign, so "42" gives 42,
			// while "4.2" or "1,000" throws FormatException instead of being rounded; a value
			// outside the long range throws OverflowException.
			return text == null ? m_reader.GetInt64(ordinal) : long.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public override int GetInt32(int ordinal)
		{
			string text = Text(ordinal);
			return text == null ? m_reader.GetInt32(ordinal) : int.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public override short GetInt16(int ordinal)
		{
			string text = Text(ordinal);
			return text == null ? m_reader.GetInt16(ordinal) : short.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public override byte GetByte(int ordinal)
		{
			string text = Text(ordinal);
			// Text outside 0 to 255, such as "-1" or "256", throws OverflowException here, because
			// byte.Parse does not wrap the value.
			return text == null ? m_reader.GetByte(ordinal) : byte.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public override double GetDouble(int ordinal)
		{
			string text = Text(ordinal);
			// NumberStyles.Float accepts a decimal point and an exponent but no thousands
			// separator, so "1.5E3" gives 1500 and "1,500" throws FormatException.
			return text == null ? m_reader.GetDouble(ordinal) : double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
		}

		public override float GetFloat(int ordinal)
		{
			string text = Text(ordinal);
			return text == null ? m_reader.GetFloat(ordinal) : float.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
		}

		public override decimal GetDecimal(int ordinal)
		{
			string text = Text(ordinal);
			return text == null ? m_reader.GetDecimal(ordinal) : decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
		}

		public override DateTime GetDateTime(int ordinal)
		{
			string text = Text(ordinal);
			// Parsing uses the invariant culture, so the result does not depend on the thread's
			// current culture.
			return text == null ? m_reader.GetDateTime(ordinal) : DateTime.Parse(text, CultureInfo.InvariantCulture);
		}

		public override bool GetBoolean(int ordinal)
		{
			string text = Text(ordinal);
			if (text == null)
				return m_reader.GetBoolean(ordinal);
			long number;
			// Numeric text counts as a bit, so "1" is true, "0" is false and "-5" is also true.
			// Other text goes to bool.Parse, which accepts only "True" or "False" in any case and
			// throws for anything else.
			return long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out number) ? number != 0 : bool.Parse(text);
		}

		public override Guid GetGuid(int ordinal)
		{
			string text = Text(ordinal);
			// The Guid constructor accepts 32 hex digits with or without hyphens or braces, and
			// throws FormatException for any other text.
			return text == null ? m_reader.GetGuid(ordinal) : new Guid(text);
		}

		public override object this[int ordinal] { get { return m_reader[ordinal]; } }
		public override object this[string name] { get { return m_reader[name]; } }
		public override int Depth { get { return m_reader.Depth; } }
		public override int FieldCount { get { return m_reader.FieldCount; } }
		public override bool HasRows { get { return m_reader.HasRows; } }
		public override bool IsClosed { get { return m_reader.IsClosed; } }
		public override int RecordsAffected { get { return m_reader.RecordsAffected; } }
		public override int VisibleFieldCount { get { return m_reader.VisibleFieldCount; } }
		public override char GetChar(int ordinal) { return m_reader.GetChar(ordinal); }
		public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) { return m_reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length); }
		public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) { return m_reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length); }
		public override string GetDataTypeName(int ordinal) { return m_reader.GetDataTypeName(ordinal); }
		public override Type GetFieldType(int ordinal) { return m_reader.GetFieldType(ordinal); }
		public override string GetName(int ordinal) { return m_reader.GetName(ordinal); }
		public override int GetOrdinal(string name) { return m_reader.GetOrdinal(name); }
		public override string GetString(int ordinal) { return m_reader.GetString(ordinal); }
		public override object GetValue(int ordinal) { return m_reader.GetValue(ordinal); }
		public override int GetValues(object[] values) { return m_reader.GetValues(values); }
		public override bool IsDBNull(int ordinal) { return m_reader.IsDBNull(ordinal); }
		public override bool NextResult() { return m_reader.NextResult(); }
		public override bool Read() { return m_reader.Read(); }
		public override DataTable GetSchemaTable() { return m_reader.GetSchemaTable(); }
		public override Type GetProviderSpecificFieldType(int ordinal) { return m_reader.GetProviderSpecificFieldType(ordinal); }
		public override object GetProviderSpecificValue(int ordinal) { return m_reader.GetProviderSpecificValue(ordinal); }
		public override int GetProviderSpecificValues(object[] values) { return m_reader.GetProviderSpecificValues(values); }
		/// <summary>
		/// The enumerator walks this wrapper rather than m_reader, so each record goes through this
		/// class's Read; false leaves the reader open when enumeration ends.
		/// </summary>
		public override IEnumerator GetEnumerator() { return new DbEnumerator(this, false); }
		public override void Close() { m_reader.Close(); }

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				m_reader.Dispose();
		}
	}
}
