/*
 * Serialization error code 1200; DocServiceErrCodes.IllegalArguments shares that number.
 */
namespace Connectivity.Core.Exceptions
{
    public enum SerializeErrCodes
    {
        SerializeNullObject = 1200,
    }
}
