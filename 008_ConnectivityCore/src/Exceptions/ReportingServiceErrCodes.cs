/*
 * Numbers reporting service failures with explicit, contiguous values from 1800 to 1836, above the
 * process service block that ends at 1679. Because each number is written out, every code stays
 * fixed if members are reordered.
 */
namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// ReportingServiceErrCodes can be extended to contain error from
    /// any method in the ReportingService
    /// </summary>
    public enum ReportingServiceErrCodes
    {
        /// <summary>
        /// First code is 1800, and every number from here through 1836 is assigned, with no gaps.
        /// </summary>
        GetTemplateFolderError = 1800,
        SetTemplateFolderError = 1801,
        FileIsNotAReportTemplate = 1802,
        ErrorLoadingReportProvider = 1803,
        UsupportedRelation = 1804,
        BadPropertyReference = 1805,
        UnsupportedPropertyType = 1806,
        BadEntityReference = 1807,
        BadPropertySet = 1808,
        ReportWriteFailure = 1809,
        GenerateReportFailed = 1810,
        GetTemplatePropertiesFailed = 1811,
        InvalidParentChildInstanceProperty = 1812,
        MissingPageReference = 1813,
        MissingPageDetailsReference = 1814,
        MissingDetailReference = 1815,
        MissingCoverPageReference = 1816,
        InequableAmountOfColumns = 1817,
        InvalidPageSize = 1818,
        MissingGroupHeader = 1819,
        MissingGroupFooter = 1820,
        InvalidData = 1821,
        MissingPropertiesReference = 1822,
        InvalidAmountOfColumnsInPropsSection = 1823,
        PropertyLabelMustBeUnique = 1824,
        InvalidPropertyDataType = 1825,
        InvalidPropertySource = 1826,
        InvalidReportProperty = 1827,
        InvalidSystemProperty = 1828,
        InvalidGroupDetail = 1829,
        CellOutOfRangeError = 1830,
        SectionHasTooManyRows = 1831,
        InvalidInstanceProperty = 1832,
        InvalidCalculatedProperty = 1833,
        InvalidPropertyQualifier = 1834,
        /// <summary>
        /// CircularReference is 1835 here and 1391 in ProdServiceErrCodes.
        /// </summary>
        CircularReference = 1835,
        /// <summary>
        /// Highest code is 1836, followed by a trailing comma.
        /// </summary>
        PropertyLabelEmptyError = 1836,
    }
}
