/*
 * Values are fixed at 0, 1 and 2; an uninitialized field equals 0.
 */
namespace Connectivity.Core.Operations
{
    public enum ResourceAction
    {
        C=0,
        U=1,
        D=2,
    }
}
