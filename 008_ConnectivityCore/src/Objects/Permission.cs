/*
 * Holds a permission's id and description, and defines SystemPermission, whose long values
 * ConfigService passes to ServiceAPI attributes on its methods.
 */
namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Summary description for Permissions.
	/// </summary>
	public class Permission
	{
		private long m_id;
		private string m_description;

		/// <summary>
		/// No parameterless constructor exists, so every instance is built with both values;
		/// neither is checked for null.
		/// </summary>
		public Permission(long id, string description)
		{
			m_id = id;
			m_description = description;
		}

		public long Id
		{
			get { return m_id;}
		}

		public string Description
		{
			get { return m_description;}
		}

		/// <summary>
		/// Members carry explicit numbers that are not grouped or ordered by value: FolderRename =
		/// 12 sits with the folder members although 11 and 13 are file members. Some numbers, such
		/// as 7, 16 and 25, belong to no member, so a new member needs a number checked against the
		/// whole list.
		/// </summary>
		public enum SystemPermission : long
		{
			/// <summary>
			/// Zero, so default(SystemPermission) and an uninitialized field of this type both
			/// equal AllowAny.
			/// </summary>
			AllowAny = 0,

			FolderCreate = 1,
			FolderDelete = 2,
			FolderRead = 3,
			FolderRename = 12,
			FolderCopy = 14,

			FileCreate = 4,
			FileRead = 6,
			FileRename = 11,
			FileAttachEdit = 15,
			
			FileCheckIn = 10,
			FileCheckOut = 8,
			FileUndoCheckOutAllUsers = 17,
			FileUndoCheckOutCurrentUser = 9,

			FileDeleteConditional = 5,
			FileDeleteUnconditional = 13,

			FileCopy = 18,
			FileMove = 19,

			FilePromote = 20,

			FileUpdate = 21,
			FileLock = 95,
			FileStatusOverride = 104,
			FileNamingSchemeUpdate = 112, 
			
			//Item Permissions
			ItemCreate = 22,
			ItemRead = 23,
			ItemEdit = 24,
			ItemCopy = 26,
			ItemChangeItemNumber = 27,
			ItemAdministerItemNumber = 34,
			ItemAdministerLifecycle = 28,
			ItemChangeLifecycle = 29,
			ItemBumpRevision = 30,
			ItemAdministerRevision = 31,
			ItemUserDefinedGlobalPropertyEdit = 33,
			ItemDelete = 89,
			ItemAdministerUnitOfMeasure = 91,
			ItemOverrideRestrictLifeCycleStateChangeToChangeOrder = 113,
			
			//User Permissions
			UserCreate = 39,
			UserRead = 41,
			UserUpdate = 42,
			UserAssignRole = 43,
			UserSetPassword = 44,
			UserActivate = 45,

			//Admin User Permissions
			AdminUserUpdate = 81,
			AdminUserRead = 82,

			//Vault Permissions
			VaultCreate = 46,
			VaultDelete = 47,
			VaultAttach = 48,
			VaultDetach = 49,
			VaultBackup = 62,
			VaultRestore = 63,
            VaultMove = 107, 
            VaultMigrate = 108,

			PurgeFiles = 51,
			PurgeSetOptions = 52,
			PurgeGetOptions = 53,

			PropertiesEdit = 59,
			PropertiesRebuildIndex = 60,

			ERPImport = 64,
			ERPExport = 65,
			ERPConfig = 66,

			LibraryInfoUpdate = 69,

			ContentClear = 70,
			ContentRead = 71,
			ContentPublish = 72,
			ContentCategoryAdd = 73,
			ContentCategoryDelete = 74,
			ContentCategoryUpdate = 75,

			VaultOptionsSet = 76,
			VaultOptionsGet = 77,
	
			LabelRead = 78,
			LabelCreate = 79,
			LabelDelete = 80,

			ChangeOrderRead = 92,
			ChangeOrderCreate = 93,
			ChangeOrderEdit = 83,
			ChangeOrderParticipate = 84,
			ChangeOrderRoutingCreate = 85,
			ChangeOrderRoutingEdit = 86,
			ChangeOrderNumberCreate = 87,
			ChangeOrderNumberEdit = 88,
			ChangeOrderPropertyDefEdit = 94,

			ForumRead = 90,

			LibraryCreate = 96,
			LibraryDelete = 97,
			LibraryAttach = 98,
			LibraryDetach = 99,
            LibraryMigrate = 109,

			ACLRead = 102,
			ACLWrite = 103,

			AccessCloakedEntities = 106,
			AdministerDWFWatermarkDefinitions = 105,

            ReplicateSite = 110,
            ManageSite = 111,
            /// <summary>
            /// This is an alias, not a new value: VaultAdmin equals AccessCloakedEntities (106), so
            /// the two cannot be told apart at run time, and converting 106 to a name yields only
            /// one of them.
            /// </summary>
            VaultAdmin = AccessCloakedEntities,
            FolderMaintenanceBypass = 114,
            AdminVault = 115,
		}
    }
}
