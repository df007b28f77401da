/*
 * Vault error codes numbered explicitly from 1 through 4.
 */
namespace Connectivity.Core.Util
{
    public enum VaultErrorCodes
    {
        DbFileNotInFileStore = 1,
        FileNotInDb = 2,
        DatabaseNotAttached = 3,
        DatabaseNotAccessible = 4,
    }
}
