/*
 * Only the first two values are explicit and the rest count up, so UnableToWriteAttributes is 107.
 */
namespace Connectivity.Core.Util
{
	public enum PermissionErrorCodes
	{
		InvalidPath = 100,
		UnableToListFiles = 101,
		UnableToListSubFolders,
		UnableToCreateFiles,
		UnableToDeleteFiles,
		UnableToCreateFolders,
		UnableToDeleteFolders,
		UnableToReadAttributes,
		UnableToWriteAttributes
	}
}
