/*
 * Wraps the stored procedures that register, look up, update and remove knowledge libraries and
 * library partitions. Each call fetches the parameter array for its procedure from
 * SqlParameterCache, fills it by position and runs it through SqlAccess. Library reads turn each
 * row into a KnowledgeLibrary through one shared converter, so every library procedure read here
 * must return the same six columns in the same order. Partition reads build LibraryPartition
 * objects from a first result set of id and display name, then attach update associations read
 * from a second result set.
 */
namespace Connectivity.Core.DataAccess
{
	using System;
	using System.Collections;
	using System.Data;
	using System.Data.SqlClient;
	using System.Data.Common;
	using System.Net.Sockets;
	using System.Runtime.InteropServices;
	using System.Xml.Serialization;
	using System.Security.Principal;

	using Connectivity.Core.Database;
	using Connectivity.Core.Exceptions;
	using Connectivity.Core.Objects;
	using Connectivity.Core.Util;
	using Connectivity.Core.Services;


	/// <summary>
	/// Data access for knowledge libraries and library partitions.
	/// </summary>
	public class KnowledgeLibraries
	{
		#region Constants

		/// <summary>
		/// Each procedure name is also the key used to fetch its parameter array from
		/// SqlParameterCache, so the positional assignments below must follow each procedure's
		/// declared parameter order.
		/// </summary>
		private const string INITIALIZE_LIBRARY_SP					= "InitializeKnowledgeLibrary";
		private const string DELETE_LIBRARY_SP						= "DeleteKnowledgeLibrary";
		private const string GET_LIBRARY_BY_ID_SP					= "GetKnowledgeLibraryById";
		private const string GET_LIBRARY_BY_NAME_SP					= "GetKnowledgeLibraryByName";
		private const string GET_LIBRARY_BY_GUID_SP					= "GetKnowledgeLibraryByGuid";
		private const string GET_LIBRARIES_BY_PARTITON_SP			= "GetKnowledgeLibrariesByPartition";
		private const string GET_ALL_LIBRARIES_SP					= "GetAllKnowledgeLibraries";
		private const string UPDATE_LIBRARY_SP						= "UpdateKnowledgeLibrary";
		private const string ADD_LIB_PARTITION_SP					= "AddLibraryPartition";
		private const string ADD_LIB_PARTITION_UPDATE_SP			= "AddLibraryPartitionUpdate";
		private const string GET_ALL_LIB_PARTITIONS_SP				= "GetAllLibraryPartitions";
		private const string GET_LIB_PARTITION_SP					= "GetLibraryPartition";
		private const string GET_LIB_PARTITION_FAMILY_SP			= "GetLibraryPartitionFamily";

		public const string IdOptionName							= "_LibraryId";
		public const string IdOptionPartitionId						= "_LibraryPartitionId";
		public const string IdOptionEffectivePartitionId			= "_LibraryEffectivePartitionId";
		public const string IdOptionPartitionDispName				= "_LibraryPartitionDispName";

		#endregion

		
		#region Construction, Initialization & Cleanup
		
		/// <summary>
		/// Hide the constructor.
		/// </summary>
		private KnowledgeLibraries()
		{
		}
        #endregion

		
		#region Accessors

		/// <summary>
		/// Complete registration of an Knowledge Library in the master database.
		/// </summary>
		public static void AddToKnowledgeMaster(
			long userId, string libraryName, 
			Guid libguid, string partitionId)
		{
			// Parameters are set by index, so slots 0 to 4 must match the declared order of the
			// initialize procedure; the Guid is sent as its string form rather than as a
			// uniqueidentifier value.
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(INITIALIZE_LIBRARY_SP);
			parms[0].Value = userId;
			parms[1].Value = libraryName;
			parms[2].Value = libguid.ToString();
			parms[3].Value = partitionId;
			parms[4].Value = 0;		// no parent id
			// The scalar the procedure returns is discarded, so callers get no id or status back
			// from this method.
			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, INITIALIZE_LIBRARY_SP, parms);
		}

		/// <summary>
		/// Remove a knowledge library, identified by its database name,
		/// from the master database.
		/// </summary>
		public static void RemoveFromKnowledgeMaster(KnowledgeLibrary library)
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(DELETE_LIBRARY_SP);
			// Only DatabaseName is sent, and the other fields of the passed object are ignored; a
			// null library fails here, before any database call is made.
			parms[0].Value = library.DatabaseName;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_LIBRARY_SP, parms);
		}

		/// <summary>
		/// convert a given SqlDataReader object to a Library object
		/// </summary>
		/// <param name="dr"></param>
		/// <returns></returns>
		private static KnowledgeLibrary ConvertSqlDataReaderToLibrary(DbDataReader dr)
		{
			// Columns are read strictly by position: 0 id, 1 name, 2 guid as text, 3 partition id,
			// 4 creation time, 5 owner. Reordering a column in any library procedure breaks every
			// read that goes through here.
			int i=0;
			long id = dr.GetInt64(i++);
			string name = dr.GetSqlString(i++).ToString(); // like this. GetString() having problem
			// The guid column arrives as text and is parsed through SqlGuid, so text that is not a
			// valid guid throws at this point.
			Guid	guid = dr.GetSqlString(i++).ToSqlGuid().Value;
			string partitionId = dr.GetSqlString(i++).ToString();
			// For a value of Unspecified kind, ToLocalTime assumes UTC; for example, 12:00 stored
			// becomes 14:00 on a server at UTC+2.
			DateTime crTime = dr.GetDateTime(i++).ToLocalTime();
			long owner = dr.GetInt64(i++);
			return new KnowledgeLibrary(id, name, guid, partitionId, crTime, owner);
		}

		/// <summary>
		/// Get all the Knowledge Library objects
		/// </summary>
		/// <returns></returns>
		public static ArrayList GetAllKnowledgeLibraries()
		{
			// Build an array list with all the libraries
			ArrayList arrCol = new ArrayList();
			// The using block disposes the reader once every row has been converted; an empty
			// result gives an empty list, never null.
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_LIBRARIES_SP))
			{
				while(dr.Read())
				{
					arrCol.Add(ConvertSqlDataReaderToLibrary(dr));
				}
			}

			return arrCol;
		}

		/// <summary>
		/// Get the Knowledge Library object by the given libid
		/// </summary>
		/// <param name="libid"></param>
		/// <returns></returns>
		public static KnowledgeLibrary GetKnowledgeLibraryById(long libid)
		{
			KnowledgeLibrary resLib = null;

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIBRARY_BY_ID_SP);
			parms[0].Value = libid;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
					GET_LIBRARY_BY_ID_SP, parms))
			{
				// Only the first row is converted; any further rows are ignored, and no row at all
				// leaves the result null.
				if (dr.Read())
				{
					resLib = ConvertSqlDataReaderToLibrary(dr);
				}
			}
			
			return resLib;
		}

		/// <summary>
		/// Get the Knowledge Library object by the given library name
		/// </summary>
		/// <param name="libraryName"></param>
		/// <returns></returns>
		public static KnowledgeLibrary GetKnowledgeLibraryByName(string libraryName)
		{
			KnowledgeLibrary resLib = null;

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIBRARY_BY_NAME_SP);
			parms[0].Value = libraryName;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
					GET_LIBRARY_BY_NAME_SP, parms))
			{
				// Same single-row rule as the id lookup: the result is null when no library has
				// this name.
				if (dr.Read())
				{
					resLib = ConvertSqlDataReaderToLibrary(dr);
				}
			}
			
			return resLib;
		}

		/// <summary>
		/// Converts every row the partition procedure yields, in reader order; a partition with no
		/// libraries gives an empty list.
		/// </summary>
		public static ArrayList GetKnowledgeLibrariesByPartitionId(string partitionId)
		{
			ArrayList response = new ArrayList();

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIBRARIES_BY_PARTITON_SP);
			parms[0].Value = partitionId;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
					   GET_LIBRARIES_BY_PARTITON_SP, parms))
			{
				while(dr.Read())
				{
					response.Add(ConvertSqlDataReaderToLibrary(dr));
				}
			}
			
			return response;
		}

		/// <summary>
		/// Get the library with the given guid in the given partition
		/// </summary>
		/// <param name="libraryguid"></param>
		/// <param name="partitionId"></param>
		/// <returns></returns>
		public static KnowledgeLibrary GetKnowledgeLibrary(Guid libraryguid, string partitionId)
		{
			KnowledgeLibrary response = null;

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIBRARY_BY_GUID_SP);
			// Both the guid text and the partition id are sent, so the lookup is scoped to that
			// partition; the result is null when nothing matches.
			parms[0].Value = libraryguid.ToString();
			parms[1].Value = partitionId;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
				GET_LIBRARY_BY_GUID_SP, parms))
			{
				if (dr.Read())
				{
					response = ConvertSqlDataReaderToLibrary(dr);
				}
			}

			return response;
		}

		/// <summary>
		/// Update the Knowledge Library object
		/// </summary>
		public static void UpdateKnowledgeLibrary(long id, Guid libraryGuid, string partitionId)
		{

			// Only id, guid text and partition id are sent; name, creation time and owner are not
			// passed by this call.
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_LIBRARY_SP);
			parms[0].Value = id;
			parms[1].Value = libraryGuid.ToString();
			parms[2].Value = partitionId;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, UPDATE_LIBRARY_SP, parms);
		}

		/// <summary>
		/// Sends the partition id and display name by position to the add procedure; nothing is
		/// returned.
		/// </summary>
		public static void AddLibraryPartition(string partitionId, string partitionDisplayName)
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_LIB_PARTITION_SP);
			parms[0].Value = partitionId;
			parms[1].Value = partitionDisplayName;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_LIB_PARTITION_SP, parms);
		}

		/// <summary>
		/// Sends the two partition ids in from, then to, order.
		/// </summary>
		public static void AddLibraryPartitionUpdate(string fromPartitionId, string toPartitionId)
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_LIB_PARTITION_UPDATE_SP);
			parms[0].Value = fromPartitionId;
			parms[1].Value = toPartitionId;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_LIB_PARTITION_UPDATE_SP, parms);
		}

		/// <summary>
		/// One call yields two result sets: first every partition as id and display name, then
		/// pairs of partition id and update partition id that are attached to the matching
		/// partition.
		/// </summary>
		public static ArrayList GetAllLibraryPartitions()
		{
			ArrayList response = new ArrayList();

			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
					GET_ALL_LIB_PARTITIONS_SP,null))
			{
				// The table indexes the partitions of the first set by id, so the second pass can
				// find each one directly; a pair whose first id is absent is dropped. A repeated
				// id overwrites its entry, so later pairs attach only to the last object with that
				// id, while both objects stay in the list.
				Hashtable h = new Hashtable();
				while(dr.Read())
				{
					string pId = dr.GetSqlString(0).ToString();
					string pDispName = dr.GetSqlString(1).ToString();
					LibraryPartition lp = new LibraryPartition(pId, pDispName);
					h[pId] = lp;
					response.Add(lp);
				}

				dr.NextResult();

				// Example: rows (P1, P2) and (P1, P3) attach P2 and then P3 to the P1 object, in
				// reader order.
				while (dr.Read())
				{
					string pId = dr.GetSqlString(0).ToString();
					string updtPId = dr.GetSqlString(1).ToString();
					if (h.ContainsKey(pId))
					{
						LibraryPartition lpId = (LibraryPartition)h[pId];
						lpId.AddUpdateAssociation(updtPId);
					}
				}
			}
			return response;
		}

		/// <summary>
		/// Reads the partition row and then, from a second result set, its update associations.
		/// </summary>
		public static LibraryPartition GetLibraryPartition(string partitionId)
		{
			LibraryPartition response = null;

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIB_PARTITION_SP);
			parms[0].Value = partitionId;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
				GET_LIB_PARTITION_SP, parms))
			{
				if (dr.Read())
				{
					string pId = dr.GetSqlString(0).ToString();
					string pDispName = dr.GetSqlString(1).ToString();
					response = new LibraryPartition(pId, pDispName);
				}

				if (dr.NextResult())
				{
					while(dr.Read())
					{
						// Column 0 of these rows is not read, and every row in the second set is
						// attached to the single partition read above.
						string updtPId = dr.GetSqlString(1).ToString();
						response.AddUpdateAssociation(updtPId);
					}
				}
			}
			
			return response;
		}

		/// <summary>
		/// Returns the partitions the family procedure yields, in reader order, with update
		/// associations attached to the first one only.
		/// </summary>
		public static ArrayList GetLibraryPartitionFamily(string partitionId)
		{
			ArrayList response = new ArrayList();

			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_LIB_PARTITION_FAMILY_SP);
			parms[0].Value = partitionId;
			using(DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, 
					   GET_LIB_PARTITION_FAMILY_SP, parms))
			{
				while(dr.Read())
				{
					string pId = dr.GetSqlString(0).ToString();
					string pDispName = dr.GetSqlString(1).ToString();
					response.Add(new LibraryPartition(pId, pDispName));
				}


				// The first object is the target - build update associations
				if (dr.NextResult() && (response.Count >= 1))
				{
					LibraryPartition lp = (LibraryPartition)response[0];
					while(dr.Read())
					{
						// As in GetLibraryPartition, column 1 holds the associated partition id
						// and column 0 is ignored.
						string updtPId = dr.GetSqlString(1).ToString();
						lp.AddUpdateAssociation(updtPId);
					}
				}
			}
			return response;

		}
		#endregion
	}
}
