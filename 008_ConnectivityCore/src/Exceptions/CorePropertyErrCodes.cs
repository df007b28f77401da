/*
 * Numeric error codes for property operations in the core service, each value set explicitly.
 * Member order does not follow numeric order; for example, DuplicatePropertyDefName (1031) comes
 * after BadPropertyDefId (1090).
 */
namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// These are the error codes used by CoreService for properties.
    /// </summary>
    public enum CorePropertyErrCodes
    {
        GetPropertiesFailed = 1041,
        BadPropertyGroupId = 1066,
        PropertyGroupExists = 1067,
        PropertyGroupEmpty = 1069,
        BadPropertyDefId = 1090,
        DuplicatePropertyDefName = 1031,
        IntrinsicPropertyNameCollision = 1403,
        AddCustomPropertyDefFailed = 1652,
        FullContentSearchIndexingServiceDisabled = 1105,
        FullContentSearchContentIndexingDisabled = 1106,
        DuplicateConstraintDefForProperty = 1427,
        IncompatibleDataType = 1389,
        DuplicateName = 1367,
        InvalidConstraintExpression = 1432,
        InvalidPropertyConstraintEntityTypeId = 1434,
        MissingPropertyDefinitions = 1653,
        PropertyDefinitionNotFound = 1654,
        UnableToGetPropertyFromDB = 1655,
    }
}
