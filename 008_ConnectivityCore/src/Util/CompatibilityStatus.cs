/*
 * The values -1, 0 and 1 mirror comparison results, and Compatible aliases EqualToSystem.
 */
namespace Connectivity.Core.Util
{
    public enum CompatibilityStatus
    {
        LessThanSystem = -1,
        EqualToSystem = 0,
        GreaterThanSystem = 1,
        Compatible = EqualToSystem
    }
}
