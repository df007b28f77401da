/*
 * Records and reads, for one entity class, a pair of optional filter ids through two stored
 * procedures, filling the parameter arrays from SqlParameterCache by position. A class with no
 * stored row reads back as a default Searchable rather than null.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	public class SearchableEntityClass
	{
		const string ADD_SEARCHABLE_ENTITYCLASS_SP = "AddSearchableEntityClass";
		const string GET_SEARCHABLE_ENTITYCLASS_SP = "GetSearchableEntityClass";

		public static void AddSearchableEntityClass(EntityClass entityClassId, long? filterId, long? latestFilterId)
		{
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(ADD_SEARCHABLE_ENTITYCLASS_SP);
			// The enum is cast to long so the procedure receives the entity class's numeric value.
			oParams[0].Value = (long)entityClassId;
			oParams[1].Value = filterId;
			oParams[2].Value = latestFilterId;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure,ADD_SEARCHABLE_ENTITYCLASS_SP, oParams);
		}


		public static Searchable GetSearchableEntityClass(EntityClass entityClassId)
		{
			DbDataReader oReader = null;
			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_SEARCHABLE_ENTITYCLASS_SP);
				oParams[0].Value = (long)entityClassId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_SEARCHABLE_ENTITYCLASS_SP, oParams);

				// Only the first row is read. A NULL column becomes a null id. With no row at all,
				// control falls past the finally block to the default Searchable.
				if(oReader.Read())
				{
					long? activeFilterId = (oReader.IsDBNull(0))?null:new long?(oReader.GetInt64(0));
					long? latestFilterId = (oReader.IsDBNull(1))?null:new long?(oReader.GetInt64(1));

					return new Searchable(activeFilterId, latestFilterId);
				}
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return new Searchable();
		}
	}
}
