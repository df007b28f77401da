/*
 * Numbers ERP service failures from 1500 upward, with each value written out so that adding or
 * reordering members never shifts an existing code. The values run 1500 to 1515 and then 1520 to
 * 1555, which leaves 1516 through 1519 unassigned; casting one of those integers gives an enum
 * value with no name.
 */
namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// ERPServiceErrCodes contains error codes from the ERP Service
    /// </summary>
    public enum ERPServiceErrCodes
    {
        /// <summary>
        /// System_Error opens the block at 1500. Product service codes end at 1437 and process
        /// service codes begin at 1600, so this block fits between them.
        /// </summary>
        System_Error = 1500,
        MSMQSendError = 1501,
        Export_Get_Configuration_File_Error = 1502,
        GetERPPackageError = 1503,
        GetDWFPackageError = 1504,
        ExportERPPackageError = 1505,
        ExportDWFError = 1506,
        CreateDWFPackageError = 1507,
        ItemServiceError = 1508,
        CopyFileError = 1509,
        GetRevisionFromIterationIDError = 1510,
        GetChildRevisionsError = 1511,
        DeleteObsoletFilesError = 1512,
        NoValidItemSelected = 1513,
        Export_Save_Configuration_File_Error = 1514,
        CheckStateError = 1515,
        /// <summary>
        /// Numbering resumes here at 1520, after the unassigned values 1516 to 1519.
        /// </summary>
        GetImportSystemFailed = 1520,
        GetExportSystemFailed = 1521,
        ImportFileNotFound = 1522,
        ImportFileNotIntegrated = 1523,
        InvalidImportFileFormat = 1524,
        NoItemExists = 1525,
        InvalidItemExists = 1526,
        InvalidBOMStructure = 1527,
        ReadCSVFileFailed = 1528,
        ReadTDLFileFailed = 1529,
        ReadXmlFileFailed = 1530,
        ReadDwfFileFailed = 1531,
        WriteCSVFileFailed = 1532,
        WriteTDLFileFailed = 1533,
        WriteXmlFileFailed = 1534,
        WriteDwfFileFailed = 1535,
        AttachmentNotFound = 1536,
        AddERPFileToStoreFailed = 1537,
        GetERPFileFromStoreFailed = 1538,
        InvalidMappingInfo = 1539,
        CreateTempItemsAndBOMFailed = 1540,
        UpdateTempItemsAndBOMFailed = 1541,
        CommitItemsAndBOMFailed = 1542,
        GetItemPropertiesFailed = 1543,
        GetExportItemInfoFailed = 1544,
        GetERPPackageFailed = 1545,
        ExportToERPFailed = 1546,
        GetImportJobsFailed = 1547,
        GetFileFromJobFailed = 1548,
        InvalidFileType = 1549,
        DirectoryNotExist = 1550,
        BomStructureEmpty = 1551,
        ItemStructureEmpty = 1552,
        DataMapEmpty = 1553,
        SendResultsEmailFailed = 1554,
        /// <summary>
        /// Highest code is 1555; values up to 1599 still stay below the process service range.
        /// </summary>
        SendResultsEmailAttachmentsError = 1555
    }
}
