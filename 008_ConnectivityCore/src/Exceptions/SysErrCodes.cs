/*
 * Its only member, UnspecifiedSystemException, is 0 and so is also default(SysErrCodes).
 */
namespace Connectivity.Core.Exceptions
{
    public enum SysErrCodes
    {
        UnspecifiedSystemException = 0
    }
}
