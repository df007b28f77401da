/*
 * Selects which association direction to follow; All (3) equals Children (1) | Parents (2).
 */
namespace Connectivity.Web.Services.Objects
{
    public enum AssociationRelationEnum
    {
        Children = 1,
        Parents = 2,
        All = 3
    }
}
