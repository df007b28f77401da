/*
 * Numeric error codes for component-service failures in the 1700 range, with 1703 left unassigned.
 */
namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// These are the error codes used by ComponentService.
    /// </summary>
    public enum ComponentServiceErrorCodes
    {
        /// <summary>
        /// The values are explicit, so each code keeps its number if members are reordered or
        /// added.
        /// </summary>
        GetPropertiesFailed = 1700,
        GetAllPropertyDefinitionsFailed = 1701,
        GetAllPropertyDefinitionsExtendedFailed = 1702,
        GetComponentBOMByFileIdsFailed = 1704,
        GetComponentBOMByComponentIdsFailed = 1705,
        SetPropertyDefinitionDisplayNameFailed = 1706,
        BadPropertyDefinitionId = 1707,
        FindComponentsFailed = 1708,
        GetExtractionTemplateFolderFailed = 1709,
        SetExtractionTemplateFolderFailed = 1710,
        GetAssociatedFilePathsByComponentIdsFailed = 1711,
        GetFileAssociationsByComponentIdsFailed = 1712,
    }    
}
