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
        FolderFileNameCollision = 1120,
        ADD_FILE = 1121,
        ADD_FOLDER_DUPLICATE = 1122,
        ADD_NO_PARENT = 1123,
        ARGUMENTS_NOT_SAME_SIZE = 1124,
        BOMProcessing = 1125,
        BOMUnknownVersion = 1126,
        CANNOT_CREATE_LABEL_FROM_AN_EMPTY_FOLDER = 1127,
        CHECKIN_FAILED = 1128,
        CHECKOUT_FAILED = 1129,
        CHILD_DELETED = 1130,
        DOCFILE_NAME_CONFLICTS_WITH_FILE = 1131,
        DOCFLDR_DATA_NOT_AVAILABLE = 1132,
        DOCFLDR_DELETE_FAILED = 1133,
        DOCFLDR_DELETE_FAILED_CHECKOUT = 1134,
        DOCFLDR_DELETE_FAILED_LOCKED = 1135,
        DOCFLDR_DELETE_FAILED_NOT_EMPTY = 1136,
        DOCFLDR_DELETE_FAILED_REFERENCES = 1137,
        DOCFLDR_DELETE_ORDER_FAILED = 1138,
        DOCFLDR_DOES_NOT_EXIST = 1139,
        DOCFLDR_DOES_NOT_EXIST_BY_PATH = 1140,
        DOCFLDR_FILE_ADD_FAILED = 1141,
        DOCFLDR_FILE_ADD_FAILED_CHECKEDOUT_IN_OTHER = 1142,
        DOCFLDR_FILE_ADD_FAILED_INVALID_DATES = 1143,
        DOCFLDR_FOLDER_ADD_FAILED = 1144,
        DOCFLDR_NAME_CONFLICTS_WITH_FILE = 1145,
        DOCFLDR_UPDATE_FAILED = 1146,
        DOCSERVICE_ROOT_FOLDER_NAME_CONFLICT = 1147,
        DuplicatePropName = 1148,
        ERR_ADD_FILE_NAMING_SCHEME = 1149,
        ERR_CIRCULAR_FILE_STATUS_UPDATES = 1150,
        ERR_COULD_NOT_CHECKIN = 1151,
        ERR_COULD_NOT_CHECKOUT = 1152,
        ERR_COULD_NOT_LOCK_FILE = 1153,
        ERR_COULD_NOT_UNDO_CHECKOUT = 1154,
        ERR_DEPENDENCIES_REQUIRE_CHECKOUT = 1155,
        ERR_DESTINATION_FOLDER_NOT_DEFINED = 1156,
        ERR_DIFFERENT_USER = 1157,
        ERR_FILE_ALREADY_CHECKEDOUT = 1158,
        ERR_FILE_ALREADY_EXIST = 1159,
        ERR_FILE_ALREADY_IN_DESTINATION_FOLDER = 1160,
        ERR_FILE_ITERATION_LOCKED = 1161,
        ERR_FILE_ITERATION_NOT_DEFINED = 1162,
        ERR_FILE_LOCKED = 1163,
        ERR_FILE_MASTER_LOCKED = 1164,
        ERR_FILE_MASTER_NOT_DEFINED = 1165,
        ERR_FILE_NAMING_SCHEME_NOT_FOUND = 1166,
        ERR_FILE_NOT_CHECKEDOUT = 1167,
        ERR_FILE_NOT_DEFINED = 1168,
        ERR_INVALID_DATE = 1169,
        ERR_INVALID_FILE_NAMING_SCHEME = 1170,
        ERR_INVALID_FILE_NAMING_SCHEME_ID = 1171,
        ERR_INVALID_FILE_NAMING_SCHEME_NUMBER_RANGE = 1172,
        ERR_LOCK_FILE_NOT_FOUND = 1173,
        ERR_UNDO_CHECKOUT_NOT_CHECKEDOUT = 1174,
        E_ServiceHasInvalidArgs = 1175,
        FILE_ASSOCIATION_RECURSIVE_DEPENDENCY = 1176,
        FILE_NAMING_SCHEME_NOT_FOUND = 1177,
        FILE_NOT_FOUND = 1178,
        FILE_SIZE_EXCEEDS_SERVICE_LIMIT = DownloadFileSizeExceedsServerLimit,
        FOLDER_NOT_ADDED = 1180,
        FOLDER_NOT_FOUND = 1181,
        FOLDER_NOT_UPDATED = 1182,
        FULLNAME_OF_FOLDER_WOULD_BE_TOOBIG = 1183,
        FailedInternalPropCreateFailure = 1184,
        GET_FOLDERS_BY_FILE_MASTER_ID = 1185,
        GET_FOLDERS_BY_PARENT_ID = 1186,
        ILLEGAL_CHARS_IN_FILENAME = 1187,
        ILLEGAL_LABEL_ID = 1188,
        INCONSISTENT_FOLDER_MERGE_INFO = 1189,
        INVALID_ARGUMENT = 1190,
        INVALID_ARGUMENTS = 1191,
        INVALID_BYTE_RANGE = 1192,
        INVALID_FILENAME = 1193,
        INVALID_FOLDER_LENGTH = 1194,
        INVALID_FOLDER_NAME = 1195,
        INVALID_PARAMETER_VALUE = 1196,
        INVALID_PART_STREAM = 1197,
        INVALID_PURGE_OPTIONS = 1198,
        INVALID_STREAM = 1199,
        IllegalArguments = 1200,
        IllegalName = 1201,
        IndexingFilterUpdateFailed = 1202,
        LABEL_NAME_INVALID = 1203,
        LABEL_NAME_NOT_UNIQUE = 1204,
        LABEL_NAME_TOO_LONG = 1205,
        LABEL_NOT_FOUND = 1206,
        ListsNotSameSize = 1207,
        MOVE_AMBIGUOUS_FILENAME = 1208,
        MOVE_AMBIGUOUS_FOLDERNAME = 1209,
        MOVE_FAILED = 1210,
        MOVE_INVENTOR_NOT_SUPPORTED = 1211,
        MOVE_NO_LATEST_FILE = 1212,
        OBJECT_NOT_FOUND = 1213,
        PARENT_CHILD_ATTACHMENT_SRC_COUNT_MISMATCH = 1214,
        PURGE_FAILED = 1215,
        REMOTE_SITE_ERROR = 1216,
        RESOURCE_PART_NOT_FOUND = 1217,
        RESTRICTED_ROLLBACK = 1218,
        SET_LOCK_FAILED = 1219,
        SET_STATUS_FAILED = 1220,
        SHARE_AMBIGUOUS_FILENAME = 1221,
        SHARE_AMBIGUOUS_FOLDERNAME = 1222,
        SHARE_FILENAME_DUPLICATED = 1223,
        SHARE_IS_LOCKED = 1224,
        SHARE_NO_LATEST_FILE = 1225,
        UNDOCHECKOUT_FAILED = 1226,
        UPLOADED_TEMP_FILE_NOT_FOUND = 1227,
        UnrecognizedSearchOperator = 1228,
    }
}
