namespace Connectivity.Document.Util
{
	/// <summary>
	/// Status values the document procedures return in their first result set.
	/// </summary>
	public class DocEnum
	{
		public const int DEF_SUCCESS = 0;
		public const int ERR_NOTFOUND = 1;
		public const int ERR_LOCKED = 2;
		public const int ERR_DUPE = 3;
		public const int ERR_UNIQUE_NAME = 4;
	}

	/// <summary>
	/// Codes of the rows DeleteFileFromFolder and GetFileDeleteRestrictions return.
	/// </summary>
	public enum DeleteRestrictionCodes
	{
		SUCCESS = 0,
		DELETE_FILE = 1,
		CHECKED_OUT = 2,
		CHANGE_NOTICE = 3,
	}

	/// <summary>
	/// Codes of the rows DeleteFolder and GetFolderDeleteRestrictions return.
	/// </summary>
	public enum DeleteFolderRestrictionCodes
	{
		PASS = 0,
		NESTED_NOT_EMPTY = 1,
		LOCKED = 2,
	}

	/// <summary>
	/// Restriction codes; the client casts them by value to its DocumentRestriction.Reason.
	/// </summary>
	public enum DocumentRestrictionCodes : int
	{
		FileDependantParents = 0,
		FileCheckedOut = 1,
		FileOldVersion = 2,
		FileLinkedToItem = 3,
		FileAttachedToItem = 4,
		FileParentSameName = 5,
		FolderIsRoot = 6,
		BadFolderId = 7,
		MoveFolderExists = 8,
		MoveFolderDescendentCheckedOut = 9,
		MoveFolderChildRootInvalid = 10,
		MoveFolderLibraryRelationshipInvalid = 11,
		MoveFolderConcurrent = 12,
		FileStatusTrackingDisabled = 13,
		FileStatusChildNotUpToDate = 14,
		MoveFolderDestinationIsDescendant = 15,
		MoveFolderDestinationIsSelf = 16,
		MoveFolderFolderFileNameCollision = 17,
		FolderIsAMemberFolder = 5000,
		FileIsCloaked = 5001,
		FileIsCheckedOut = 5002,
		FileIsLocked = 5003,
	}

	/// <summary>
	/// State argument of PropertyService.AddPropertyGroup.
	/// </summary>
	public enum ActiveState
	{
		Inactive = 0,
		Active = 1,
	}

	/// <summary>
	/// Attribute kinds of property definitions the document services add.
	/// </summary>
	public class PropertyDefAttributeDefinition
	{
		public const int ObjectTypeId = (int)Connectivity.Core.Objects.PropertyDefAttributeKind.SupportedMapping;
	}
}

namespace Connectivity.Core.Permissions
{
	/// <summary>
	/// Administrative permissions checked in code; values are system permission ids.
	/// </summary>
	public enum AdminPerms
	{
		AccessAsOtherUser = (int)Connectivity.Core.Objects.Permission.SystemPermission.FileUndoCheckOutAllUsers,
	}
}
