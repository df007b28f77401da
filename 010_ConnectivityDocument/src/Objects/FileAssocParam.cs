/*
 * Numbered choices for the kind of file association and for which related files to include.
 */
namespace Connectivity.Document.Objects
{
	#region AssociationTypeEnum
	public enum AssociationTypeEnum
	{
		Dependency		=	0,
		Attachment		=   1,
		LatestOnly		=	2,
		AllIterations	=	3,
	}

	public enum AssociationRelationEnum 
	{
		Children		=	1,
		Parents			=	2,
		All				=	3,
	}
	#endregion
}
