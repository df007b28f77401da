/*
 * Reads and writes document files through stored procedures. Almost every method follows the same
 * pattern: it creates a Director with a procedure name and its arguments, registers Builders whose
 * Array collects the returned rows, calls Execute, and then returns null, the first item or the
 * list, or throws a DocumentException. Most calls add the current site name from
 * Sites.GetSiteName() as the last argument. Batch lookups encode id arrays as XML with a position
 * attribute, so returned rows can be grouped back into input order. CheckinFile chains several of
 * these methods: it reads the latest iteration and its BOM, decides whether a new iteration is
 * needed, runs the checkin procedure, then rewrites associations, recalculates status and may
 * check the file out again. The on-site methods at the end bypass Director and fill
 * SqlParameterCache parameter sets by position.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.IO;
using System.Security.Principal;
using System.Threading;
using System.Xml;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.DataAccess.Builders;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Permissions;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Document.DataAccess.Builders;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;
using File = Connectivity.Document.Objects.File;

namespace Connectivity.Document.DataAccess
{
  /// <summary>
  /// Every member is static, so no state is shared between calls except the procedure-name
  /// constants. Calls are linked only through the database, for example CheckinFile reading the
  /// latest iteration before it writes a new one.
  /// </summary>
  public class Files
  {
    #region constants

    /// <summary>
    /// Procedure names are passed to Director, or for the on-site group below to SqlParameterCache
    /// and SqlAccess with CommandType.StoredProcedure. Each value has to equal the procedure's name
    /// in the database, so changing a value changes which procedure runs.
    /// </summary>
    private const string GET_ALL_FILES_SP="GetAllFileVersions";
    private const string GET_FILE_BYID_SP="GetFileById";
    private const string GET_FILES_BYIDS_SP="GetFilesByIds";
    private const string GET_FILE_BY_VERSION_SP="GetFileByVersion";
    private const string GET_FILES_BY_MASTERID_SP="GetFilesByMasterId";
    private const string GET_LATESTFILE_BY_MASTERID_SP="GetLatestFileByMasterId";
    private const string GET_LATESTFILES_BY_MASTERIDS_SP="GetLatestFilesByMasterIds";
    private const string GET_LATESTFILES_BY_FOLDERID_SP="GetLatestFilesByFolderId";
    private const string GET_LATESTFILES_BY_FOLDERIDS_SP="GetLatestFilesByFolderIds";
    private const string GET_LATESTFILE_BY_FOLDERID_AND_NAME_SP="GetLatestFileByFolderIdAndFileName";
    private const string FIND_FILE_BY_PATHANDCHECKSUM="FindFileByPathAndChecksum";
    private const string FIND_FILE_BY_FOLDERNAMEANDCHECKSUM="FindFileByFolderNameAndChecksum";
    private const string FIND_FILES_BY_FOLDERNAMESANDCHECKSUMS="FindFilesByFoldersNamesAndChecksums";
    private const string FIND_FILEPATHS_BY_NAMEANDCHECKSUM="FindFilePathsByNameAndChecksum";
    private const string GET_FILEPATHS_BY_LABELID_SP="GetFilePathsByLabelId";
    private const string GET_BOM_BYID_SP="GetBomById";
    private const string GET_FILE_DELETE_RESTRICTIONS_SP="GetFileDeleteRestrictions";
    private const string GET_LATEST_FILEPATHS_BY_NAME="GetLatestFilePathsByName";
    private const string GET_LATEST_DUPLICATE_FILEPATHS="GetLatestDuplicateFilePaths";
    private const string GET_ASSOCIATED_FILEPATHS_BYID_SP="GetAssociatedFilePathsById";
    private const string GET_LATEST_ASSOCIATED_FILEPATHS_BYMASTERID_SP="GetLatestAssociatedFilePathsByMasterId";
    private const string GET_FILE_LOCK_RESTRICTIONS_SP="GetFileLockRestrictions";
    private const string GET_TOTAL_NUMBER_OF_FILES_SP="GetTotalNumberOfFiles";
    private const string GET_AVG_NUMBER_OF_FILES_PERMASTER_SP="GetAvgNumberOfFilesPerMaster";
    private const string GET_MAX_NUMBER_OF_FILES_PERMASTER_SP="GetMaxNumberOfFilesPerMaster";
    private const string GET_TOTAL_SIZE_OF_ALL_FILES_SP="GetTotalSizeOfAllFiles";
    private const string GET_LATEST_CHILD_FILES_BY_MASTERID="GetLatestChildFilesByMasterID";

    /// <summary>
    /// These two and MarkFileOnSite run through SqlParameterCache, so their parameters are filled
    /// by position from the cached parameter set rather than through Director.
    /// </summary>
    private const string GET_FILESNOTONSITE="GetFilesNotOnSite";
    private const string SUMMARIZE_FILESNOTONSITE="SummarizeFilesNotOnSite";

    //constants
    private const string CHECKIN_FILE_SP="CheckinFile";
    private const string CHECKOUT_FILE_SP="CheckoutFile";
    private const string UNDO_CHECKOUT_FILE_SP="UndoCheckoutFile";
    private const string PURGE_FILES_BY_MASTER_IDS_SP="PurgeFilesByMasterIds";
    private const string PURGE_FILES_BY_ITERATION_IDS_SP="PurgeFilesByIterationIds";
    private const string VALIDATE_BOM_BY_FILEID_SP="ValidateBOMByFileId";
    private const string LOCK_FILE_BYMASTERID_SP="SetFileLock";

    private const string GET_FILE_PURGE_RESTRICTIONS_SP="GetFilePurgeRestrictions";
    private const string GET_FILE_PURGE_RESTRICTIONS_BY_MASTER_IDS_SP="GetFilePurgeRestrictionsByMasterIds";
    private const string GET_FILE_PURGE_RESTRICTIONS_BY_ITERATION_IDS_SP="GetFilePurgeRestrictionsByIterationIds";

    //file status related constants
    private const string SET_DESIGN_TRACK_STATUS_OPTION_SP="SetDesignTrackStatusOption";
    private const string SET_FILE_STATUS_BY_MASTERID_SP="SetFileStatusByMasterId";
    private const string GET_FILE_STATUS_UPDATE_ORDER_SP="GetFileStatusUpdateOrder";
    private const string GET_SET_FILE_STATUS_RESTRICTIONS_BY_MASTER_IDS_SP="GetSetFileStatusRestrictionsByMasterIds";
    private const string CALCULATE_FILE_STATUS_FOR_ALL_FILES="CalculateFileStatusForAllFiles";
    private const string CALCULATE_FILE_STATUS_BY_MASTER_ID="CalculateFileStatusByMasterId";

    private const string PARSE_BOM_TO_TABLES_SP="ParseBomToTables";

    // Unit of Measure Operations
    private const string DELETE_UNIT_OF_MEASURE_SP="DeleteUnitOfMeasure";
    private const string CREATE_UNIT_OF_MEASURE_SP="CreateUnitOfMeasure";
    private const string EDIT_UNIT_OF_MEASURE_SP="EditUnitOfMeasure";
    private const string GET_UNIT_OF_MEASURE_SP="GetUnitOfMeasure";

    //BOM structures
    private const string ADD_BOM_STRUCTURE_SP="AddBomStructure";

    // File Naming Scheme
    private const string ADD_FILE_NAMING_SCHEME_SP="AddFileNamingScheme";
    private const string UPDATE_FILE_NAMING_SCHEME_SP="UpdateFileNamingScheme";
    private const string DELETE_FILE_NAMING_SCHEME_SP="DeleteFileNamingScheme";
    private const string GET_FILE_NAMING_SCHEMES_SP="GetFileNamingSchemes";
    private const string GET_FILE_NAMING_SCHEME_SP="GetFileNamingScheme";
    private const string RESERVE_FILE_NAMING_DESCRIPTIONS_SP="ReserveFileNamingDescriptions";
    private const string ROLLBACK_FILE_NAMING_DESCRIPTIONS="RollbackFileNamingDescriptions";
    private const string SET_DEFAULT_FILE_NAMING_SCHEME="SetDefaultFileNamingScheme";

    //IP based file locating resources
    private const string MARK_FILEONSITE="MarkFileOnSite";
    
    #endregion

    /// <summary>
    /// Callers use the static methods; an instance has no fields to work with.
    /// </summary>
    public Files() { }

    /// <summary>
    /// Looks up one iteration by its iteration id for the current site. A miss returns null,
    /// whereas GetFileByVersion and GetLatestFileByMasterId throw ERR_FILE_NOT_DEFINED.
    /// </summary>
    public static File GetFileById(long iterationId)
    {
      // The argument array goes to the procedure in order, with the site name last, the same
      // layout most methods here use.
      Director director = new Director(
        Files.GET_FILE_BYID_SP, new object[] { iterationId, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      // The builder is registered before Execute so that its Array holds the file rows afterwards;
      // if several rows come back only the first is returned.
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count == 0)
        return null;
      else
        return (File)builder.Array[0];
    }
    
    /// <summary>
    /// Fetches several iterations in one call, with the ids sent as XML built by
    /// DataUtils.ArrayToXml. The row count must equal fileIds.Length, so one unknown id makes the
    /// whole call throw instead of returning a partial list. Rows are returned in the procedure's
    /// order and are not re-sorted to match fileIds.
    /// </summary>
    public static ArrayList GetFilesByIds(long [] fileIds)
    {
      string sXml = Connectivity.Core.Util.DataUtils.ArrayToXml<long>(fileIds);
      Director director = new Director(
        Files.GET_FILES_BYIDS_SP, new object[] { sXml, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      // validate files returned
      if (builder.Array.Count!=fileIds.Length)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_NOT_DEFINED);

      return builder.Array;
    }

    /// <summary>
    /// Resolves a master id plus an iteration number (for example master 12, iteration 3) to one
    /// iteration. An empty result throws rather than returning null.
    /// </summary>
    public static File GetFileByVersion(long masterId, int iterationNum)
    {
      Director director = new Director(
        Files.GET_FILE_BY_VERSION_SP, new object[] { masterId, iterationNum, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count==0)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_NOT_DEFINED);
      else
        return (File)builder.Array[0];
    }

    /// <summary>
    /// Returns every iteration of one master as a possibly empty list. No existence check is made,
    /// so an unknown master simply yields no rows.
    /// </summary>
    public static ArrayList GetFilesByMasterId(long masterId)
    {
      Director director = new Director(
        Files.GET_FILES_BY_MASTERID_SP, new object[] { masterId, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Reads the newest iteration of a master. Checkin, checkout and undo checkout all start from
    /// this record, and an unknown master throws ERR_FILE_NOT_DEFINED here before they do anything
    /// else.
    /// </summary>
    public static File GetLatestFileByMasterId(long masterId)
    {
      Director director = new Director(
        Files.GET_LATESTFILE_BY_MASTERID_SP, new object[] { masterId, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count==0)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_NOT_DEFINED);
      else
        return (File)builder.Array[0];
    }

    /// <summary>
    /// Builds MASTERS with one MASTER element per id and stores its input position as Rank. For
    /// example, {42, 7} gives MasterID 42 Rank 0 and MasterID 7 Rank 1. A result count different
    /// from masterIds.Length throws, so every master must have a latest iteration.
    /// </summary>
    public static ArrayList GetLatestFilesByMasterIds(long[] masterIds)
    {
      string xmlMasterIds = null;

      XmlDocument xmlDoc = new XmlDocument();
      XmlElement xelMaster, xelMasters = xmlDoc.CreateElement("MASTERS");
      for (int i = 0; i <= (masterIds.Length - 1); i++)
      {
        xelMaster = xmlDoc.CreateElement("MASTER");
        xelMaster.SetAttribute("MasterID", masterIds[i].ToString());
        xelMaster.SetAttribute("Rank", i.ToString());
        xelMasters.AppendChild(xelMaster);
      }
      xmlMasterIds = xelMasters.OuterXml;

      Director director = new Director(
        Files.GET_LATESTFILES_BY_MASTERIDS_SP, new object[] { xmlMasterIds, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      // validate all files are returned
      if (builder.Array.Count!=masterIds.Length)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_NOT_DEFINED);

      return builder.Array;
    }

    /// <summary>
    /// Lists the latest iteration of each file in one folder. includeHidden is passed straight
    /// through, and an empty folder yields an empty list.
    /// </summary>
    public static ArrayList GetLatestFilesByFolderId(long folderId, bool includeHidden)
    {
      Director director = new Director(
        Files.GET_LATESTFILES_BY_FOLDERID_SP, new object[] { folderId, includeHidden, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Returns one entry per input folder, in input order: the ArrayList of that folder's latest
    /// files, or null when it has none. If no folder has any file, the whole result is null.
    /// Example: folders {10, 20, 30} with files only in 20 give [null, files of 20, null].
    /// </summary>
    public static ArrayList GetLatestFilesByFolderIds(long[] folderIds, bool includeHidden)
    {
      string xmlFolderIds = null;
      // recordIds holds 0..n-1, matching the RecordID attributes written below, so rows can be
      // grouped back by input position.
      long[] recordIds=new long[folderIds.Length];
      
      // create xml
      XmlDocument xmlDoc = new XmlDocument();
      XmlElement xelFolder, xelFolders = xmlDoc.CreateElement("Folders");
      for (int i = 0; i <= (folderIds.Length - 1); i++)
      {
        recordIds[i]=i;
        xelFolder = xmlDoc.CreateElement("Folder");
        xelFolder.SetAttribute("RecordID", i.ToString());
        xelFolder.SetAttribute("FolderID", folderIds[i].ToString());
        xelFolders.AppendChild(xelFolder);
      }
      xmlFolderIds = xelFolders.OuterXml;

      Director director = new Director(
        Files.GET_LATESTFILES_BY_FOLDERIDS_SP,
        new object[] { xmlFolderIds, includeHidden, Sites.GetSiteName() }
        );

      // GroupingEntityBuilder receives a FileBuilder and the record ids; afterwards
      // GroupBuilder(i) is read to get the rows for folder position i.
      GroupingEntityBuilder groupingBuilder = new GroupingEntityBuilder(new FileBuilder(), recordIds);
      director.AddResultSetBuilder(groupingBuilder);
      director.Execute();

      // With no rows at all the method returns null, not a list of nulls, so callers must handle
      // both a null result and null entries.
      if (groupingBuilder.Array.Count==0) return null;

      // match recordIDs for folders to <File>[] returned
      ArrayList filesByFolderId=new ArrayList();
      // The loop walks positions rather than folder ids, so each input position gets exactly one
      // entry, repeated folder ids included.
      for (int i = 0; i <= (folderIds.Length - 1); i++)
      {
        Builder fileBuilder = groupingBuilder.GroupBuilder(i);
        if (fileBuilder.Array.Count>0)
          filesByFolderId.Add(fileBuilder.Array);
        else
          filesByFolderId.Add(null);
      }
      
      return filesByFolderId;
    }

    /// <summary>
    /// Finds the latest iteration with the given name in a folder; a miss returns null.
    /// </summary>
    public static File FindLatestFileByFolderIdAndName(long folderId, string fileName)
    {
      Director director = new Director(
        Files.GET_LATESTFILE_BY_FOLDERID_AND_NAME_SP,
        new object[] { folderId, fileName, Sites.GetSiteName() }
      );
      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count==0)
        return null;
      else
        return (File)builder.Array[0];
    }

    
    /// <summary>
    /// Matches a full path plus a checksum. Returns null when nothing matches, and only the first
    /// row if several do.
    /// </summary>
    public static File FindFileByPathAndChecksum(string filePath, int checksum)
    {
      Director director = new Director(Files.FIND_FILE_BY_PATHANDCHECKSUM,
        new object[] { filePath, checksum, Sites.GetSiteName() });

      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count==0)
        return null;
      else
        return (File)builder.Array[0];
    }

    /// <summary>
    /// Same lookup as FindFileByPathAndChecksum, except the folder is given by id and the name
    /// separately.
    /// </summary>
    public static File FindFileByFolderNameAndChecksum(long folderId,
      string filename, int checksum)
    {
      Director director = new Director(Files.FIND_FILE_BY_FOLDERNAMEANDCHECKSUM,
        new object[] { folderId, filename, checksum, Sites.GetSiteName() });

      Builder builder = new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count == 0)
        return null;
      else
        return (File)builder.Array[0];
    }

    // find multiple files by folder-name-checksum triple at one time
    public static File[] FindFilesByFoldersNamesAndChecksums(
      long[] folderIds, string[] filenames, int[] checksums)
    {
      // create xml
      XmlDocument xmlDoc = new XmlDocument();
      // Builds Filters with one Filter per position, carrying FilterID (the position), FolderID
      // and Checksum as attributes. The file name goes in a CDATA child so characters such as & or
      // < are kept literally. filenames and checksums are read at the folderIds positions, so each
      // must be at least as long as folderIds; extra entries are ignored.
      XmlElement xelFilter, xelFilters = xmlDoc.CreateElement("Filters");
      XmlElement xelElement;
      XmlCDataSection xdcElement;
      long[] recordIds=new long[folderIds.Length];
      for (int i = 0; i <= (folderIds.Length - 1); i++)
      {
        recordIds[i]=i;
        xelFilter = xmlDoc.CreateElement("Filter");
        xelFilter.SetAttribute("FilterID", i.ToString());
        xelFilter.SetAttribute("FolderID", folderIds[i].ToString());
        xelFilter.SetAttribute("Checksum", checksums[i].ToString());
        xelFilters.AppendChild(xelFilter);

        // CDATA section for fileName element
        xelElement = xmlDoc.CreateElement("Filename");
        xelFilter.AppendChild(xelElement);
        // Calling ToString on a string returns that same string; a null name throws
        // NullReferenceException here.
        xdcElement = xmlDoc.CreateCDataSection(filenames[i].ToString());
        xelElement.AppendChild(xdcElement);
      }

      Director director=new Director(FIND_FILES_BY_FOLDERNAMESANDCHECKSUMS,
        new object[] { xelFilters.OuterXml, Sites.GetSiteName() });

      // Rows are grouped by FilterID position as in GetLatestFilesByFolderIds, one group per
      // filter.
      GroupingEntityBuilder groupingBuilder=new GroupingEntityBuilder(new FileBuilder(), recordIds);
      director.AddResultSetBuilder(groupingBuilder);
      director.Execute();

      // If no filter matches anything, null is returned rather than an array of nulls.
      if (groupingBuilder.Array.Count==0) return null;

      // match recordIDs for filters to <File>[] returned
      File[] filesbyFoldersNamesChecksums=new File[folderIds.Length];
      // Each position keeps only its first matching file, so the array has exactly
      // folderIds.Length slots, null where a filter matched nothing.
      for (int i = 0; i <= (folderIds.Length - 1); i++)
      {
        Builder fileBuilder = groupingBuilder.GroupBuilder(i);
        if (fileBuilder.Array.Count>0)
          filesbyFoldersNamesChecksums[i]=(File)fileBuilder.Array.ToArray()[0];
        else
          filesbyFoldersNamesChecksums[i]=null;
      }
      
      return filesbyFoldersNamesChecksums;
    }
    
    /// <summary>
    /// Returns matching files and their paths from one call, with both builders registered
    /// together. The lists are returned as built, without the empty-to-null conversion that
    /// GetLatestFilePathsByName applies.
    /// </summary>
    public static void FindFilePathsByNameAndChecksum(string fileName, int checksum,
      out ArrayList files, out ArrayList paths)
    {
      Director director = new Director(Files.FIND_FILEPATHS_BY_NAMEANDCHECKSUM,
        new object[] { fileName, checksum, Sites.GetSiteName() });

      // add file and path builders
      Builder fileBuilder=new FileBuilder();
      Builder pathBuilder=new PathBuilder();
      director.AddResultSetBuilder(fileBuilder, pathBuilder);
      director.Execute();
      
      files=fileBuilder.Array;
      paths=pathBuilder.Array;
    }

    public static void GetLatestFilePathsByName(string fileName,
      out ArrayList files, out ArrayList paths)
    {
      // Empty lists are turned into null after Execute, so callers test for null rather than for
      // Count zero.
      files = null;
      paths = null;

      Director director = new Director(Files.GET_LATEST_FILEPATHS_BY_NAME,
        new object[] { fileName, Sites.GetSiteName() });

      Builder fileBuilder = new FileBuilder();
      Builder pathBuilder = new PathBuilder();
      director.AddResultSetBuilder(fileBuilder, pathBuilder);
      director.Execute();

      files = (fileBuilder.Array.Count > 0) ? fileBuilder.Array : null;
      paths = (pathBuilder.Array.Count > 0) ? pathBuilder.Array : null;
    }

    /// <summary>
    /// Returns the files and folders tied to a label. The out parameters are ordered folders then
    /// files, while the builders are registered file then folder; folders comes from folderBuilder
    /// and files from fileBuilder.
    /// </summary>
    public static void GetFileFoldersByLabelId(long labelId,
      out ArrayList folders, out ArrayList files)
    {
      Director director = new Director(Files.GET_FILEPATHS_BY_LABELID_SP,
        new object[] { labelId, Sites.GetSiteName() });

      // add file and folder builders
      Builder fileBuilder=new FileBuilder();
      Builder folderBuilder=new FolderBuilder();
      director.AddResultSetBuilder(fileBuilder, folderBuilder);
      director.Execute();

      files=fileBuilder.Array;
      folders=folderBuilder.Array;
    }

    /// <summary>
    /// Lists the latest files that have duplicates, with their paths, for the current site; empty
    /// results come back as null.
    /// </summary>
    public static void GetLatestDuplicateFilePaths(
      out ArrayList files, out ArrayList paths)
    {
      files=null;
      paths=null;

      Director director=new Director(GET_LATEST_DUPLICATE_FILEPATHS,
        new object[] { Sites.GetSiteName() });

      Builder fileBuilder = new FileBuilder();
      Builder pathBuilder = new PathBuilder();
      director.AddResultSetBuilder(fileBuilder, pathBuilder);
      director.Execute();

      files = (fileBuilder.Array.Count > 0) ? fileBuilder.Array : null;
      paths = (pathBuilder.Array.Count > 0) ? pathBuilder.Array : null;
    }

    /// <summary>
    /// Reads a BOM with ten builders registered one per call in a fixed order, starting with a
    /// string builder for the stored XML and followed by the component, instance, property,
    /// attribute, scheme, occurrence and designator tables. That order must match what the
    /// procedure returns. No site name is passed.
    /// </summary>
    public static BOM GetBomById(long fileIterationId)
    {
      BOM  bom = null;
      Director director = new Director(Files.GET_BOM_BYID_SP, new object[] { fileIterationId });
      Builder bomBuilder = new StrBuilder();
      Builder compBuilder = new BOMComponentBuilder();
      Builder instBuilder = new BOMInstanceBuilder();
      Builder propBuilder = new BOMPropertyBuilder();
      Builder compAttrBuilder = new BOMComponentAttributeBuilder();
      Builder schemeBuilder = new BOMSchemeBuilder();
      Builder schemeOccurBuilder = new BOMSchemeOccurrenceBuilder();
      Builder REFDesBuilder = new BOMReferenceDesignatorBuilder();
      Builder REFDesAttrBuilder = new BOMReferenceDesignatorAttributeBuilder();
      Builder compREFDesBuilder = new BOMComponentReferenceDesignatorBuilder();
      director.AddResultSetBuilder(bomBuilder);
      director.AddResultSetBuilder(compBuilder);
      director.AddResultSetBuilder(instBuilder);
      director.AddResultSetBuilder(propBuilder);
      director.AddResultSetBuilder(compAttrBuilder);
      director.AddResultSetBuilder(schemeBuilder);
      director.AddResultSetBuilder(schemeOccurBuilder);
      director.AddResultSetBuilder(REFDesBuilder);
      director.AddResultSetBuilder(REFDesAttrBuilder);
      director.AddResultSetBuilder(compREFDesBuilder);
      director.Execute();

      // The first string, when present and non-null, is the serialized BOM; the table rows are
      // used only when it is absent.
      string bomXmlString = bomBuilder.Array.Count > 0 && bomBuilder.Array[0] != null ? bomBuilder.Array[0].ToString() : null;
      // The table form is chosen only when there is no XML and at least one component row.
      // Otherwise the XML string, which may be null, goes to BomXml.CreateBomFromXmlString, and
      // that method's handling of null decides the result for a file with no BOM.
      if (bomXmlString == null && compBuilder.Array.Count > 0)
      {
        // ArrayList.ToArray(Type) throws InvalidCastException if any row is not of the named type,
        // so each builder must produce exactly that class.
        BOMComponent[] components = (BOMComponent[])compBuilder.Array.ToArray(typeof(BOMComponent));
        BOMInstance[] instances = (BOMInstance[])instBuilder.Array.ToArray(typeof(BOMInstance));
        BOMProperty[] properties = (BOMProperty[])propBuilder.Array.ToArray(typeof(BOMProperty));
        BOMComponentAttribute[] componentAttributes = (BOMComponentAttribute[])compAttrBuilder.Array.ToArray(typeof(BOMComponentAttribute));
        BOMScheme[] schemes = (BOMScheme[])schemeBuilder.Array.ToArray(typeof(BOMScheme));
        BOMSchemeOccurrence[] occurrences = (BOMSchemeOccurrence[])schemeOccurBuilder.Array.ToArray(typeof(BOMSchemeOccurrence));
        BOMReferenceDesignator[] designators = (BOMReferenceDesignator[])REFDesBuilder.Array.ToArray(typeof(BOMReferenceDesignator));
        BOMReferenceDesignatorAttribute[] designatorAttributes = (BOMReferenceDesignatorAttribute[])REFDesAttrBuilder.Array.ToArray(typeof(BOMReferenceDesignatorAttribute));
        BOMComponentReferenceDesignator[] componentDesignators = (BOMComponentReferenceDesignator[])compREFDesBuilder.Array.ToArray(typeof(BOMComponentReferenceDesignator));
        bom = new BOM(components, instances, properties, componentAttributes, schemes, occurrences, designators, designatorAttributes, componentDesignators);
      }
      else
        bom = BomXml.CreateBomFromXmlString(bomXmlString);

      return bom;
    }

    /// <summary>
    /// Wraps a single master and folder pair in the ENTITIES XML and returns the flat list of
    /// restrictions, without the per-file grouping of the overload below.
    /// </summary>
    public static ArrayList GetFileDeleteRestrictions(long fileId, long folderId)
    {
      string paramsXml=GetXMLfromFileMasterAndFolderIDs(new long[]{fileId}, new long[]{folderId});
      // run director
      Director director=new Director(Files.GET_FILE_DELETE_RESTRICTIONS_SP, new object[] { paramsXml });

      DeleteRestrictionBuilder builder=new DeleteRestrictionBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Returns a list parallel to fileIds: entry i is an ArrayList, possibly empty, of the
    /// restrictions whose ChildObjectId matches fileIds[i]. folderIds must be at least as long as
    /// fileIds, because the XML helper indexes it at the same positions.
    /// </summary>
    public static ArrayList GetFileDeleteRestrictions(long[] fileIds, long[] folderIds)
    {
      // array list to keep results
      ArrayList mainList=new ArrayList(fileIds);
      // mainList holds the ids boxed in input order so that IndexOf can map a restriction back to
      // its position; fileRestrictionList gets one list per id before Execute.
      ArrayList fileRestrictionList=new ArrayList(fileIds.Length);

      string paramsXml=GetXMLfromFileMasterAndFolderIDs(fileIds, folderIds);

      // set up array of restriction lists
      // #0 - FileIds[0], ... #N - FileIds[N]
      foreach(long id in fileIds)
      {
        // A list is created even for ids with no restriction, so every position has a non-null
        // entry.
        ArrayList fileRestrictions=new ArrayList();
        fileRestrictionList.Add(fileRestrictions);
      }

      Director director=new Director(Files.GET_FILE_DELETE_RESTRICTIONS_SP, new object[] { paramsXml });

      DeleteRestrictionBuilder builder=new DeleteRestrictionBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      // distribute restrictions into restriction lists by FileId
      for (int i=0; i<builder.Array.Count; i++)
      {
        DeleteRestriction restriction=(DeleteRestriction)builder.Array[i];
        // ChildObjectId must equal one of fileIds as an object. IndexOf returns the first matching
        // position, so fileIds {5, 9} with ChildObjectId 9 gives index 1. An id not in the list
        // gives -1 and the indexer throws, and repeated ids put all their restrictions under the
        // first occurrence.
        ArrayList list=(ArrayList)fileRestrictionList[mainList.IndexOf(restriction.ChildObjectId)];
        list.Add(restriction);
      }

      return fileRestrictionList;
    }

    /// <summary>
    /// Checks in the checked-out latest iteration of a master. The ref outputs report what
    /// happened: newVersionCreated, latestCheckedInIterationId, undoCheckout when nothing changed
    /// and the checkout was undone, previousFile as the record before checkin, and checkedOutFile
    /// when keepCheckedOut leaves the file checked out. A new iteration is written only if the
    /// name, checksum, associations, first BOM, classification or hidden flag changed.
    /// </summary>
    public static File CheckinFile(long fileMasterId, long checkinUserId, DateTime modDate,
      string comment, int checksum, long fileSize, bool keepCheckedOut, bool newStream,
      long[] dependFileIterIds, string[] dependSources,
      long[] attachFileIterIds, string[] attachSources,
      BOM bom, bool copyBom,
      string newFileName, FileClassification fileClassification, bool hidden,
      ref bool newVersionCreated, ref long latestCheckedInIterationId, ref bool undoCheckout, ref File previousFile, ref File checkedOutFile)
    {
      SqlDataReader reader=null;
      File file=null;
      SqlDateTime checkinDate;
      try
      {
        // modDate is converted to UTC and then to SqlDateTime, whose constructor throws for values
        // outside the SQL Server datetime range. That failure is reported as ERR_INVALID_DATE
        // before any database work.
        checkinDate = new SqlDateTime(modDate.ToUniversalTime());
      }
      catch(Exception)
      {
        throw new DocumentException(DocServiceErrCodes.ERR_INVALID_DATE);
      }

      // Cut off comment to less than 4000, error log event is 2000 and commit event is 4000
      const int LargestEntitySize = 3500;
      // Comments longer than 3500 characters are cut to their first 3500. comment must not be
      // null, since Length is read unconditionally.
      if(comment.Length > LargestEntitySize)
        comment=comment.Substring(0,LargestEntitySize);

      try
      {
        // The ref outputs are reset at the start. latestCheckedInIterationId is then set to the
        // current latest iteration even if a later check throws.
        newVersionCreated=false;
        latestCheckedInIterationId=0;

        // The latest iteration is expected to be the checked-out one; its owner, checksum, size,
        // name, classification and checkout location all feed the decisions below.
        File currFile = Files.GetLatestFileByMasterId(fileMasterId);
        latestCheckedInIterationId = currFile.FileIterationId;
        // The current BOM is read up front so that a first-time BOM can be detected and copyBom
        // can carry it into the new iteration.
        BOM currBom = Files.GetBomById(latestCheckedInIterationId);

        // check whether file is checked out
        if (currFile.CheckedOut == false)
          throw new DocumentException(DocServiceErrCodes.ERR_FILE_NOT_CHECKEDOUT, new string[] { currFile.FileName });

        // user who checked out file must check it in
        if (checkinUserId != currFile.CreateUserId)
          throw new DocumentException(DocServiceErrCodes.ERR_DIFFERENT_USER, new string[] { currFile.FileName });

        // without a new stream, checksum and size are those of the current revision
        if (!newStream)
        {
          // Without a new stream, the stored checksum and size replace the caller's values, which
          // also makes contentsChanged false.
          checksum = currFile.Checksum;
          fileSize = currFile.FileSize;
        }

        // Dependencies decides whether associations changed, comparing the current iteration with
        // the new dependency and attachment iteration ids; the result also decides below whether
        // associations are rewritten.
        bool filesChanged = Dependencies.FileAssociationsChanged(currFile.FileIterationId, dependFileIterIds, attachFileIterIds);
        bool contentsChanged = (currFile.Checksum != checksum);
        bool nameChanged = false;

        // A null or empty new name keeps the current name. The comparison ignores case, so
        // renaming part.ipt to PART.ipt does not count as a change and does not force a new
        // iteration on its own.
        if (newFileName == null || newFileName.Length == 0)
          newFileName = currFile.FileName;

        if (string.Compare(newFileName, currFile.FileName, true) != 0)
          nameChanged = true;
        // Determine if a new iteration of the file is required.  A new iteration of the file
        // is required if any of the following are true.
        // 1) File associations have changed
        // 2) File contents have changed
        // 3) File name has changed
        // 4) File classification or hidden attribute has changed

        bool bomChanged = false;
        // a BOM is checked in for the first time
        if (currBom == null && bom != null && bom.Components != null && bom.Components.Length > 0)
          bomChanged = true;

        // bomChanged above is set only when the file had no BOM and the incoming one has
        // components, so an incoming BOM on a file that already has one does not set it. An empty
        // or null incoming BOM is replaced by the current BOM when copyBom is true; otherwise it
        // is serialized as it is below.
        if (bom == null || bom.Components == null || bom.Components.Length == 0)
        {
          if (copyBom)
            bom = currBom;
        }

        bool classificationChanged = false;
        // Either a different classification or a flipped hidden flag counts as a change.
        if (fileClassification != currFile.FileClassification || hidden != currFile.Hidden)
          classificationChanged = true;
        // previousFile is set before branching, so both the new-iteration path and the no-change
        // path report the pre-checkin record.
        previousFile = currFile;

        // commit new file (new iteration)
        if (nameChanged || contentsChanged || filesChanged || bomChanged || classificationChanged)
        {
          ArrayList dependRestrictions = new ArrayList();
          // Association restrictions are checked before any write. Only the first restriction is
          // inspected: two known codes map to specific errors, and any other code to
          // ERR_COULD_NOT_CHECKIN.
          Dependencies.GetFileAssociationRestrictions(currFile.FileIterationId, dependFileIterIds, attachFileIterIds, dependRestrictions);
          if (dependRestrictions.Count > 0)
          {
            DependencyRestriction firstDependRestriction = dependRestrictions[0] as DependencyRestriction;
            switch (firstDependRestriction.Code)
            {
              case DependencyRestriction.CheckoutNotPossible:
                throw new DocumentException(DocServiceErrCodes.ERR_DEPENDENCIES_REQUIRE_CHECKOUT);
              case DependencyRestriction.FileIterationLocked:
                throw new DocumentException(DocServiceErrCodes.ERR_FILE_ITERATION_LOCKED);
            }
            throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_CHECKIN);
          }

          // The BOM is sent to the procedure as XML; a null serialization is sent as an empty
          // string.
          string xmlString = BomXml.CreateXmlStringFromBom(bom);
          if (xmlString == null)
            xmlString = "";

          // Arguments are passed as a params list in the order the procedure expects, ending with
          // the site name; checkinDate is the UTC SqlDateTime built above.
          Director director = new Director(Files.CHECKIN_FILE_SP, fileMasterId, currFile.FileIterationId,
            checkinDate, comment,
            checksum, fileSize, newFileName,
            fileClassification, hidden,
            xmlString, Sites.GetSiteName());
          // Two builders in sequence: a status code first, then the new file record.
          Builder intBuilder = new Int32Builder();
          director.AddResultSetBuilder(intBuilder);
          Builder fileBuilder = new FileBuilder();
          director.AddResultSetBuilder(fileBuilder);
          int retVal=-1;
          director.Execute();
          // The first integer is the procedure's status; a missing status row makes the indexer
          // throw.
          retVal = (int)intBuilder.Array[0];
          newVersionCreated=true;

          // default is placed before DEF_SUCCESS, but C# matches cases by value, so any code other
          // than the four listed errors and success ends in ERR_COULD_NOT_CHECKIN.
          switch(retVal)
          {
            case DocEnum.ERR_NOTFOUND:
              throw new DocumentException(DocServiceErrCodes.ERR_FILE_MASTER_NOT_DEFINED);
            case DocEnum.ERR_LOCKED:
              throw new DocumentException(DocServiceErrCodes.ERR_FILE_MASTER_LOCKED);
            case DocEnum.ERR_DUPE:
              throw new DocumentException(DocServiceErrCodes.ERR_FILE_ALREADY_EXIST, new string[] { newFileName });
            case DocEnum.ERR_UNIQUE_NAME:
              throw new DocumentException(DocServiceErrCodes.UniqueFileNameRequiredViolated, new string[] { newFileName });
            default:
              throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_CHECKIN);
            case DocEnum.DEF_SUCCESS:
              // On success the new iteration record comes from the second result set.
              file = (File)fileBuilder.Array[0];

              // process associations only when they change
              if (filesChanged)
              {
                // Associations are deleted and re-added on currFile.FileIterationId, the iteration
                // that was checked out, stamped with the new record's checkin date and the
                // checking-in user.
                Dependencies.DeleteFileAssociations(currFile.FileIterationId);
                Dependencies.AddFileAssociations(currFile.FileIterationId, dependFileIterIds, dependSources,
                  attachFileIterIds, attachSources,
                  file.CheckinDate, checkinUserId);
              }

              // The returned record is replaced by the one from the status recalculation, which is
              // null if that procedure returns no row.
              file = CalculateFileStatusByMasterID(fileMasterId);

              if (keepCheckedOut)
              {
                // commit and checkout should share commit comment
                File tmp = null;
                // Checking out again reuses the folder, machine and local path of the checkout
                // just ended, plus the same comment. CheckoutFile reads the latest iteration
                // again, which is now the one just checked in, and tmp receives that record but is
                // not used.
                checkedOutFile = Files.CheckoutFile(currFile.CheckoutFolderId, fileMasterId, checkinUserId,
                  currFile.CheckoutMachine, currFile.CheckoutLocalSpec, comment, ref tmp);
              }
              break;
          }
        }
        else // undo checkout
        {
          // With nothing changed and keepCheckedOut set, no database call is made. The returned
          // record copies the current iteration but takes the new comment, name, checksum, size
          // and modDate, and it is also reported as checkedOutFile.
          if(keepCheckedOut)
          {
            // create iteration with same information as latest check-in
            // this is in fact a clone of the operation of Checkout File
            file = new File(currFile.FileIterationId, currFile.CreateDate, currFile.CreateUserId,
              currFile.CreateUserName, currFile.Active, currFile.FileMasterId,
              currFile.IterationNumber, comment,
              newFileName, checksum, fileSize, modDate, currFile.CheckinDate,
              currFile.CheckedOut, currFile.CheckoutFolderId, currFile.CheckoutLocalSpec,
              currFile.CheckoutMachine, currFile.CheckoutUserId, currFile.MaxCkInIterationNumber,
              currFile.FileClassification, currFile.Hidden, currFile.Locked,
              currFile.FileStatus, currFile.IsOnSite);
            checkedOutFile = file;
          }
          else
          {
            // Otherwise the checkout is undone. currFile is passed by ref so UndoCheckoutFile does
            // not read the latest iteration again.
            undoCheckout = true;
            file = Files.UndoCheckoutFile(fileMasterId, checkinUserId, ref currFile);
          }
        }
      }
      finally
      {
        if(reader!=null)
          if(!reader.IsClosed)
            reader.Close();
      }
      return file;
    }

    /// <summary>
    /// Creates a new checked-out iteration numbered one above the latest (latest 4 gives 5),
    /// copying the latest name, UTC modification date, checksum and size. currFile returns the
    /// latest iteration read before the checkout. A file that is already checked out throws before
    /// any write.
    /// </summary>
    public static File CheckoutFile(long folderId, long fileMasterId,
      long createUserId, string machineName, string localSpec, string comment, ref File currFile)
    {
      currFile = GetLatestFileByMasterId(fileMasterId);

      // check whether file is checked out already
      if (currFile.CheckedOut == true)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_ALREADY_CHECKEDOUT, new string[] { currFile.FileName });

      int nextIterationNum = currFile.IterationNumber + 1;

      // Cut off comment to less than 4000, error log event is 2000 and commit event is 4000
      const int LargestEntitySize = 3500;
      // Same 3500-character limit as CheckinFile; a null comment throws here.
      if(comment.Length > LargestEntitySize)
        comment=comment.Substring(0,LargestEntitySize);

      File checkedOutFile=null;

      // The target folder, local path and machine are sent as given; everything else comes from
      // the latest iteration, plus the next iteration number and the site name.
      Director director = new Director(Files.CHECKOUT_FILE_SP, new object[] { folderId, fileMasterId,
        localSpec, machineName, currFile.FileName, currFile.ModDate.ToUniversalTime(),
        currFile.Checksum, currFile.FileSize, nextIterationNum,
        comment, createUserId, Sites.GetSiteName() });

      Builder intBuilder=new Int32Builder();
      director.AddResultSetBuilder(intBuilder);
      Builder fileBuilder = new FileBuilder();
      director.AddResultSetBuilder(fileBuilder);

      int retVal=-1;
      // An EncodableException from Execute propagates unchanged. Any other failure, including a
      // missing status row, becomes -1 and so ERR_COULD_NOT_CHECKOUT.
      try
      {
        director.Execute();
        retVal = (int)intBuilder.Array[0];
      }
      catch (EncodableException)
      { throw; }
      catch
      { retVal = -1; }

      // Status codes map as follows: ERR_NOTFOUND to a missing destination folder, ERR_LOCKED to
      // the file already being in that folder, ERR_DUPE to a locked file, and anything unlisted to
      // ERR_COULD_NOT_CHECKOUT.
      switch (retVal)
      {
        case DocEnum.ERR_NOTFOUND:
          throw new DocumentException(DocServiceErrCodes.ERR_DESTINATION_FOLDER_NOT_DEFINED, new string[] { folderId.ToString() });

        case DocEnum.ERR_LOCKED:
          throw new DocumentException(DocServiceErrCodes.ERR_FILE_ALREADY_IN_DESTINATION_FOLDER, new string[] { folderId.ToString() });

        case DocEnum.ERR_DUPE:
          throw new DocumentException(DocServiceErrCodes.ERR_FILE_LOCKED);

        default:
          throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_CHECKOUT);

        case DocEnum.DEF_SUCCESS:
          // Success with no file row is still treated as a failure.
          if (fileBuilder.Array.Count == 0)
            throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_CHECKOUT);
          // Once the new iteration exists, associations and then properties are copied onto it
          // from the previous iteration, so the checked-out copy starts with the same links and
          // property values.
          checkedOutFile = (File)fileBuilder.Array[0];

          // copy associations
          Dependencies.CopyFileAssociations(currFile.FileIterationId,
            checkedOutFile.FileIterationId, createUserId, checkedOutFile.CreateDate);

          // copy properties
          Connectivity.Core.DataAccess.Properties.CopyProperties(currFile.FileIterationId, checkedOutFile.FileIterationId);

          return checkedOutFile;
      }
    }

    /// <summary>
    /// Cancels the checkout of a master. undoFile is read from the database only when the caller
    /// passes null, which lets CheckinFile hand in its own record. The method returns the latest
    /// iteration read after the undo procedure runs.
    /// </summary>
    public static File UndoCheckoutFile(long fileMasterId, long userId, ref File undoFile)
    {
      SqlDataReader reader=null;

      try
      {
        if (undoFile == null)
          undoFile = Files.GetLatestFileByMasterId(fileMasterId);

        // A user other than the creator of the checked-out iteration needs AccessAsOtherUser. This
        // check runs before the checked-out check, so such a user without the permission gets
        // ERR_USER_UNAUTHORIZED even when nothing is checked out.
        if (userId != undoFile.CreateUserId)
        {
          // user initiating undo checkout is not checkout user; is system administrator? (check permission)
          SystemPrincipal thread=(SystemPrincipal)Thread.CurrentPrincipal;
          // The current principal is cast to SystemPrincipal; a different principal type throws
          // InvalidCastException, which the catch-all below wraps as ERR_COULD_NOT_UNDO_CHECKOUT.
          if (!thread.HasPermission((int)AdminPerms.AccessAsOtherUser))
            throw new EncodableException(SecurityErrCodes.ERR_USER_UNAUTHORIZED);
        }

        if (undoFile.CheckedOut == false)
          throw new DocumentException(DocServiceErrCodes.ERR_UNDO_CHECKOUT_NOT_CHECKEDOUT, new string[] { undoFile.FileName });

        // The undo procedure receives the master id and the checked-out iteration id.
        Director director = new Director(Files.UNDO_CHECKOUT_FILE_SP, fileMasterId, undoFile.FileIterationId);
        director.Execute();

        File file = Files.GetLatestFileByMasterId(fileMasterId);
        return file;
      }
      catch (DocumentException de)
      {
        // DocumentException and EncodableException pass through; any other exception is wrapped as
        // ERR_COULD_NOT_UNDO_CHECKOUT, with the original as the inner exception.
        throw de;
      }
      catch (EncodableException ee)
      {
        throw ee;
      }
      catch (Exception e)
      {
        throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_UNDO_CHECKOUT, e);
      }
      finally
      {
        if (reader != null)
          if (!reader.IsClosed)
            reader.Close();
      }

    }

    /// <summary>
    /// Returns every iteration of every file for the current site in one list.
    /// </summary>
    public static ArrayList GetAllFiles()
    {
      Director director=new Director(GET_ALL_FILES_SP, new object[] { Sites.GetSiteName() });
      Builder builder=new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();
   
      return builder.Array;
    }

    /// <summary>
    /// relation becomes two flags: Parents gives (true, false), Children gives (false, true), All
    /// gives (true, true), and any other value gives both false. recurse and includeHidden are
    /// passed through, and empty file or path lists come back as null.
    /// </summary>
    public static void GetAssociatedFilePathsById(long fileId, AssociationRelationEnum relation,
      bool recurse, bool includeHidden, out ArrayList files, out ArrayList paths)
    {
      Director director = new Director(Files.GET_ASSOCIATED_FILEPATHS_BYID_SP,
        new object[] { fileId, 
          relation == AssociationRelationEnum.Parents || relation == AssociationRelationEnum.All, 
          relation == AssociationRelationEnum.Children || relation == AssociationRelationEnum.All, 
          recurse, includeHidden, Sites.GetSiteName()
        });

      Builder fileBuilder = new FileBuilder();
      Builder pathBuilder = new PathBuilder();
      director.AddResultSetBuilder(fileBuilder, pathBuilder);
      director.Execute();

      files = (fileBuilder.Array.Count > 0) ? fileBuilder.Array : null;
      paths = (pathBuilder.Array.Count > 0) ? pathBuilder.Array : null;
    }

    /// <summary>
    /// Same as GetAssociatedFilePathsById, but starts from a master id instead of an iteration id.
    /// </summary>
    public static void GetLatestAssociatedFilePathsByMasterId(long masterId,
      AssociationRelationEnum relation, bool recurse, bool includeHidden,
      out ArrayList files, out ArrayList paths)
    {
      Director director = new Director(Files.GET_LATEST_ASSOCIATED_FILEPATHS_BYMASTERID_SP,
        new object[] { masterId, 
          relation == AssociationRelationEnum.Parents || relation == AssociationRelationEnum.All, 
          relation == AssociationRelationEnum.Children || relation == AssociationRelationEnum.All, 
          recurse, includeHidden, Sites.GetSiteName() 
        });

      Builder fileBuilder = new FileBuilder();
      Builder pathBuilder = new PathBuilder();
      director.AddResultSetBuilder(fileBuilder, pathBuilder);
      director.Execute();

      files = (fileBuilder.Array.Count > 0) ? fileBuilder.Array : null;
      paths = (pathBuilder.Array.Count > 0) ? pathBuilder.Array : null;
    }

    /// <summary>
    /// Validate that the BOM associated with this file and all BOMs associated
    /// with the BOMs children are latest and represent the state of the
    /// corresponding latest iterations of child files.
    /// </summary>
    /// <param name="fileId"></param>
    /// <returns></returns>
    public static bool ValidateBOMByFileId(long fileId)
    {
      // scanned maps every iteration id seen so far to its BOM XML, so each child is queued at
      // most once even when parts are shared or repeated in the structure.
      Hashtable scanned = new Hashtable();                      // keep track of previosly scanned contents
      // queue holds the level being validated in the current pass; after each pass it is replaced
      // by the ids first found in that pass.
      Hashtable queue = new Hashtable();                        // queue of BOMs for validation processing
      bool validated = true;                                    // consider BOMs validated to start

      // get latest iteration as requested
      File file = Files.GetFileById(fileId);
      // An unknown iteration throws. The check then moves to the master's latest iteration, so
      // passing an older iteration id validates the current one instead.
      if (file == null)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_ITERATION_NOT_DEFINED);
      file = Files.GetLatestFileByMasterId(file.MasterId);
      if (file == null)
        return false;                                           // no latest??

      // get the BOM associated with the specified file
      Director director = new Director(Files.GET_BOM_BYID_SP, new object[] { file.FileIterationId });
      // Only the first result set, the stored BOM XML, is captured; a BOM held only as component
      // rows yields no string, and the method returns false.
      Builder bomBuilder=new StrBuilder();
      director.AddResultSetBuilder(bomBuilder);
      director.Execute();

      // create xml string from bom; migrate version 1 BOMs
      string bomXmlString = bomBuilder.Array.Count > 0 && bomBuilder.Array[0] != null ? BomXml.MigrateBomXml(bomBuilder.Array[0].ToString(), false) : null;
      // A null result from migration counts as no BOM and returns false.
      bomXmlString = bomXmlString == null ? string.Empty : bomXmlString;
      if(bomXmlString == string.Empty)
        return false;                                           // no bom, return false?

      // add first iteration's id and bom to scanned and queue
      scanned.Add(file.FileIterationId, bomXmlString);
      // The start iteration seeds both tables, so the first pass validates it alone.
      queue.Add(file.FileIterationId, bomXmlString);

      // crawl tree
      do
      {
        bool unscanned=false;
        // restored collects the children first seen in this pass and becomes the next queue; queue
        // itself is not changed inside the foreach, which Hashtable enumeration would reject.
        Hashtable restored = new Hashtable();
        foreach(DictionaryEntry entry in queue)
        {
          // validate current bom
          director=new Director(Files.VALIDATE_BOM_BY_FILEID_SP, new object[] { entry.Key, entry.Value });
          // The procedure is asked about one iteration and its BOM XML; any row in the first
          // result set marks that BOM as out of date.
          Builder oldBuilder=new Int32Builder();
          director.AddResultSetBuilder(oldBuilder);

          Builder childBuilder=new Int64Builder();
          Builder childXmlBuilder=new StrBuilder();
          // Child iteration ids and child BOM XML are registered together and read at the same
          // index, so entry i of each belongs to the same child.
          director.AddResultSetBuilder(childBuilder, childXmlBuilder);

          director.Execute();

          if (oldBuilder.Array.Count > 0)
          {
            validated = false;
            // This break leaves only the foreach; the test after it then ends the do loop because
            // validated is false.
            break;                                              // quit early
          }

          for(int i=0; i<childBuilder.Array.Count; i++)
          {
            long childId=Convert.ToInt64(childBuilder.Array[i]);
            // migrate bom from version 1
            string childXMLString = BomXml.MigrateBomXml(childXmlBuilder.Array[i].ToString(), false);
            // A child without migratable XML is still queued, with an empty string as its BOM.
            childXMLString = childXMLString == null ? string.Empty : childXMLString;
            // Checking ContainsKey first is needed because Hashtable.Add throws on a duplicate
            // key; it is also what stops a cyclic structure from looping forever.
            if(!scanned.ContainsKey(childId))
            {
              unscanned=true;
              scanned.Add(childId, childXMLString);             // if scanned already, skip
              restored.Add(childId, childXMLString);
            }
          }
        }

        // The crawl stops when a pass finds no new children or finds a stale BOM. Example: A lists
        // B and C, and B lists C. Pass one validates A and queues B and C; pass two validates
        // both, finds only C again, sets no flag, and ends with true.
        if (!unscanned || !validated)
          break;

        queue=restored;                                         // update queue for next pass
      }
      while(true);

      return validated;
    }

    /// <summary>
    /// Sets or clears the lock on a master and returns the updated record. Any failure during
    /// Execute, including a missing status row, becomes -1 and then ERR_COULD_NOT_LOCK_FILE.
    /// ERR_NOTFOUND becomes ERR_LOCK_FILE_NOT_FOUND, and success without a file row also throws.
    /// </summary>
    public static File LockFileByMasterId(long masterId, bool locked)
    {
      Director director=new Director(LOCK_FILE_BYMASTERID_SP,
        new object[] { masterId, locked, Sites.GetSiteName() });
      Builder intBuilder=new Int32Builder();
      director.AddResultSetBuilder(intBuilder);
      Builder fileBuilder=new FileBuilder();
      director.AddResultSetBuilder(fileBuilder);
      int retVal=-1;

      try
      {
        director.Execute();
        retVal=(int)intBuilder.Array[0];
      }
      catch
      {
        retVal=-1;
      }

      switch(retVal)
      {
        case DocEnum.ERR_NOTFOUND:
          throw new DocumentException(DocServiceErrCodes.ERR_LOCK_FILE_NOT_FOUND);
        default:
          throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_LOCK_FILE);
        case DocEnum.DEF_SUCCESS:
          if (fileBuilder.Array.Count==0)
            throw new DocumentException(DocServiceErrCodes.ERR_COULD_NOT_LOCK_FILE);
          return (File)fileBuilder.Array[0];
      }
    }

    /// <summary>
    /// Returns the restrictions reported for locking one master; no site name is passed.
    /// </summary>
    public static ArrayList GetFileLockRestrictions(long fileMasterId)
    {
      // run director
      Director director=new Director(Files.GET_FILE_LOCK_RESTRICTIONS_SP,
        new object[] { fileMasterId });
      LockRestrictionBuilder builder=new LockRestrictionBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// These single-value statistics each read the first row of one result set and unbox it to the
    /// builder's type, so an empty result throws ArgumentOutOfRangeException.
    /// </summary>
    public static long GetTotalNumberOfFiles()
    {
      Director director=new Director(Files.GET_TOTAL_NUMBER_OF_FILES_SP);
      Builder builder=new Int64Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (long)builder.Array[0];
    }

    public static float GetAvgNumberOfFilesPerMaster()
    {
      Director director=new Director(Files.GET_AVG_NUMBER_OF_FILES_PERMASTER_SP);
      Builder builder=new DoubleBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      object value=builder.Array[0];
      // The boxed value must be exactly a double to unbox; it is then narrowed to float, which
      // keeps only about seven significant digits.
      double avg=(double)value;
      return (float)avg;
    }

    public static int GetMaxNumberOfFilesPerMaster()
    {
      Director director=new Director(Files.GET_MAX_NUMBER_OF_FILES_PERMASTER_SP);
      Builder builder=new Int32Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (int)builder.Array[0];
    }

    public static long GetTotalSizeOfAllFiles()
    {
      Director director=new Director(Files.GET_TOTAL_SIZE_OF_ALL_FILES_SP);
      Builder builder=new Int64Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (long)builder.Array[0];
    }
    
    /// <summary>
    /// Purges iterations of the given masters. keepCount, minAge, includeUnpurgeable, unconditional
    /// and comment go to the procedure unchanged, and the PurgeStatus rows are returned as
    /// reported.
    /// </summary>
    public static ArrayList PurgeFilesByMasterIds(long[] fileMasterIds, int keepCount, int minAge,
      bool includeUnpurgeable, bool unconditional, string comment)
    {
      string xmlMasterIds=XmlData.GetXMLfromEntityIDs(fileMasterIds);

      Director director=new Director(Files.PURGE_FILES_BY_MASTER_IDS_SP,
        new object[] { xmlMasterIds, keepCount, minAge, includeUnpurgeable,
        unconditional, comment, Sites.GetSiteName() });
      Builder builder=new PurgeStatusBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Purges specific iterations by id; unlike the master-based purge, it takes no keep count, age
    /// or comment.
    /// </summary>
    public static ArrayList PurgeFilesByIterationIds(long[] fileIterationIds, bool includeUnpurgeable, bool unconditional)
    {
      string xmlIterationIds=XmlData.GetXMLfromEntityIDs(fileIterationIds);

      Director director=new Director(Files.PURGE_FILES_BY_ITERATION_IDS_SP,
        new object[] { xmlIterationIds, includeUnpurgeable, unconditional, Sites.GetSiteName() });
      Builder builder=new PurgeStatusBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Reports what would block a purge by master ids under the same keepCount, minAge and comment
    /// arguments, without the site name.
    /// </summary>
    public static ArrayList GetFilePurgeRestrictionsByMasterIds(long[] fileMasterIds, int keepCount, int minAge, string comment)
    {
      string xmlMasterIds=XmlData.GetXMLfromEntityIDs(fileMasterIds);

      Director director=new Director(Files.GET_FILE_PURGE_RESTRICTIONS_BY_MASTER_IDS_SP,
        new object[] { xmlMasterIds, keepCount, minAge, comment });
      Builder builder=new PurgeRestrictionBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    public static ArrayList GetFilePurgeRestrictionsByIterationIds(long[] fileIterationIds)
    {
      string xmlIterationIds=XmlData.GetXMLfromEntityIDs(fileIterationIds);

      Director director=new Director(Files.GET_FILE_PURGE_RESTRICTIONS_BY_ITERATION_IDS_SP,
        new object[] { xmlIterationIds });
      Builder builder=new PurgeRestrictionBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// Stores the track-status option as the given string; no result is read.
    /// </summary>
    public static void SetTrackFileStatus(string status)
    {
      Director director=new Director(Files.SET_DESIGN_TRACK_STATUS_OPTION_SP, status);
      director.Execute();
    }

    /// <summary>
    /// Sets the status of a master and returns the record the procedure sends back, or null when it
    /// returns none.
    /// </summary>
    public static File SetFileStatusByMasterId(long fileMasterId, FileStatus fileStatus)
    {
      Director director=new Director(Files.SET_FILE_STATUS_BY_MASTERID_SP,
        new object[] { fileMasterId, fileStatus, Sites.GetSiteName() });
      Builder builder=new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      File f=null;
      if (builder.Array.Count>0) f=(File)builder.Array[0];
      
      return f;
    }

    /// <summary>
    /// Only requests to mark a master UpToDate are checked; other statuses return an empty set.
    /// With tracking disabled, one FileStatusTrackingDisabled restriction is returned. Otherwise
    /// the latest direct children are read, and any child not UpToDate is listed under
    /// FileStatusChildNotUpToDate.
    /// </summary>
    public static DocumentRestrictions GetSetFileStatusByMasterIdRestrictions(long fileMasterId,
      FileStatus fileStatus, bool trackFileStatus)
    {
      DocumentRestrictions restrictions=new DocumentRestrictions();

      if (fileStatus != FileStatus.UpToDate)
        return restrictions;                                    // no restrictions for "Needs Update" requests

      if (!trackFileStatus)
      {
        restrictions.Add(DocumentRestrictionCodes.FileStatusTrackingDisabled,
          fileMasterId);
        return restrictions;                                    // "up to date" not allowed here
      }

      // check latest chilren

      // WARNING:
      // Restrictions will only be detected for direct children;
      // there may be other restrictions not discovered.
      // Full checks should be performed in SP.

      Director director=new Director(Files.GET_LATEST_CHILD_FILES_BY_MASTERID,
        new object[] { fileMasterId, Sites.GetSiteName() });

      Builder builder=new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      ArrayList restrictedIds=new ArrayList();

      // Blocking children are collected by FileIterationId, not by master id.
      foreach(File file in builder.Array)
        if (file.FileStatus != FileStatus.UpToDate)
          restrictedIds.Add(file.FileIterationId);

      if (restrictedIds.Count > 0)
        restrictions.Add(DocumentRestrictionCodes.FileStatusChildNotUpToDate,
          fileMasterId, restrictedIds.ToArray());

      return restrictions;
    }

    /// <summary>
    /// Batch form, whose result shape depends on the path taken. It returns an empty list for
    /// non-UpToDate requests or when the procedure reports nothing. It returns one entry per id
    /// when tracking is disabled, and otherwise one entry per id that is either a
    /// DocumentRestrictions or null. Callers cannot assume Count equals fileMasterIds.Length.
    /// </summary>
    public static ArrayList GetSetFileStatusByMasterIdRestrictions(long[] fileMasterIds,
      FileStatus fileStatus, bool trackFileStatus)
    {
      ArrayList restrictions=new ArrayList(fileMasterIds.Length);

      if (fileStatus != FileStatus.UpToDate)
        return restrictions;                                    // no restrictions for "Needs Update" requests

      if (!trackFileStatus)
      {
        foreach(long id in fileMasterIds)
        {
          DocumentRestrictions r=new DocumentRestrictions();
          r.Add(DocumentRestrictionCodes.FileStatusTrackingDisabled,
            id);
          restrictions.Add(r);
        }
        return restrictions;                                    // "up to date" not allowed here
      }

      string paramsXml;
      XmlDocument doc=new XmlDocument();
      XmlElement rootElement=doc.CreateElement("FileMasterIds");
      XmlElement masterElement;
    
      // Each Id element carries the master id and its position as Idx, so {100, 200} gives Id 100
      // Idx 0 and Id 200 Idx 1; restrictions come back tagged with that Idx.
      for(int i=0; i<fileMasterIds.Length; i++)
      {
        masterElement=doc.CreateElement("Id");
        masterElement.SetAttribute("Id", fileMasterIds[i].ToString());
        masterElement.SetAttribute("Idx", i.ToString());
        rootElement.AppendChild(masterElement);
      }
      paramsXml=rootElement.OuterXml;

      // WARNING:
      // Restrictions will only be detected for direct children;
      // there may be other restrictions not discovered.
      // Full checks should be performed in SP.

      Director director=new Director(Files.GET_SET_FILE_STATUS_RESTRICTIONS_BY_MASTER_IDS_SP,
        new object[] { paramsXml, fileStatus });

      Builder builder=new RestrictionsBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      // No rows means no master is blocked, and an empty list is returned rather than a list of
      // nulls.
      if (builder.Array == null || builder.Array.Count == 0)
        return restrictions;

      ArrayList childIds=new ArrayList(fileMasterIds.Length);
      for(int i=0; i<fileMasterIds.Length; i++)
        childIds.Add(new ArrayList());

      foreach(DocumentRestriction restriction in builder.Array)
      {
        // Parameters is an object array holding the child id at 0 and Idx at 1. Idx must be a
        // boxed long, which is unboxed and then cast to int, and it must be below
        // fileMasterIds.Length or the indexer throws.
        int index=(int)((long)((object[])restriction.Parameters)[1]);
        ArrayList list=(ArrayList)childIds[index];
        list.Add(((object[])restriction.Parameters)[0]);
      }

      // Example: ids {100, 200} with one restriction for child 7 at Idx 1 give [null, restrictions
      // for 200 listing 7].
      for(int i=0; i<fileMasterIds.Length; i++)
      {
        ArrayList list=(ArrayList)childIds[i];
        if (list.Count > 0)
        {
          DocumentRestrictions r=new DocumentRestrictions();
          r.Add(new DocumentRestriction(DocumentRestrictionCodes.FileStatusChildNotUpToDate, fileMasterIds[i], list.ToArray()));
          restrictions.Add(r);
        }
        else
        {
          restrictions.Add(null);
        }
      }

      return restrictions;
    }

    /// <summary>
    /// Returns ids in update order as the procedure reports them; an empty result is reported as a
    /// circular dependency.
    /// </summary>
    public static ArrayList GetFileStatusUpdateOrder(long[] fileIds)
    {
      string xmlFileIds=XmlData.GetXMLfromEntityIDs(fileIds);

      Director director=new Director(Files.GET_FILE_STATUS_UPDATE_ORDER_SP,
        new object[] { xmlFileIds });
      Builder builder=new Int64Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count==0)
        throw new DocumentException(DocServiceErrCodes.ERR_CIRCULAR_FILE_STATUS_UPDATES);

      return builder.Array;
    }

    /// <summary>
    /// Recalculates status for all files; nothing is returned.
    /// </summary>
    public static void CalculateFileStatusForAllFiles()
    {
      Director director=new Director(Files.CALCULATE_FILE_STATUS_FOR_ALL_FILES);
      director.Execute();
    }
    /// <summary>
    /// Recalculates one master's status and returns the record sent back, or null; CheckinFile uses
    /// this record as its return value.
    /// </summary>
    public static File CalculateFileStatusByMasterID(long fileMasterId)
    {
      Director director=new Director(Files.CALCULATE_FILE_STATUS_BY_MASTER_ID,
        new object[] { fileMasterId, Sites.GetSiteName() });
      Builder builder=new FileBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      File f=null;
      if (builder.Array.Count>0) f=(File)builder.Array[0];
      
      return f;
    }

    /// <summary>
    /// Writes a BOM's XML into tables for one iteration; fileCreateDate is passed as given, without
    /// UTC conversion.
    /// </summary>
    public static void ParseBomToTables(long fileIterationId, long userId, DateTime fileCreateDate, string bomXml)
    {
      Director director = new Director(PARSE_BOM_TO_TABLES_SP,
        fileIterationId, userId, fileCreateDate, bomXml);
      director.Execute();
    }

    /// <summary>
    /// GetXMLfromFileMasterAndFolderIDs Generates XML from the file master and folder id array values for use in
    /// the various DocumentServices Stored Procedures.
    /// </summary>
    /// <param name="FileMasterIds"></param>
    /// <param name="FolderIds"></param>
    /// <returns></returns>
    public static string GetXMLfromFileMasterAndFolderIDs(long[] FileMasterIds, long[] FolderIds)
    {
      // Writing through a StringWriter makes the declaration from WriteStartDocument report
      // UTF-16. Example: ({5}, {9}) gives ENTITIES holding one ENTITY with FileMasterID 5 and
      // FolderID 9. FolderIds must be at least as long as FileMasterIds.
      StringWriter sw = new StringWriter();
      XmlTextWriter xw = new XmlTextWriter(sw);
      xw.WriteStartDocument();
      xw.WriteStartElement("ENTITIES");
      for (int i = 0; i < FileMasterIds.Length; i++)
      {
        xw.WriteStartElement("ENTITY");
        xw.WriteAttributeString("FileMasterID", FileMasterIds[i].ToString()); //FileMasterID
        xw.WriteAttributeString("FolderID", FolderIds[i].ToString()); //FolderID
        xw.WriteEndElement();
      }
      xw.WriteEndElement();
      xw.WriteEndDocument();
      // Flush and Close push all pending text into sw before it is read.
      xw.Flush();
      xw.Close();
      return sw.ToString();
    }


    /// <summary>
    /// For each numeric UnitOfMeasure ID passed in that exists in the UnitOfMeasure table and is not a System
    /// UnitOfMeasurement will be deleted. If the numeric UofM exists and is a System UnitOfMeasurement then no changes
    /// will be made. The returned integer array indicates which UofM IDs were sent but no delete performed.
    /// </summary>
    /// <param name="uomId"></param>
    /// <returns></returns>
    public static int[] DeleteUnitOfMeasure(long uomId)
    {
      // Returns the integers the procedure reports; each value must be a boxed int for
      // ToArray(typeof(int)) to succeed.
      Director director=new Director(Files.DELETE_UNIT_OF_MEASURE_SP,
        new object[] { uomId });
      Builder builder= new Int32Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (int[])builder.Array.ToArray(typeof(int));
    }

    /// <summary>
    /// If the numeric UnitOfMeasure ID passed in does NOT exist in the UnitOfMeasure table an INSERT will be performed and
    /// the new UofM ID is passed back. If the required inbound fields are Null nothing will be done and the array will be empty.
    /// </summary>
    /// <param name="UofM"></param>
    /// <returns></returns>
    public static UnitOfMeasure CreateUnitOfMeasure(UnitOfMeasure UofM)
    {
      // Delegates with systemUofM false; the object's UofMID is not sent.
      return CreateUnitOfMeasure(UofM.UnitName, UofM.Abbreviation, UofM.Conversion, UofM.BaseUofMID, false);
    }

    /// <summary>
    /// If the numeric UnitOfMeasure ID passed in does NOT exist in the UnitOfMeasure table an INSERT will be performed and
    /// the new UofM ID is passed back. If the required inbound fields are Null nothing will be done and the array will be empty.
    /// </summary>
    /// <returns></returns>
    public static UnitOfMeasure CreateUnitOfMeasure(string unitName, string abbreviation, float conversion, long baseUofMID, bool systemUofM)
    {
      // Returns the created unit from the first row, or null when the procedure returns none.
      Director director=new Director(Files.CREATE_UNIT_OF_MEASURE_SP,
        new object[] { unitName, abbreviation, conversion, baseUofMID, systemUofM });
      Builder builder= new UnitOfMeasureBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      UnitOfMeasure uofM=(builder.Array.Count==0)?null:(UnitOfMeasure)builder.Array[0];
      return uofM;
    }

    /// <summary>
    /// If the numeric UnitOfMeasure ID, Name and Version are passed in and the ID exists in the UnitOfMeasure table and
    /// the UnitOfMeasure provided does not already exists (and not a System UnitOfMeasurement) the record will be UPDATED. If
    /// the numeric UofM exists and is a System UnitOfMeasurement then no changes will be made. If the numeric UofM exists and
    /// it is the exact record passed in no change will be made.
    /// The returned integer array indicates the status of the Update perform using the SUCCESS = 1, RECORD_EXISTS_UNCHANGED = 2,
    /// RECORD_EXISTS = 3, NUMBER_CONVERSION_ERROR = 4, NUMBER_OUTOFBOUNDS = 5, RECORD_DOES_NOT_EXIST = 6
    /// </summary>
    /// <param name="UofM"></param>
    /// <returns></returns>
    public static int[] EditUnitOfMeasure(UnitOfMeasure UofM)
    {
      // Sends the id with the new name, abbreviation, conversion and base unit; the status
      // integers are returned unchanged.
      Director director=new Director(Files.EDIT_UNIT_OF_MEASURE_SP,
        new object[] { UofM.UofMID, UofM.UnitName, UofM.Abbreviation, UofM.Conversion, UofM.BaseUofMID });
      Builder builder= new Int32Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (int[])builder.Array.ToArray(typeof (int));
    }

    /// <summary>
    /// The UofM.GET_UNIT_OF_MEASURE_Flag was included to all multiple functions from this one SP.
    /// Flag 1 = Verify the Record Exists, if a matching ID or Name is found the rest of the data will be returned
    ///          if not found an empty array will be returned
    /// Flag 2 = Passing this flag in returns the complete list of UnitOfMeasures
    /// Flag 3 = Pass in both the known Name and the new Conversion BUT the conversion MUST Be the same as the one
    ///          in the table BEFORE the update occurs.  If a match occurs the UofM record will be updated.
    /// Flag 4 = Passing in the ID by itself will verify the record exists and the base name, abbrev and factor 
    ///          comparison for every other record explains how to get the Delta conversion number.
    /// Flag 5 = Pass in the ID of the record first in the conversion process and the list of all BaseUofMs that match
    ///          will be returned
    /// Flag 6 = Pass in the ID of the existing Conversion to a different Base Unit which will then create a factor
    ///          of 1. If the Factor already equals one and is the Base Unit for the Conversion no change will be made. 
    /// Return the value as an ArrayList. The error codes are as follows:
    ///  RECORD_DOES_NOT_EXIST = 0, RECORD_EXISTS = 1, RECORD_EXISTS_UNCHANGED = 2,
    ///  UNIT_NON_ZERO_CONVERSION = 3, BASE_UNIT_NON_ZERO_CONVERSION = 4, CANNOT_UPDATE_CONVERSION = 5,
    ///  NUMBER_CONVERSION_ERROR = 6, NUMBER_OUT_OF_BOUNDS = 7, NUMBERS_DELTA_SUCCESS = 8, SUCCESS = 9
    /// </summary>
    /// <param name="flag"></param>
    /// <param name="uomId"></param>
    /// <returns></returns>
    public static ArrayList GetUnitOfMeasure(long flag, long uomId)
    {
      // run director
      Director director=new Director(Files.GET_UNIT_OF_MEASURE_SP,
        new object[] { flag, uomId });
      // Returns the unit rows for the given flag and id, possibly an empty list.
      Builder builder=new UnitOfMeasureBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }

    /// <summary>
    /// The BOM Structures are not User Data, and are there to present a list of available display types for the user.
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    public static long AddBOMStructure(string name)
    {
      // Returns the first value as a long; an empty result throws.
      Director director=new Director(Files.ADD_BOM_STRUCTURE_SP,
        new object[] { name });
      Builder builder=new Int64Builder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return (long)builder.Array[0];
    }

    /// <summary>
    /// Adds a file naming scheme.
    /// </summary>
    /// <param name="scheme"></param>
    /// <returns></returns>
    public static FileNamingScheme AddFileNamingScheme(FileNamingScheme scheme)
    {
      // A null description, prefix or suffix is sent as an empty string, while Name is sent as it
      // is. A status integer comes first and the saved scheme second. Only DEF_SUCCESS returns the
      // scheme; ERR_NOTFOUND maps to ERR_INVALID_FILE_NAMING_SCHEME, and every other code to
      // ERR_ADD_FILE_NAMING_SCHEME.
      Director director=new Director(Files.ADD_FILE_NAMING_SCHEME_SP,
        new object[] { scheme.Name,
        scheme.Description != null ? scheme.Description : string.Empty,
        scheme.Prefix != null ? scheme.Prefix : string.Empty,
        scheme.Suffix != null ? scheme.Suffix : string.Empty,
        scheme.StartNumber, scheme.FieldLength });
      Builder intBuilder=new Int32Builder();
      director.AddResultSetBuilder(intBuilder);
      Builder fileNamingBuilder = new FileNamingSchemeBuilder();
      director.AddResultSetBuilder(fileNamingBuilder);
      int retVal=-1;
      director.Execute();
      retVal=(int)intBuilder.Array[0];
     
      switch (retVal)
      {
        case DocEnum.ERR_NOTFOUND:
          throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME);
        default:
          throw new DocumentException(DocServiceErrCodes.ERR_ADD_FILE_NAMING_SCHEME);
        case DocEnum.DEF_SUCCESS:
          return (FileNamingScheme)fileNamingBuilder.Array[0];
      }
    }

    /// <summary>
    /// Deletes a File Naming Scheme.
    /// </summary>
    /// <param name="schemeId"></param>
    public static void DeleteFileNamingScheme(long schemeId)
    {
      // Deletes by id; no status is read, so nothing here reports whether a row existed.
      Director director=new Director(Files.DELETE_FILE_NAMING_SCHEME_SP,
        new object[] { schemeId });
      director.Execute();
    }

    /// <summary>
    /// Gets a list of file naming schemes.
    /// </summary>
    /// <returns></returns>
    public static ArrayList GetFileNamingSchemes()
    {
      Director director=new Director(Files.GET_FILE_NAMING_SCHEMES_SP);
      Builder builder=new FileNamingSchemeBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      return builder.Array;
    }
    
    /// <summary>
    /// Gets a file naming scheme by id.
    /// </summary>
    /// <param name="fileNamingSchemeId"></param>
    /// <returns></returns>
    public static FileNamingScheme GetFileNamingScheme(long fileNamingSchemeId)
    {
      // Returns the scheme from the first row, or null for an unknown id;
      // RollbackFileNamingDescriptions relies on that null.
      Director director=new Director(Files.GET_FILE_NAMING_SCHEME_SP,
        new object[] { fileNamingSchemeId });
      Builder builder=new FileNamingSchemeBuilder();
      director.AddResultSetBuilder(builder);
      director.Execute();

      if (builder.Array.Count != 0)
        return (FileNamingScheme)builder.Array[0];
      return null;
    }
    
    /// <summary>
    /// Updates a file naming scheme.
    /// </summary>
    /// <param name="scheme"></param>
    /// <returns></returns>
    public static FileNamingScheme UpdateFileNamingScheme(FileNamingScheme scheme)
    {
      // Same shape as AddFileNamingScheme plus Id and IsDefault. Failures map to the same two
      // error codes, including ERR_ADD_FILE_NAMING_SCHEME for unlisted codes.
      Director director=new Director(Files.UPDATE_FILE_NAMING_SCHEME_SP,
        new object[] { scheme.Id, scheme.Name,
        scheme.Description != null ? scheme.Description : string.Empty,
        scheme.Prefix != null ? scheme.Prefix : string.Empty, 
        scheme.Suffix != null ? scheme.Suffix : string.Empty,
        scheme.StartNumber, scheme.FieldLength, scheme.IsDefault });
      Builder intBuilder=new Int32Builder();
      director.AddResultSetBuilder(intBuilder);
      Builder fileNamingBuilder = new FileNamingSchemeBuilder();
      director.AddResultSetBuilder(fileNamingBuilder);
      int retVal=-1;
      director.Execute();
      retVal=(int)intBuilder.Array[0];
     
      switch (retVal)
      {
        case DocEnum.ERR_NOTFOUND:
          throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME);
        default:
          throw new DocumentException(DocServiceErrCodes.ERR_ADD_FILE_NAMING_SCHEME);
        case DocEnum.DEF_SUCCESS:
          return (FileNamingScheme)fileNamingBuilder.Array[0];
      }
    }

    /// <summary>
    /// Reserve a range of file naming descriptions/numbers.
    /// </summary>
    /// <param name="schemeId"></param>
    /// <param name="size"></param>
    /// <returns></returns>
    public static ArrayList ReserveFileNamingDescriptions(long schemeId, int size)
    {
      // The scheme row comes first, then the reserved numbers. The scheme's prefix, suffix and
      // field length turn each number into a description tagged with the scheme id.
      Director director=new Director(Files.RESERVE_FILE_NAMING_DESCRIPTIONS_SP,
        new object[] { schemeId, size });
      Builder schemeBuilder=new FileNamingSchemeBuilder();
      Builder numberBuilder=new Int64Builder();
      director.AddResultSetBuilder(schemeBuilder);
      director.AddResultSetBuilder(numberBuilder);
      director.Execute();

      // An unknown scheme returns no row and throws before any description is built.
      if (schemeBuilder.Array.Count == 0)
        throw new DocumentException(DocServiceErrCodes.ERR_FILE_NAMING_SCHEME_NOT_FOUND);
      FileNamingScheme schemeById = (FileNamingScheme)schemeBuilder.Array[0];

      ArrayList descriptions = new ArrayList();
      foreach (long number in numberBuilder.Array)
      {
        // Example: prefix DWG-, an empty suffix, number 42 and FieldLength 5 give DWG-00042.
        string description = FormatFileNamingDescription(schemeById.Prefix, schemeById.Suffix, number, schemeById.FieldLength);
        descriptions.Add(new FileNamingDescription(schemeById.Id, description, number));
      }
      return descriptions;
    }

    /// <summary>
    /// Formats a file naming description using the prefix, suffix, number and length.
    /// </summary>
    /// <param name="prefix"></param>
    /// <param name="suffix"></param>
    /// <param name="number"></param>
    /// <param name="length"></param>
    /// <returns></returns>
    public static string FormatFileNamingDescription(string prefix, string suffix, long number, int length)
    {
      // Format D pads with leading zeros to at least length digits but never truncates: 123456
      // with length 3 stays 123456, and length 0 means no padding. A null prefix or suffix
      // concatenates as empty.
      string format="D" + length.ToString();
      return prefix + number.ToString(format) + suffix;
    }

    /// <summary>
    /// Rollback a range of file naming descriptions/numbers.
    /// </summary>
    /// <param name="fileNamingDescriptions"></param>
    public static void RollbackFileNamingDescriptions(FileNamingDescription[] fileNamingDescriptions)
    {
      // one for each description
      long descSize=(long)fileNamingDescriptions.Length;
      // minimum range value
      long minNum=long.MaxValue;
      // maximum range value
      long maxNum=0;
      // scheme id
      long schemeId=fileNamingDescriptions[0].SchemeId;

      // array list of range values
      ArrayList rangeNos=new ArrayList(fileNamingDescriptions.Length);

      // validate that scheme id provided corresponds to existing naming scheme
      if (GetFileNamingScheme(schemeId) == null)
        throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME_ID);

      // perform some parameter validation (all others are done in SP)
      // 1. check that range of descriptions exist in the array passed (no out of range numbers)
      // 2. detect duplicate description values in the array
      // 3. check scheme ids match

      foreach (FileNamingDescription desc in fileNamingDescriptions)
      {
        // Every description must use the first one's scheme, and no number may repeat; either
        // breach throws the range error.
        if (schemeId != desc.SchemeId)
          throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME_NUMBER_RANGE);
        else if (rangeNos.Contains(desc.Number))
          throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME_NUMBER_RANGE);
        else
        {
          rangeNos.Add(desc.Number);
          // The running minimum and maximum of the numbers feed the contiguity test below.
          maxNum=(desc.Number > maxNum) ? desc.Number : maxNum;
          minNum=(desc.Number < minNum) ? desc.Number : minNum;
        }
      }
      // The numbers must form one unbroken run. {7, 8, 9} gives 9 - 7 + 1 = 3, matching three
      // entries; {7, 9} gives 3 against 2 and throws. An empty array has already failed when
      // element 0 was read.
      if ((maxNum-minNum+1) != descSize)
        throw new DocumentException(DocServiceErrCodes.ERR_INVALID_FILE_NAMING_SCHEME_NUMBER_RANGE);

      // run SP; validations will be performed there as well
      {
        // Only the scheme id and the run's bounds reach the procedure, which is why the run is
        // checked for gaps here first.
        Director director=new Director(ROLLBACK_FILE_NAMING_DESCRIPTIONS,
          new object[] { fileNamingDescriptions[0].SchemeId, minNum, maxNum });
        director.Execute();
      }
    }

    /// <summary>
    /// Makes the given scheme the default; no result is read.
    /// </summary>
    public static void SetDefaultFileNamingScheme(long schemeId)
    {
      Director director=new Director(Files.SET_DEFAULT_FILE_NAMING_SCHEME,
        new object[] { schemeId });
      director.Execute();
    }

    /// <summary>
    /// Lists master ids of files absent from the named server. The cached parameter set is filled
    /// by position, server first, and column 0 of each row is read as Int64. The using block
    /// disposes the reader even if reading throws.
    /// </summary>
    public static List<long> GetFilesNotOnSite(string server)
    {
      List<long> files = new List<long>();
      SqlParameter[] commandParameters = SqlParameterCache.GetSpParameterSet(Files.GET_FILESNOTONSITE);
      commandParameters[0].Value = server;

      using (System.Data.Common.DbDataReader dataReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, Files.GET_FILESNOTONSITE, commandParameters))
      {
        while (dataReader.Read())
          files.Add(dataReader.GetInt64(0)); //FileMasterID
      }
      return files;
    }

    /// <summary>
    /// Reads only the first row: file count as Int32 and total bytes as Int64. With no row, a
    /// default ResourceSummary is returned.
    /// </summary>
    public static ResourceSummary SummarizeFilesNotOnSite(string server)
    {
      SqlParameter[] commandParameters = SqlParameterCache.GetSpParameterSet(Files.SUMMARIZE_FILESNOTONSITE);
      commandParameters[0].Value = server;

      using (System.Data.Common.DbDataReader dataReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, Files.SUMMARIZE_FILESNOTONSITE, commandParameters))
      {
        if (dataReader.Read())
          return new ResourceSummary(dataReader.GetInt32(0), dataReader.GetInt64(1)); //totalFileCount, totalDiskspaceBytes
      }
      return new ResourceSummary();
    }

    /// <summary>
    /// Records that an iteration with the given checksum is on the server; a negative iteration id
    /// makes the call do nothing. Parameters are set by position: server, iteration id, checksum.
    /// </summary>
    public static void MarkFileOnSite(string server, long iterid, int checksum)
    {
      if (iterid > -1)
      {
        SqlParameter[] commandParameters = SqlParameterCache.GetSpParameterSet(Files.MARK_FILEONSITE);
        commandParameters[0].Value = server;
        commandParameters[1].Value = iterid;
        commandParameters[2].Value = checksum;
        SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, Files.MARK_FILEONSITE, commandParameters);
      }
    }

  }
}
