/*
 * Security restriction codes, numbered explicitly from 4000 through 4002.
 */
namespace Connectivity.Core.Objects
{
    public enum SecurityRestrictionCodes
    {
        LessRestrctiveThanParent = 4000,

        BadEntityId = 4001,

        UnsupportedEntityClass = 4002
    }
}
