using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess.Builders
{
	/// <summary>
	/// The EntityTypeBuilder provides the ability to instantiate objects of the EntityType class based on the
	/// attributes provided and retrieved from the database.
	/// </summary>
	public class EntityTypeBuilder : Builder
	{
		#region METHODS

        /// <summary>
        /// Builds an assumed entity type from the data reader provided (no type checking is performed on column order)
        /// </summary>
        /// <param name="dr"></param>
        /// <param name="i"></param>
        /// <returns></returns>
		public override object Build(DbDataReader dr, ref int i)
		{
			// Reads four consecutive columns starting at i and leaves i just past them. A null
			// name becomes an empty string.
			long EntityID = dr.GetInt64(i++);
			string EntityName = dr.IsDBNull(i)?string.Empty:dr.GetString(i);
			i++;
            bool IsSnowflake = dr.GetBoolean(i++);
            // The class column is read as a 64-bit value before the cast to EntityClass.
            EntityClass EntityClass = (EntityClass)dr.GetInt64(i++);

            return new EntityType(EntityID, EntityName, IsSnowflake, EntityClass);
		}

		#endregion
	}
}
