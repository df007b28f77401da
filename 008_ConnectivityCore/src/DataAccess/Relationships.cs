using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Functions for working with Relationships
	/// </summary>
	public class Relationships
	{
		#region " * Private Constants *"

		private const string ADD_RELATIONSHIPTYPE_SP = "AddRelationshipType";
		private const string ADD_RELATIONSHIPCLASS_SP = "AddRelationshipClass";
        private const string GET_RELATIONSHIPCLASS_SP = "GetRelationshipClass";

		#endregion

		#region " * Public Methods *"

		/// <summary>
		/// Initializes relationship types
		/// </summary>
		public static void Initialize()
		{
			AddRelationshipType(RelationshipType.Containment, "Containment");
		}

		#endregion

		#region " * Private Methods *"

		/// <summary>
		/// Adds a relationship type
		/// </summary>
		/// <param name="typeId">Type ID</param>
		/// <param name="typeName">Type name</param>
		private static void AddRelationshipType(RelationshipType typeId,
			string typeName)
		{
			// Parameters are filled by position, so the order here must match the order the cache
			// returns for the stored procedure.
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_RELATIONSHIPTYPE_SP);
			// The enum is passed as is; AddRelationshipClass casts to long instead, so the
			// parameter's declared type decides how this converts.
			parms[0].Value = typeId; 
			parms[1].Value = typeName;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_RELATIONSHIPTYPE_SP,parms);
		}

		/// <summary>
		/// Adds a relationship class
		/// </summary>
		/// <param name="relationshipName">Relationship name</param>
		/// <param name="relationshipTypeId">Relationship type ID : of the enum Connectivity.Core.Objects.RelationshipType</param>
		/// <param name="parentEntityClassId">Entity Class ID of the parent object in the relationship : of the enum Connectivity.Core.Objects.EntityClass</param>
		/// <param name="childEntityClassId">Entity Class ID of the child object in the relationship : of the enum Connectivity.Core.Objects.EntityClass</param>
		/// <param name="relationshipView">View name for the relationship</param>
		/// <returns>ID of the relationship class</returns>
		public static long AddRelationshipClass(string relationshipName,
			RelationshipType relationshipTypeId,
			EntityClass parentEntityClassId,
			EntityClass childEntityClassId,
			string relationshipView)
		{
			// Stays 0 when the procedure returns no row, so callers cannot tell a failed add from
			// an ID of 0.
			long relationshipClassId = 0;
			DbDataReader dr = null;
			try
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_RELATIONSHIPCLASS_SP);
				parms[0].Value = relationshipName; 
				parms[1].Value = (long) relationshipTypeId;
				parms[2].Value = (long) parentEntityClassId; 
				parms[3].Value = (long) childEntityClassId;
				parms[4].Value = relationshipView;

				// The reader holds the connection open; the finally block closes it even when Read
				// or GetInt64 throws.
				dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, ADD_RELATIONSHIPCLASS_SP, parms);
				if (dr.Read())
				{
					// The new class ID is expected as a bigint in the first column of the first
					// row; later rows are ignored.
					relationshipClassId = dr.GetInt64(0);
				}
			}
			finally
			{
				if (dr != null)
				{
					if (!dr.IsClosed)
						dr.Close();
				}
			}
			return relationshipClassId;
		}

		/// <summary>
		/// Converts a data reader row to a Connectivity.Core.Objects.RelationshipClass object
		/// </summary>
		/// <param name="dr">SqlDataReader : could be obtained by shared methods</param>
		/// <returns>Connectivity.Core.Objects.RelationshipClass</returns>
		/// <remarks>Caller is responsible for cleaning up SqlDataReader</remarks>
		private static RelationshipClass BuildRelationshipClass(DbDataReader dr)
		{
			// Column order is fixed: ID, name, type, parent, child, view; only name and view may
			// be NULL.
			long relationshipClassId = dr.GetInt64(0);
			// A NULL name becomes null rather than an empty string.
			string relationshipName = (dr.GetSqlString(1).IsNull)? null:dr.GetSqlString(1).ToString();
			long relationshipTypeId = dr.GetInt64(2);
			long parentEntityClassId = dr.GetInt64(3);
			long childEntityClassId = dr.GetInt64(4);
			string relationshipView = dr.GetSqlString(5).IsNull? null: dr.GetSqlString(5).ToString();

			// The casts to the enums do not check the stored values, so an unknown ID comes
			// through as an undefined enum value.
			RelationshipClass relClass = new RelationshipClass(relationshipClassId,
				relationshipName, (RelationshipType) relationshipTypeId,
				(EntityClass)parentEntityClassId, (EntityClass)childEntityClassId,
				relationshipView);
			return relClass;
		}

		/// <summary>
		/// Gets all RelationshipClasses
		/// </summary>
		/// <param name="relationshipTypeId">Type of RelationshipClasses to filter on (-1 for all)</param>
		/// <param name="parentEntityClassId">Parent of RelationshipClasses to filter on (-1 for all)</param>
		/// <param name="childEntityClassId">Child of RelationshipClasses to filter on (-1 for all)</param>
		/// <returns>ArrayList Collection of Connectivity.Core.Objects.RelationshipClass objects</returns>
		public static ArrayList GetRelationshipClasses(RelationshipType? relationshipTypeId,
			EntityClass? parentEntityClassId, EntityClass? childEntityClassId)
		{
			ArrayList arr = new ArrayList();
			DbDataReader dr = null;
			try
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_RELATIONSHIPCLASS_SP);
				// Reading .Value throws InvalidOperationException when an argument is null, so all
				// three filters must be given even though they are nullable.
				parms[0].Value = (long) relationshipTypeId.Value;
				parms[1].Value = (long) parentEntityClassId.Value; 
				parms[2].Value = (long) childEntityClassId.Value;

				dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_RELATIONSHIPCLASS_SP, parms);
				// Returns an empty list, never null, when nothing matches.
				while (dr.Read())
				{
					arr.Add(BuildRelationshipClass(dr));
				}
			}
			finally
			{
				if (dr != null)
				{
					if (!dr.IsClosed)
						dr.Close();
				}
			}
			return arr;
		}

		#endregion

		#region " * Constructors *"

		public Relationships()
		{
		}

		#endregion	
    }
}
