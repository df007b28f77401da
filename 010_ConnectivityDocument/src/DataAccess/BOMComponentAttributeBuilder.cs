using System;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// This is the BOMComponentAttributeBuilder class. This class contains the logic needed
	/// to create objects from ADO.NET data readers.
	/// </summary>
	class BOMComponentAttributeBuilder : Builder
	{
		/// <summary>
		/// This is the default constructor for the BOMComponentAttribute builder.
		/// </summary>
		public BOMComponentAttributeBuilder()
		{
		}

		/// <summary>
		/// This method implements the data mapping logic for converting ADO.NET data
		/// to objects.
		/// </summary>
		/// <param name="dr">A <see cref="SqlDataReader"/> to convert into objects.</param>
		/// <param name="i">The current column position.</param>
		/// <returns>An <see cref="System.Object"/>.</returns>
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
        {
            // Columns are read in a fixed order starting at i, and i is advanced past all four
            // columns so the caller can keep reading the same row.
            long purposeId         = dr.GetInt64(i++);
            long componentAttDefId = dr.GetInt64(i++);
            long attributeId       = dr.GetInt64(i++);
            // Reading through GetSqlString means a database NULL becomes the text "Null" rather
            // than throwing.
            string value           = dr.GetSqlString(i++).ToString();

			return new BOMComponentAttribute( purposeId,
                                              componentAttDefId,
                                              attributeId,
                                              value );
		}
	}
}
