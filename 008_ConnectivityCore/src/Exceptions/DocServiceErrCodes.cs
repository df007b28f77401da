namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// DocServiceErrCodes can be extended to contain error from
    /// any method in the ComponentDocService
    /// </summary>
    public enum DocServiceErrCodes
    {
        /// <summary>
        /// Folder Ids should always be nonnegative.  Most DocService methods
        /// apply to an already existing File or Folder.  These methods require an
        /// application to provide the id for the File or Folder.  Ids for File or Folder Objects
        /// exposed by the Client Toolkit can be retrieved using basic toolkit Object methods.
        /// </summary>
        BadFolderId = 1000,
        /// <summary>
        /// Numbers are explicit so each code keeps its value when members are added or reordered;
        /// gaps in the sequence must stay unused rather than be refilled.
        /// </summary>
        GetLatestVersionFailed = 1001,
        GetVersionsFailed = 1002,
        /// <summary>
        /// File Ids should always be nonnegative.  Most DocService methods
        /// apply to an already existing File or Folder.  These methods require an
        /// application to provide the id for the File or Folder.  Ids for File or Folder Objects
        /// exposed by the Client Toolkit can be retrieved using basic toolkit Object methods.
        /// </summary>
        BadFileId = 1003,
        /// <summary>
        /// applies to DocServiceProxy.Checkout()
        /// </summary>
        CheckoutFailed = 1004,
        /// <summary>
        /// Check-in and undo-checkout failures sit next to CheckoutFailed; more specific causes
        /// follow later as CheckinWrongUser, CheckinNotCheckedOut and similar.
        /// </summary>
        CheckinFailed = 1005,
        UndoCheckoutFailed = 1006,
        /// <summary>
        /// VersionIds should always be nonnegative.  Methods accept VersionIDs for 
        /// Files and Folders that are versioned or ["versionable"].  These methods require an
        /// application to provide the id for the File or Folder or FileVersion or FolderVersion.  
        /// Ids for File or Folder Objects exposed
        /// by the Client Toolkit can be retrieved using basic toolkit Object methods.
        /// </summary>
        BadVersionId = 1007,
        /// <summary>
        /// Add, move and share each have their own "exists" code so a caller can tell which
        /// operation hit the name collision.
        /// </summary>
        AddFileExists = 1008,
        AddFileFailed = 1009,
        AddFileUnused = 1010,
        AddFolderExists = 1011,
        AddFailedCreateFolder = 1012,
        GetFileFailed = 1013,
        MakeVersionFailed = 1014,
        DeleteFileWithDependencies = 1015,
        UndoCheckoutWrongUser = 1016,
        UndoCheckoutWrongFolder = 1017,
        CheckinNotCheckedOut = 1018,
        CheckinWrongUser = 1019,
        CheckinWrongFolder = 1020,
        CheckoutAlreadyCheckedOut = 1021,
        SelfDependency = 1022,
        MakeFolderFailed = 1023,
        GetFolderFailed = 1024,
        GetRootFailed = 1025,
        LibraryProjectExistsForFileId = 1026,
        LibraryProjectExistsForId = 1027,
        MoveFileFailed = 1028,
        MoveFileExists = 1029,
        ShareFileExists = 1030,
        /// <summary>
        /// The sequence jumps from 1034 to 1042 here; values in between are not defined by this
        /// enum.
        /// </summary>
        RenameFailed = 1034,
        AddFolderChildRootInvalid = 1042,
        AddFolderLibraryRelationshipInvalid = 1043,
        ConcurrentShareFailed = 1044,
        ConcurrentMoveFailed = 1045,
        FolderCharacterLengthInvalid = 1046,
        DependentExistsAttachmentFailed = 1047,
        /// <summary>
        /// fails due to parent item of the rename being [newly] attached to a dependent item 
        /// of the file itemfile being renamed
        /// </summary>
        RenameFailedDependentParentItemsLinked = 1048,
        /// <summary>
        /// fails due to parent item of the rename being attached to a dependent item
        /// of the file itemfile being renamed
        /// </summary>
        RenameFailedDependentParentItemsAttached = 1049,
        /// <summary>
        /// Deleting a file with a release history
        /// </summary>
        DeleteFileFailedRestrictions = 1050,
        /// <summary>
        /// The "Unconditional" variants sit beside the plain restriction codes for both file and
        /// folder delete, so callers can tell the two restriction kinds apart.
        /// </summary>
        DeleteFileFailedUnconditionalRestrictions = 1051,
        DeleteFileFailed = 1052,
        DeleteFolderFailedRestrictions = 1053,
        DeleteFolderFailedUnconditionalRestrictions = 1054,
        DeleteFolderFailed = 1055,
        /// <summary>
        /// Codes from 1056 on keep rising, with holes such as 1066 to 1072 left unassigned.
        /// </summary>
        PurgeBadParam = 1056,
        PurgeFailed = 1057,
        UniqueFileNameRequiredViolated = 1058,
        UpdateFolderFailed = 1059,
        UpdateFolderExists = 1060,
        BadLabelId = 1061,
        BadLabelName = 1062,
        DuplicateLabel = 1063,
        MakeLabelFailed = 1064,
        GetAllFilesFailed = 1065,
        MoveFolderFailed = 1073,
        FolderNameInvalid = 1078,
        FolderFullNameTooLong = 1079,
        IllegalNullParam = 1080,
        BadDate = 1081,
        ArraysOfDifferentSizes = 1082,
        /// <summary>
        /// thrown from FilingMetaDataManager when attempting to add/update a label with
        /// a name that is too long.  labels need to be below a certain length to
        /// not violate the index.
        /// </summary>
        LabelNameLengthInvalid = 1083,
        /// <summary>
        /// Undo checkout of a file that is not checked out has its own code, separate from
        /// CheckinNotCheckedOut at 1018.
        /// </summary>
        UndoCheckoutNotCheckedOut = 1084,
        BadSearchOperator = 1085,
        EmptyFolder = 1086,
        IllegalEmptyString = 1087,
        UnknownBOMVersion = 1088,
        InvalidBOMXml = 1089,
        CheckoutFolderInvalid = 1091,
        /// <summary>
        /// Valuta-specific error to indicate that some restriction has prevented an operation.
        /// Restrictions must be specifically communicated to the caller.
        /// </summary>
        RestrictionsOccurred = 1092,
        /// <summary>
        /// Distinct from RestrictionsOccurred: this one means gathering the restrictions failed,
        /// not that one was found.
        /// </summary>
        GetRestrictionsFailed = 1093,
        PropertyGroupPropertyDefMinCount = 1094,
        CheckoutFileLocked = 1095,
        LockFileFailed = 1096,
        LockFileFailedRestrictions = 1097,
        MoveFileLocked = 1098,
        /// <summary>
        /// Begin byte or end byte are out of range.
        /// </summary>
        DownloadFilePartInvalidByteRange = 1099,
        /// <summary>
        /// Valid fileid, but there is no entry on the 'server' for this id.
        /// </summary>
        UploadFileDoesNotExist = 1100,
        /// <summary>
        /// this error occurs when attempting to download or make a new version of an item that exceeds the server
        /// enforced value in the vault configuration file
        /// </summary>
        DownloadFileSizeExceedsServerLimit = 1101,
        /// <summary>
        /// 1105 and 1106 are skipped; the next code after SetFileStatusFailed is 1107.
        /// </summary>
        UpdatePropertyDefinitionFailed = 1102,
        CheckinFailedAssociatedFileCheckedout = 1103,
        SetFileStatusFailed = 1104,
        DimeAttachmentExpected = 1107,
        BadFileName = 1108,
        ComponentCustomPropertyDefExists = 1109,
        ParamNameInvalid = 1110,
        DuplicateFileNamingSchemeExists = 1111,
        AddFileNamingSchemeFailed = 1112,
        UpdateFileNamingSchemeFailed = 1113,
        FileExistsRemotely = 1114,
        SaveFilterConfigFailed = 1116,
        BadFileNamingScheme = 1117,
        RollbackFileNamingDescriptionsFailed = 1118,
        ReserveFileNamingDescriptionsFailed = 1119,
        FolderFileNameCollision = 1120
    }
}
