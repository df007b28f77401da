/*
 * Numbers process service failures in the 1600 to 1679 block with explicit values, so reordering
 * members leaves the codes unchanged. Several names here also appear in other code enums with
 * other numbers. RestrictionsOccurred, for example, is 1633 here, 1092 in DocServiceErrCodes and
 * 1387 in ProdServiceErrCodes. Codes are therefore compared within one enum type, and matching
 * them by name across types gives different integers.
 */
namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// ProcessServiceErrCodes can be extended to contain error from
    /// any method in the ProcessService
    /// </summary>
    public enum ProcessServiceErrCodes
    {
        StateHasChanged = 1600,
        /// <summary>
        /// 1601 is not assigned, so the block goes from 1600 straight to 1602.
        /// </summary>
        UpdateDenied = 1602,
        BadApproveDeadline = 1603,
        BadChangeOrderId = 1604,
        BadNumberingSchemeId = 1605,
        BadRoutingId = 1606,
        ChangeOrderNumberExists = 1607,
        GetChangeOrderFailed = 1608,
        AddChangeOrderFailed = 1609,
        MissingMasterItemId = 1610,
        ChangeOrderLocked = 1611,
        ItemOnAnotherChangeOrder = 1612,
        AddChangeOrderTypeFailed = 1613,
        DuplicateNumberSchemeName = 1614,
        NumberingSchemeInUse = 1615,
        GetAllChangeOrderTypesFailed = 1616,
        UpdateChangeOrderTypeFailed = 1617,
        GetChangeOrderNumberFailed = 1618,
        /// <summary>
        /// Numbering scheme codes 1619 to 1625 use the same member names as ProdServiceErrCodes
        /// 1340 to 1348, but with different values.
        /// </summary>
        GetNumberingSchemesFailed = 1619,
        SetDefaultNumberingSchemeFailed = 1620,
        ActivateNumberingSchemeFailed = 1621,
        DeactivateNumberingSchemeFailed = 1622,
        AddNumberingSchemeFailed = 1623,
        UpdateNumberingSchemeFailed = 1624,
        DeleteNumberingSchemeFailed = 1625,
        DeleteUserDefinedPropertyDefinitionsFailed = 1626,
        GetUserDefinedPropertyDefinitionIdsByChangeOrderTypeIdFailed = 1627,
        CannotEditItem = 1628,
        SetChangeOrderItemEditableFailed = 1629,
        OwnerMustBeChangeRequestor = 1630,
        NonChangeRequestorDenied = 1631,
        /// <summary>
        /// NumberingSchemeIsDefault is 1632 here and 1397 in ProdServiceErrCodes.
        /// </summary>
        NumberingSchemeIsDefault = 1632,
        RestrictionsOccurred = 1633,
        ItemObsolete = 1634,
        GetChangeOrderNumberSchemeStartFailed = 1635,
        GetChangeOrderNumberSchemeStartFailedProviderDoesNotSupport = 1636,
        SetChangeOrderNumberSchemeStartFailed = 1637,
        SetChangeOrderNumberSchemeStartFailedProviderDoesNotSupport = 1638,
        SetChangeOrderNumberSchemeStartFailedStartNumberMustBeGreaterThanCurrent = 1639,
        GetChangeOrderNumberFailedAutoFieldNumberUsedUp = 1640,
        /// <summary>
        /// These three rollback codes, 1641 to 1643, share their names with ProdServiceErrCodes
        /// 1408 to 1410.
        /// </summary>
        GetRollbackItemLifeCycleStatesInfoFailed = 1641,
        RollbackItemLifeCycleStatesFailed = 1642,
        RollbackItemLifeCycleStatesCancelFailed = 1643,
        /// <summary>
        /// if change order is cancelled, returned, approved or closed, it
        /// cannot be rolled back
        /// </summary>
        ChangeOrderNotActive = 1644,
        /// <summary>
        /// thrown if client invokes ProcessService.RollbackItemLifeCycleStates with an item
        /// that isnt attached to the change order being rolled back
        /// </summary>
        ItemNotOnChangeOrder = 1645,
        GetItemUserDefinedPropertyDefinitionIdsByChangeOrderTypeIdFailed = 1646,
        DeleteChangeOrderFailed = 1647,
        NonResponsibleEngineerDenied = 1648,
        GetAllPropertyDefinitionsFailed = 1649,
        GetItemPropertyDefinitionsFailed = 1650,
        GetAllUserDefinedPropertyDefinitionsFailed = 1651,
        /// <summary>
        /// 1652 is skipped; casting it gives an unnamed value, for which Enum.IsDefined returns
        /// false.
        /// </summary>
        AddItemUserDefinedPropertyDefinitionsFailed = 1653,
        GetPropertiesByChangeOrderIdsFailed = 1654,
        GetItemPropertiesByChangeOrderIdsAndItemIdsFailed = 1655,
        PSReviewerCannotBeChangeRequestor = 1656,
        /// <summary>
        /// IllegalNullParam is 1657 here but 1080 in DocServiceErrCodes.
        /// </summary>
        IllegalNullParam = 1657,
        GetMarkupFolderFailed = 1658,
        NoMarkupFolder = 1659,
        InvalidMarkupFolderID = 1660,
        SetMarkupFolderFailed = 1661,
        /// <summary>
        /// The numbers 1662 and 1663 are not assigned, so the sequence jumps from 1661 to 1664.
        /// </summary>
        GetRequireReviewLifeCycleStateBeforeChangeOrderReviewFailed = 1664,
        SetRequireReviewLifeCycleStateBeforeChangeOrderReviewFailed = 1665,
        GetDefaultWorkflowFailed = 1666,
        SetDefaultWorkflowFailed = 1667,
        GetAllActiveWorkflowsFailed = 1668,
        GetWorkflowInfoFailed = 1669,
        GetChangeOrderMarkupFolderIdFailed = 1670,
        SetChangeOrderMarkupFolderIdFailed = 1671,
        GetChangeOrderMarkupFolderEnabledFailed = 1672,
        SetChangeOrderMarkupFolderEnabledFailed = 1673,
        NoDefaultWorkflow = 1674,
        BadWorkflowID = 1675,
        GetInitialWorkflowFailed = 1676,
        BadWorkflowRoleID = 1677,
        BadWorkflowActiveID = 1678,
        /// <summary>
        /// Last member and highest code, 1679.
        /// </summary>
        ItemlessChangeOrder = 1679
    }
}
