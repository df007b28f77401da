/*
 * Numbers product service failures with explicit values from 1300 to 1437. This block sits between
 * the document service codes, which end at 1228, and the ERP codes, which start at 1500. Because
 * each number is written out, reordering or inserting members leaves existing codes intact. A few
 * numbers are unassigned: 1363, 1403, 1430, 1432 and 1434. Casting one of them yields a value with
 * no name, so Enum.IsDefined returns false and ToString prints the bare number.
 */
namespace Connectivity.Core.Exceptions
{
    public enum ProdServiceErrCodes
    {
        /// <summary>
        /// BadId opens the block at 1300, and the Bad* members 1300 to 1305 come before the
        /// operation-failure codes.
        /// </summary>
        BadId = 1300,
        BadUserId = 1301,
        BadItemRevision = 1302,
        BadMasterItemId = 1303,
        BadRevisionNumber = 1304,
        BadRevisionNumberFormat = 1305,
        UpdateItemsFailed = 1306,
        UpdateItemFailed = 1307,
        DeleteItemsFailed = 1308,
        GetTipItemRevisionsFailed = 1309,
        GetItemRevisionHistoryFailed = 1310,
        GetTipItemRevisionFailed = 1311,
        GetRolledUpBOMFailed = 1312,
        GetAllBOMLinksAndRevisionsFailed = 1313,
        BOMCompareFailed = 1314,
        GetNextRevisionOptionsFailed = 1315,
        PromoteFileIterationsFailed = 1316,
        UpdateItemsFromFilesFailed = 1317,
        GetPromoteUpdateRestrictionsFailed = 1318,
        GetItemUpdateRestrictionsFailed = 1319,
        CreateItemRevisionFailed = 1320,
        EditItemRevisionFailed = 1321,
        DeleteItemIterationsFailed = 1322,
        GetLifeCycleDefsFailed = 1323,
        GetItemIterationAttachmentsFailed = 1324,
        GetItemFileLinksFailed = 1325,
        GetLifeCycleStateChangeRestrictionsFailed = 1326,
        BulkChangeLifeCycleFailed = 1327,
        GetItemRevisionsForFileFailed = 1328,
        GetUserDefinedPropertyDefinitionsFailed = 1329,
        CreateUserDefinedPropertyDefinitionsFailed = 1330,
        GetCopyItemRevisionRestrictionsFailed = 1331,
        CopyItemRevisionFailed = 1332,
        DeleteUnitOfMeasureFailed = 1333,
        CreateUnitOfMeasureFailed = 1334,
        EditUnitOfMeasureFailed = 1335,
        GetUnitOfMeasureFailed = 1336,
        GetAllUnitsOfMeasureFailed = 1337,
        GetBaseUnitsOfMeasureFailed = 1338,
        GetUnitOfMeasureFamilyFailed = 1339,
        /// <summary>
        /// Numbering scheme codes 1340 to 1348 share names with ProcessServiceErrCodes 1619 to
        /// 1625, and the two enums give each of those names a different number.
        /// </summary>
        GetNumberingSchemesFailed = 1340,
        CreateItemNumberFailed = 1341,
        ActivateNumberingSchemeFailed = 1342,
        DeactivateNumberingSchemeFailed = 1343,
        DeleteUnusedItemNumbersFailed = 1344,
        SetDefaultNumberingSchemeFailed = 1345,
        AddNumberingSchemeFailed = 1346,
        UpdateNumberingSchemeFailed = 1347,
        DeleteNumberingSchemeFailed = 1348,
        GetEditItemRevisionRestrictionsFailed = 1349,
        GetLatestItemRevisionByItemNumberFailed = 1350,
        GetChangeItemNumberRestrictionsFailed = 1351,
        GetChangeItemRevisionNumberRestrictionsFailed = 1352,
        GetDeleteUserDefinedPropertyDefinitionRestrictionsFailed = 1353,
        DeleteUserDefinedPropertyDefinitionsFailed = 1354,
        GetAllPropertyDefMappingsFailed = 1355,
        GetUpdatePropertyDefMappingRestrictionsFailed = 1356,
        UpdatePropertyDefMappingsFailed = 1357,
        /// <summary>
        /// thrown from ProdService.CreateItemRevision if the provided unitOfMeasure
        /// cannot be resolved to an id.
        /// </summary>
        BadUnitOfMeasure = 1358,
        SetItemRevisionFormatFailed = 1359,
        GetSetItemRevisionFormatRestrictionsFailed = 1360,
        GetDefaultRevisionFormatFailed = 1361,
        /// <summary>
        /// thrown when the attempting to promote file iterations that the caller owns,
        /// but the files have been updated on the server since the caller's shadow
        /// version was made.
        /// </summary>
        PromoteFileIterationsConcurrencyFailed = 1362,
        /// <summary>
        /// 1363 is unassigned; the sequence steps from 1362 to 1364.
        /// </summary>
        InvalidLock = 1364,
        GetDeleteItemRestrictionsFailed = 1365,
        GetAllBOMStructureTypesFailed = 1366,
        DuplicateName = 1367,
        DuplicateId = 1368,
        EntityInUse = 1369,
        InvalidArrayLength = 1370,
        GetItemTypeByIdFailed = 1371,
        GetAllItemTypesFailed = 1372,
        AddItemTypeFailed = 1373,
        UpdateItemTypeFailed = 1374,
        DeleteItemTypeFailed = 1375,
        AddRevisionSequenceSchemeFailed = 1376,
        AddRevisionFormatFailed = 1377,
        GetAllRevisionFormatsFailed = 1378,
        GetAllRevisionSequenceSchemesFailed = 1379,
        AddItemIterationBOMLinksFailed = 1380,
        UpdateItemIterationBOMLinksFailed = 1381,
        ReorderItemIterationBOMLinksFailed = 1382,
        DeleteItemIterationBOMLinksFailed = 1383,
        NotEditable = 1384,
        SetItemLifeCycleStateFailed = 1385,
        GetItemIterationsByIterationIdsFailed = 1386,
        /// <summary>
        /// A restriction of some kind occurred.  Check the results object.
        /// </summary>
        RestrictionsOccurred = 1387,
        /// <summary>
        /// The RestrictionsOccurred code just above is 1387 here, 1092 in DocServiceErrCodes and
        /// 1633 in ProcessServiceErrCodes, so matching by name across these enums gives different
        /// integers.
        /// </summary>
        GetRestrictionsFailed = 1388,
        IncompatibleDataType = 1389,
        EntityDeleted = 1390,
        /// <summary>
        /// thrown if relationship was deleted because it would have caused a circular reference
        /// </summary>
        CircularReference = 1391,
        /// <summary>
        /// The CircularReference code above is 1391 here and 1835 in ReportingServiceErrCodes.
        /// </summary>
        DuplicatePriority = 1392,
        DuplicateMapping = 1393,
        GetMappablePropertyDefsFailed = 1394,
        InvalidString = 1395,
        UpdateItemEffectivityFailed = 1396,
        /// <summary>
        /// NumberingSchemeIsDefault is 1397 here and 1632 in ProcessServiceErrCodes.
        /// </summary>
        NumberingSchemeIsDefault = 1397,
        GetRestorableItemRevisionsFailed = 1398,
        /// <summary>
        /// thrown if validator dissallows restoring an item because it has a released sibling
        /// or [underneath a system partition] a released file
        /// </summary>
        RestoreItemFailed = 1399,
        GetItemPropertiesFailed = 1400,
        GetAllItemPropertyDefinitionsFailed = 1401,
        /// <summary>
        /// DuplicateLabel is 1402 here and 1063 in DocServiceErrCodes.
        /// </summary>
        DuplicateLabel = 1402,
        /// <summary>
        /// 1403 is skipped, so this code follows DuplicateLabel at 1404.
        /// </summary>
        GetItemRevisionByItemIterationIDFailed = 1404,
        BadItemIterationId = 1405,
        ItemNumberInUse = 1406,
        RevisionSequenceSchemeLengthGreaterThan16 = 1407,
        /// <summary>
        /// Rollback codes 1408 to 1410 match ProcessServiceErrCodes 1641 to 1643 by name but not by
        /// value.
        /// </summary>
        GetRollbackItemLifeCycleStatesInfoFailed = 1408,
        RollbackItemLifeCycleStatesFailed = 1409,
        RollbackItemLifeCycleStatesCancelFailed = 1410,
        GetItemRefDesPropertiesFailed = 1411,
        GetAllItemRefDesPropertyDefinitionsFailed = 1412,
        DuplicateBomSchemeName = 1413,
        GetItemDuplicateCandidatesFailed = 1414,
        ReassignComponentsToDifferentItemsFailed = 1415,
        GetReleasedRevisionsFailed = 1416,
        GetBOMFailedNothingEffective = 1417,
        GetDWFWatermarksByItemAndFileIdFailed = 1418,
        CreateDWFWatermarkDefinitionFailed = 1419,
        GetAllDWFWatermarkDefinitionsFailed = 1420,
        GetDWFWatermarkByFileIterationId = 1421,
        GetEnableDWFWatermarkingFailed = 1422,
        SetEnableDWFWatermarkingFailed = 1423,
        UpdateDWFWatermarkDefinitionsFailed = 1424,
        BadFileIterationId = 1425,
        WatermarkRetrievalFailed = 1426,
        DuplicateConstraintDefForProperty = 1427,
        InvalidStringLength = 1428,
        /// <summary>
        /// IllegalUseOfNull is 1429 here, while the document and process enums use the name
        /// IllegalNullParam with the values 1080 and 1657.
        /// </summary>
        IllegalUseOfNull = 1429,
        /// <summary>
        /// 1430 is skipped before ItemTypeDoesNotExist at 1431.
        /// </summary>
        ItemTypeDoesNotExist = 1431,
        /// <summary>
        /// 1432 is skipped, so this code is 1433.
        /// </summary>
        GetItemPackAndGoInfoFailed = 1433,
        /// <summary>
        /// 1434 is skipped; these two codes are 1435 and 1436.
        /// </summary>
        GetRestrictLifeCycleStateChangeToChangeOrderFailed = 1435,
        SetRestrictLifeCycleStateChangeToChangeOrderFailed = 1436,
        /// <summary>
        /// Highest code, 1437; the trailing comma lets another member be appended without editing
        /// this line.
        /// </summary>
        BadUnitOfMeasureId = 1437, 
    }
}
