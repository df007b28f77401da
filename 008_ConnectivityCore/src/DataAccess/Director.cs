using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Collections;
using System.Threading;

using Connectivity.Core.Database;
using static Connectivity.Core.Objects.Permission;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Pairs a system permission with how inaccessible objects are handled and which access bits
	/// are sent to the audit procedure.
	/// </summary>
	public class PermissionMap
	{
		public SystemPermission roleperm;
		public Director.FailureCase failCase;
		public Director.AccessType access;
		public PermissionMap( SystemPermission rperm, Director.FailureCase fail, Director.AccessType atype )
		{
			roleperm = rperm;
			failCase = fail;
			access = atype;
		}
	}

	public class Director
	{

		public enum AccessType
		{
			/// <summary>
			/// Each value is a distinct bit so combinations such as WriteCreate (2 | 8 = 10) can be
			/// passed as one int to the audit procedure.
			/// </summary>
			Read = 0x1<<0,
			Write = 0x1<<1,
			Delete = 0x1<<2,
			Create = 0x1<<3,
			WriteCreate = Write | Create,
			Move = 0x1<<4
		}

		public enum FailureCase
		{
			AllowAll,  // allow access to all objects regardless of what isn't accessible
			DenyAnyInaccessibles, // if atleast 1 unaccessible object is found in the operation set, don't show anything
			/// <summary>
			/// Denies only when the count of inaccessible ids reaches the total id count returned
			/// by the audit procedure.
			/// </summary>
			DenyAllInaccessibles // if there are only inaccessibles in the operation set, don't show anything			
		}
		// A common use case for this director will be selecting a set of EntityObjects from the
		// DB.  That will usually translate to invoking a stored procedure or some SQL select text.
		// We also accommodate for sql updates/inserts/deletes which usually involve a trailing select
		// that returns a single value.  The trailing select indicates what goes wrong if the operation failed
		private static readonly string PURGE_AUDIT_LOG = "SfxPurgeAuditLog";
		private static readonly string PROCESS_AUDIT_LOG = "SfxProcessAuditLog";

		/// <summary>
		/// Read once in the static constructor, so a change to the facility configuration is not
		/// seen until the process restarts.
		/// </summary>
		private static bool m_securityFacilityEnabled;

		static Director()
		{
			FacilityConfiguration facilityCfg = FacilityConfiguration.Instance();
			m_securityFacilityEnabled = facilityCfg.CheckFacility( "ObjectBasedSecurity" );
			BuildPermissionMap();
		}

		public Director( string sprocName, params object[] sprocParams )
			: this( null, sprocName, sprocParams )
		{
		}

		public Director( string sqlCmdTxt )
			: this( sqlCmdTxt, null, null )
		{
		}

		private string m_sprocName;
		private object[] m_sprocParams;
		private string m_sqlCmdTxt;
		private bool m_includeOutputParam;

		private ArrayList m_builders = new ArrayList(); // collection of IBuilders in order of resultsets

		private Hashtable m_inaccessibleIds = new Hashtable(); // table of ids that are completely inaccessible to the principal running tx
		private Hashtable m_partialInaccessibleIds = new Hashtable(); // table of ids that are partially inaccessible (cloaked) to the principal running tx

		protected Director( string sqlcmd, string sprocName, object[] sprocParams )
		{
			m_sqlCmdTxt = sqlcmd;
			m_sprocName = sprocName;
			m_sprocParams = sprocParams;
		}

		/// <summary>
		/// This chones whether or not the principal gets to see cloaked objects or not.  Forcing it this way actually 
		/// makes it a lot easier and clean when cloaking lists of systemchildren and parentids as those have to be cloaked
		/// also, but they don't get passed to the builders to foil them and set the cloaked flag.  So we set the cloaked flag
		/// here if the user doesn't have an override permission.
		/// </summary>
		private bool CanAccessCloaked
		{
			get
			{
				// The cast uses as, so a current principal that is not a SystemPrincipal yields
				// null and the call below throws NullReferenceException.
				SystemPrincipal sPrinc = Thread.CurrentPrincipal as SystemPrincipal;
				return ( sPrinc.HasPermission( (long)SystemPermission.VaultAdmin ) );
			}
		}


		private static Hashtable s_permissionMap;
        
		private static void BuildPermissionMap()
		{
			PermissionMap[] map = new PermissionMap[] 
				{
					// Folder create - if accessing a folder is restricted, shouldn't be able to create things in it.
					new PermissionMap( SystemPermission.FolderCreate, FailureCase.DenyAnyInaccessibles, AccessType.WriteCreate ),
					// Folder delete - if accessing a folder is restricted, shouldn't be able to delete that folder.
					new PermissionMap( SystemPermission.FolderDelete, FailureCase.DenyAnyInaccessibles, AccessType.Delete ),
					// Folder read - you can always read
					new PermissionMap( SystemPermission.FolderRead, FailureCase.AllowAll, AccessType.Read ),
					// Folder rename
					new PermissionMap( SystemPermission.FolderRename, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// Folder copy
					new PermissionMap( SystemPermission.FolderCopy, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File create
					new PermissionMap( SystemPermission.FileCreate, FailureCase.DenyAnyInaccessibles, AccessType.WriteCreate ),
					// File read - you can always read
					new PermissionMap( SystemPermission.FileRead, FailureCase.AllowAll, AccessType.Read ),
					// File rename
					new PermissionMap( SystemPermission.FileRename, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File edit attachment
					new PermissionMap( SystemPermission.FileAttachEdit, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File check in
					new PermissionMap( SystemPermission.FileCheckIn, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File check out
					new PermissionMap( SystemPermission.FileCheckOut, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File undo all check out
					new PermissionMap( SystemPermission.FileUndoCheckOutAllUsers, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File undo current user check out
					new PermissionMap( SystemPermission.FileUndoCheckOutCurrentUser, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File conditional delete
					new PermissionMap( SystemPermission.FileDeleteConditional, FailureCase.DenyAnyInaccessibles, AccessType.Delete ),
					// File unconditional delete
					new PermissionMap( SystemPermission.FileDeleteUnconditional, FailureCase.DenyAnyInaccessibles, AccessType.Delete ),
					// File copy
					new PermissionMap( SystemPermission.FileCopy, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File move
					new PermissionMap( SystemPermission.FileMove, FailureCase.DenyAnyInaccessibles, AccessType.Move ),
					// File promote
					new PermissionMap( SystemPermission.FilePromote, FailureCase.DenyAnyInaccessibles, AccessType.Read ),
					// File update
					new PermissionMap( SystemPermission.FileUpdate, FailureCase.DenyAnyInaccessibles, AccessType.Read ),
					// File lock
					new PermissionMap( SystemPermission.FileLock, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// File status override
					new PermissionMap( SystemPermission.FileStatusOverride, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// Item read - you can always read
					new PermissionMap( SystemPermission.ItemRead, FailureCase.AllowAll, AccessType.Read ),
					// Item edit
					new PermissionMap( SystemPermission.ItemEdit, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// Item status change
					new PermissionMap( SystemPermission.ItemChangeLifecycle, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// Item lifecycle administration
					new PermissionMap( SystemPermission.ItemAdministerLifecycle, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// ECO create
					new PermissionMap( SystemPermission.ChangeOrderCreate, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// ECO participate
					new PermissionMap( SystemPermission.ChangeOrderParticipate, FailureCase.DenyAnyInaccessibles, AccessType.Write ),
					// Vault options get
					new PermissionMap( SystemPermission.VaultOptionsGet, FailureCase.DenyAnyInaccessibles, AccessType.Read )
				};

			// Fill up permission map
			s_permissionMap = new Hashtable();
			foreach ( PermissionMap pMap in map )
			{
				// Hashtable.Add throws on a duplicate key, so each permission may appear in the
				// table only once or the static constructor fails.
				s_permissionMap.Add( pMap.roleperm, pMap );
			}
		}
        
		public void AddResultSetBuilder( Builder builder )
		{
			// Each entry is a Builder array whose position matches the result set index consumed
			// in DelegateToBuilders.
			m_builders.Add( new Builder[1]{ builder } );
		}

		public void AddResultSetBuilder( params Builder[] builders )
		{
			m_builders.Add( builders );
		}

		[Flags]
		public enum Options
		{
			Default = 0x0,
			IncludeOutputParam = 0x1,
			NoObjectBasedSecurity = 0x2
		}
		public void Execute()
		{
			Execute( Options.Default );
		}

		public void Execute( Options options )
		{
			// With NoObjectBasedSecurity set, neither the purge nor the audit processing nor
			// cloaking runs.
			bool objectSecurity = ( ( options & Options.NoObjectBasedSecurity ) == 0 );
			m_includeOutputParam = ( ( options & Options.IncludeOutputParam ) != 0 );
            
			if ( objectSecurity )
			{
				// first purge the table
				PurgeAuditLog();
			}
            
			// then select every top level object
			ExecuteSQL();
			if ( m_securityFacilityEnabled )
			{
				if ( objectSecurity )
				{
					// then construct the audit table and eliminate all the objects that are accessible,
					// and return a collection of objects that are not accessible
					ProcessAuditLog();
				}
			}
			if ( m_securityFacilityEnabled )
			{
				if ( objectSecurity )
				{
					// make each inaccessible garden-variety object in the set a cloaked object
					if ( !CanAccessCloaked )
					{
						// Cloaking depends on the id tables filled by ProcessAuditLog, so it must
						// stay after that call.
						MakeCloakedObjects();
					}
				}
			}
		}

		private void MakeCloakedObjects()
		{
			// iterate through every builder
			foreach ( Builder[] builders in m_builders )
			{
				// iterate through every Builder.
				foreach ( Builder builder in builders )
				{
					// If the builder builds entity objects, id's available
					EntityBuilder entBuilder = builder as EntityBuilder;
					if ( entBuilder != null )
					{
						for ( int i = 0 ; i < entBuilder.Array.Count ; ++i )
						{
							//check all objects ids to be sure none are marked as inaccessible
							// the reason for this is a folder child item or the history of file
							// can be marked bad even when it is the original active target
							long[] ids = entBuilder.GetObjectIds( i );
							// One inaccessible id cloaks the whole row in every cloaking builder
							// of the set and stops checking that row; partially inaccessible ids
							// only semi-cloak and the scan continues.
							foreach ( long id in ids )
							{
								if ( m_inaccessibleIds.ContainsKey( id ) )
								{
									foreach ( Builder cloakBuilder in builders )
									{
										ICloakedBuilder cloaked = cloakBuilder as ICloakedBuilder;
										if ( cloaked != null )
										{
											cloaked.MakeCloaked( i );
										}
									}
									break;
								}
								else if ( m_partialInaccessibleIds.ContainsKey( id ) )
								{
									foreach ( Builder cloakBuilder in builders )
									{
										ISemiCloakedBuilder semiCloaked = cloakBuilder as ISemiCloakedBuilder;
										if ( semiCloaked != null )
										{
											semiCloaked.MakeSemiCloaked( i );
										}
									}
								}
							}
						}
					}
				}
			}
		}

		private void PurgeAuditLog()
		{
			SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, PURGE_AUDIT_LOG );
		}

		// Delegate the responsibility of consuming the result set from executing the IDbCommand to 
		// the appropriate builder(s).
		// Iterates thru resultsets, using by correspondingly index ordered associated builders, and then passes
		// data up to each builder.
		private void DelegateToBuilders( DbDataReader dr )
		{
			int curResultSet = 0;
			do 
			{
				// Associate with result set a set of builders. 
				Builder[] results = m_builders[curResultSet] as Builder[];
				// Build object from single row
				while ( dr.Read() )
				{
					// The column cursor restarts per row and is advanced by each builder, so
					// builders in an array must be ordered like their columns.
					int curCol = 0;
					foreach( Builder result in results )
					{
						// Each builder has its own interpretation of a set of columns
						// in a query or stored proc result set.  We allow the builder
						// to keep track of the column ordinals in a client-specific
						// way.  That is, even though stored procs must execute
						// in a server defined order, the client (builder) doesn't
						// have to accommodate for that.
						object entity = result.Build( dr, ref curCol );

						// Once the entity is built from the current row, send it up
						// to its builder, which will accumulate the entity in something
						// like an IList
						result.AddToArray( entity );
					}

				}
				curResultSet++;
			}
			while ( dr.NextResult() ); // until we're out of result sets.
		}

		private void ExecuteSQL()
		{
			if ( m_sprocName != null )
			{
				InvokeSproc();
			}
			else
			{
				InvokeCommand();
			}
		}

		private void InvokeCommand()
		{
			// With no builders registered the text runs as a non-query and any rows it returns are
			// ignored.
			if ( m_builders.Count == 0 )
			{
				SqlAccess.ExecuteNonQuery( CommandType.Text, m_sqlCmdTxt );
			}
			else
			{
				using( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.Text, m_sqlCmdTxt ) )
				{
					DelegateToBuilders( dr );
				}
			}
		}

		private void InvokeSproc()
		{
			SqlParameter[] sqlSpParams = 
				SqlParameterCache.GetSpParameterSet( m_sprocName, m_includeOutputParam );
			if ( m_sprocParams != null )
			{
				for ( int i = 0 ; i < m_sprocParams.Length ; i++ )
				{
					// A supplied SqlParameter replaces the cached slot whole; any other value,
					// including null, is assigned to the cached parameter's Value.
					if ( m_sprocParams[ i ] != null && m_sprocParams[i].GetType() == typeof ( SqlParameter ) )
					{
						sqlSpParams[i] = m_sprocParams[ i ] as SqlParameter;						
					}
					else
					{
						// This assume that the parameters are in the expected order and count
						sqlSpParams[ i ].Value = m_sprocParams[ i ];
					}
				}
			}
			if ( m_builders.Count == 0 )
			{
				SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, m_sprocName, sqlSpParams );
			}
			else
			{
				using( DbDataReader dr = 
						   SqlAccess.ExecuteReader( CommandType.StoredProcedure, m_sprocName, sqlSpParams) )
				{
					DelegateToBuilders( dr );
				}
			}
		}
        
		private void ProcessAuditLog()
		{
			/*
			 * This method fills two tables of ids.  The first table is all the ids that are NOT accessible
			 * for the given action as defined by permissionCheck.  The second is a list of ids that are
			 * partially inaccessible (cloaked).  Storing them as hash tables so they can be checked quickly.
			 * Finally the count of all entities is read.
			 */

			// start this thing out not as cloaked cause we want to let people delete cloaked things probably
			FailureCase fail = FailureCase.AllowAll;
			AccessType access = AccessType.Read;
			// try to get the current permission bits to for special handling of failure cases
			PermissionMap permMap = s_permissionMap[ServiceTransaction.ActivePermissionRequirements] as PermissionMap;
			if ( permMap != null )
			{
				access = permMap.access;
				fail = permMap.failCase;
			}

			DbDataReader dr = null;
			long idCount = 0;
			try
			{
				SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( PROCESS_AUDIT_LOG );
				SystemIdentity sid = SystemIdentity.CurrentIdentity;
				sqlSpParams[0].Value = sid.User.Id;
				sqlSpParams[1].Value = (int)access;
				// Sent as a bool, which ADO.NET passes as a bit parameter.
				sqlSpParams[2].Value = sid.HasPermission( (long)SystemPermission.FolderMaintenanceBypass );
				dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, PROCESS_AUDIT_LOG, sqlSpParams );

				// first table returns success
				dr.Read();
				int isAccessible = dr.GetInt32( 0 );

				// exit immediately if no permission to perform operation
				if ( isAccessible == 1 )
				{
					throw new EncodableException( SecurityErrCodes.PermissionDenied );
				}

				// Second query (1st ResultSet) returns the list of all inaccessible entities
				dr.NextResult();  

				while ( dr.Read() )
				{
					long id = dr.GetInt64( 0 );
					// Only the keys matter; values are null and serve as a set for fast lookup.
					m_inaccessibleIds[id] = null;
				}

				// 3rd query (2nd ResultSet) returns the list of all partial inaccessible (cloaked) entities
				dr.NextResult();  // Get the next resultset ie. Partial inaccessibles

				while ( dr.Read() )
				{
					long id = dr.GetInt64( 0 );
					m_partialInaccessibleIds[id] = null;
				}

				// 4th query (3rd ResultSet) gets cont of all entities
				dr.NextResult();  // Get the next resultset ie. Count of all builder entities
				dr.Read();
				// The count must come back as bigint, since GetInt64 does not convert other types.
				idCount = dr.GetInt64( 0 );
			}
			finally
			{
				// The reader is closed before any exception below, so a denial does not leave the
				// connection's reader open.
				if ( dr != null && ! dr.IsClosed )
				{
					dr.Close();
				}
			}

			// don't really want to cloak if the user can access cloaked stuff.
			if ( CanAccessCloaked && access == AccessType.Read )
			{
				fail = FailureCase.AllowAll;
			}

             
			/*
			 * Determine whether any of the IDs in the traversed set are inaccessible to the user invoking the API.
			 * Now, how works this for folders.  The folder query will NEVER return an inaccessible folder due
			 * to the entities getting cleared and attachments used to get the name and path if the top level
			 * entity is inaccessible.  But a folder can be returned due to having an inaccessible child, which
			 * will go under the partial inaccessibles ( cloaked ) category.  So the couple checks below will
			 * never say a folder is inaccessible.
			 */
			if ( fail == FailureCase.DenyAnyInaccessibles && m_inaccessibleIds.Count > 0 
				|| fail == FailureCase.DenyAllInaccessibles && m_inaccessibleIds.Count >= idCount )
			{
				throw new EncodableException( SecurityErrCodes.PermissionDenied );
			}
		}
	} // class Director
} // namespace Connectivity.Core.DataAccess
