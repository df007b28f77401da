/*
 * Static data-access methods for folders and for files placed in folders. Every method except
 * GetFolderByPath, which delegates to FindFolderByPath, works the same way. It builds a Director
 * for one named stored procedure and its arguments. It registers one or more result-set builders
 * in the order the procedure returns its result sets, calls Execute, and then reads the builders'
 * Array lists. Write operations such as AddFolder and AddFile read an integer status from the
 * first result set, turn nonzero values into DocumentException codes, and return a row from the
 * second result set only on status 0. The restriction methods look up each offending id through
 * GetFolderById so the result carries a folder name.
 */
using System;
using System.Collections;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects; 
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
  /// <summary>
  /// Declares no fields and keeps no state between calls; every method is static, so callers use
  /// the class name directly.
  /// </summary>
  public class Folders
  {
    #region StoredProcedureNameConstants

    /// <summary>
    /// Each constant is the procedure name handed to Director; GET_FOLDER_BYID_SP is shared by
    /// GetFolderById and FindFolderById, so renaming one procedure here affects both.
    /// </summary>
    private const string GET_FOLDER_ROOT_SP = "GetFolderRoot";
    private const string GET_FOLDER_BYID_SP = "GetFolderById";
    private const string GET_FOLDER_BYPATH_SP = "GetFolderByPath";
    private const string GET_CHILDREN_BYID_SP = "GetChildFolders";
    private const string GET_FOLDERS_BY_FILEMASTERID = "GetFoldersByFileMasterId";
    private const string GET_FOLDER_BYNAME_SP = "GetFolderByName";
    private const string CHECK_ROOT_FOLDER_EXISTS_FOR_CHILD_FOLDER_ID = "CheckRootFolderExistsForChildFolderId";
    private const string GETDESCENDANTFOLDERIDS_SP = "GetDescendantFolderIds";
    private const string CREATE_FOLDER_SP = "CreateFolder";
    private const string DELETE_FOLDER_SP = "DeleteFolder";
    private const string UPDATE_FOLDER_SP = "UpdateFolder";
    private const string GET_FOLDER_DELETE_RESTRICTIONS_SP = "GetFolderDeleteRestrictions";
    private const string ADD_FILE_SP = "AddFile";
    private const string DELETE_FILE_FROM_FOLDER_SP = "DeleteFileFromFolder";
    private const string GET_FILE_DELETE_ORDER_SP = "GetFileDeleteOrder";
    private const string MOVE_FILE_SP = "MoveFile";
    private const string SHARE_FILE_SP = "ShareFile";
    private const string GET_FILE_RENAME_RESTRICTIONS_SP = "GetFileRenameRestrictions";
    private const string MOVE_FOLDER_SP = "MoveFolder";
    private const string GET_FOLDER_MOVE_RESTRICTIONS_SP = "GetFolderMoveRestrictions";
    private const string GET_FOLDER_RENAME_RESTRICTIONS_SP = "GetFolderRenameRestrictions";

    #endregion

    /// <summary>
    /// The constructor does nothing, and an instance gives access to no more than the static
    /// methods do.
    /// </summary>
    public Folders()
    {

    }

    /// <summary>
    /// Returns the root folder.
    /// </summary>
    public static Folder GetFolderRoot()
    {
      Director dir = new Director(GET_FOLDER_ROOT_SP, null);
      Builder folderBuilder = new FolderBuilder();
      // The builder has to be registered before Execute so the procedure's result set is read into
      // it.
      dir.AddResultSetBuilder(folderBuilder);
      dir.Execute();

      // An empty result here throws DOCFLDR_DATA_NOT_AVAILABLE, while a missing folder by id
      // throws DOCFLDR_DOES_NOT_EXIST; only the first row is used if several come back.
      if (folderBuilder.Array.Count == 0)
      {
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_DATA_NOT_AVAILABLE);
      }

      return (Folder)folderBuilder.Array[0];
    }

    /// <summary>
    /// Throws DOCFLDR_DOES_NOT_EXIST when the procedure returns no row, so it never returns null;
    /// use FindFolderById where absence is a normal outcome.
    /// </summary>
    public static Folder GetFolderById(long folderId)
    {
      Director dir = new Director(GET_FOLDER_BYID_SP, folderId);
      Builder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);
      dir.Execute();

      if (folderBuilder.Array.Count == 0)
      {
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_DOES_NOT_EXIST);
      }

      return (Folder)folderBuilder.Array[0];
    }

    /// <summary>
    /// Gets the folder based on the folderid.  If the folder does not exist, null is returned
    /// </summary>
    /// <param name="folderId">The id of the folder</param>
    /// <returns>The folder</returns>
    public static Folder FindFolderById(long folderId)
    {
      // Runs the same procedure as GetFolderById but maps an empty result to null instead of an
      // exception.
      Director dir = new Director(GET_FOLDER_BYID_SP, folderId);
      Builder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);
      dir.Execute();

      return folderBuilder.Array.Count == 0 ? null : (Folder)folderBuilder.Array[0];
    }
		
    /// <summary>
    /// Gets the matching folder for a given fpath. If the folder does not exist an exception is thrown.
    /// </summary>
    ///<param name="path">fpath - for the folder</param>
    /// <returns>The folder</returns>
    public static Folder GetFolderByPath(string path)
    {
      // A null or empty path also ends in DOCFLDR_DOES_NOT_EXIST_BY_PATH, because FindFolderByPath
      // returns null for it without querying.
      Folder folder = FindFolderByPath(path);

      if( folder == null )
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_DOES_NOT_EXIST_BY_PATH);

      return folder;
    }

    /// <summary>
    /// Gets the folder in the database for a given fpath
    /// </summary>
    public static Folder FindFolderByPath(string path)
    {
      // Null or empty input returns before any database call is made.
      if( path == null || path.Length == 0 )
        return null;

      Director dir = new Director(GET_FOLDER_BYPATH_SP, path);
      Builder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);
      dir.Execute();

      return folderBuilder.Array.Count == 0 ? null : (Folder)folderBuilder.Array[0];
    }

    /// <summary>
    /// Gets the child folders of a folder.
    /// </summary>
    public static ArrayList GetFoldersByParentId(long id, bool recurse)
    {
      // The recurse flag is passed straight to the procedure. The builder's list is returned as
      // is, so no matches gives an empty list, unlike GetFoldersByFileMasterId, which turns an
      // empty list into null.
      Director dir = new Director(GET_CHILDREN_BYID_SP, id, recurse);
      FolderBuilder builder = new FolderBuilder();

      dir.AddResultSetBuilder(builder);
      dir.Execute();
      return builder.Array;
    }

    /// <summary>
    /// Get all folders that contain a FileMaster object with id fileMasterId. If there are no
    /// folders null is returned.
    /// </summary>
    /// <param name="fileMasterId">File master id to search for</param>
    /// <returns>ArrayList of Folder objects</returns>
    public static ArrayList GetFoldersByFileMasterId(long fileMasterId)
    {
      // Stays null unless Execute succeeds and finds at least one folder.
      ArrayList projectList = null;
      Director dir = new Director(GET_FOLDERS_BY_FILEMASTERID, fileMasterId);
      FolderBuilder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);
      
      // EncodableException is rethrown, but any other failure is swallowed and null is returned,
      // so callers cannot tell a database error from a file master that sits in no folder.
      try
      {
        dir.Execute();
        projectList = (folderBuilder.Array.Count > 0) ? folderBuilder.Array : null;
      }
      catch(EncodableException)
      {
        throw;
      }
      catch
      {
        projectList = null;
      }
      return projectList;
    }

    /// <summary>
    /// If a folder whose id = parent, and fname = foldername does not exist, false is returned.
    /// </summary>
    public static bool FolderExists (long parentFolderId, string foldername )
    {
      // Looks up a folder by parent id and name.
      Director dir = new Director (GET_FOLDER_BYNAME_SP, parentFolderId, foldername);
      FolderBuilder fb = new FolderBuilder ();
      dir.AddResultSetBuilder (fb);
      dir.Execute ();
      // Only a result of exactly one row counts as existing; zero rows, and also two or more rows,
      // give false.
      if( fb.Array.Count != 1 ) return false;
      return true;
    }


    public static bool RootFolderExistsForChildFileId(long childProjectId)
    {
      // Any row returned counts as true; the rows themselves are discarded.
      Director dir = new Director(CHECK_ROOT_FOLDER_EXISTS_FOR_CHILD_FOLDER_ID, childProjectId);			
      FolderBuilder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);
      dir.Execute();	

      return ( folderBuilder.Array.Count > 0 ) ? true : false;
    }

    public static ArrayList GetDescendantIds(long[] folderIds)
    {
      // The id array is serialized to one XML string by XmlData, so the procedure receives a
      // single parameter whatever the number of ids.
      string xmlFolderIds = XmlData.GetXMLfromEntityIDs(folderIds);

      Director dir = new Director(GETDESCENDANTFOLDERIDS_SP, xmlFolderIds);
      // An Int64Builder is used, so the returned ArrayList holds boxed long ids rather than Folder
      // objects.
      Builder projIdBuilder = new Int64Builder();
      dir.AddResultSetBuilder(projIdBuilder);
      dir.Execute();

      return projIdBuilder.Array;
    }

    /// <summary>
    /// Adds a folder to the database.  Returns the folder object unless there was a 
    /// naming conflict or a db error.
    /// </summary>
    /// <returns>The folder</returns>
    public static Folder AddFolder(string name, long parentId, long userId, bool isActive, bool isLibrary)
    {
      // Two builders are registered in result-set order: first the integer status, then the
      // created folder row.
      Director dir = new Director(CREATE_FOLDER_SP, name, parentId, userId, isActive, isLibrary);
      Builder countBuilder = new Int32Builder();
      dir.AddResultSetBuilder(countBuilder);
      Builder folderBuilder = new FolderBuilder();
      dir.AddResultSetBuilder(folderBuilder);

      dir.Execute();

      // The initial -1 is overwritten at once; indexing Array[0] requires the procedure to return
      // a status row, and a non-Int32 value would fail the cast.
      int ret = -1;
      ret = (Int32)countBuilder.Array[0];
      // For example, status 2 or 3 both raise DOCFLDR_NAME_CONFLICTS_WITH_FILE with the name, and
      // status 4 raises DOCSERVICE_ROOT_FOLDER_NAME_CONFLICT. Any value outside 0 to 4 falls to
      // the default and raises DOCFLDR_FOLDER_ADD_FAILED.
      switch (ret)
      {
        case 1:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DOES_NOT_EXIST);
        case 2:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_NAME_CONFLICTS_WITH_FILE, new string[] { name });
        case 3:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_NAME_CONFLICTS_WITH_FILE, new string[] { name });
        case 4:
          throw new DocumentException(DocServiceErrCodes.DOCSERVICE_ROOT_FOLDER_NAME_CONFLICT, new string[] {name});
        case 0:
          // Status 0 with no folder row is still treated as a failed add.
          if (folderBuilder.Array.Count == 0)
          {
            throw new DocumentException(DocServiceErrCodes.DOCFLDR_FOLDER_ADD_FAILED);
          }
          return (Folder) folderBuilder.Array[0];
        default:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_FOLDER_ADD_FAILED);
      }
    }


    /// <param name="checkRestrictions">Whether delete restrictions should be checked.</param>
    public static ArrayList DeleteFolder(long folderId, bool checkRestrictions)
    {
      // The current site name is sent with the folder id and the restriction flag. Results come
      // back as a restriction row first and the deleted files second.
      Director dir = new Director(DELETE_FOLDER_SP, folderId, checkRestrictions, Sites.GetSiteName());
      Builder restrictionBuilder = new DeleteFolderRestrictionBuilder();
      dir.AddResultSetBuilder(restrictionBuilder);
      Builder fileBuilder = new FileBuilder();
      dir.AddResultSetBuilder(fileBuilder);

      int code = -1;
      string param = "";
      dir.Execute();
      // Only the first restriction row is read; its Code chooses the outcome below and its Param
      // fills the error message.
      DeleteFolderRestriction restriction = (DeleteFolderRestriction)restrictionBuilder.Array[0];
      code = restriction.Code;
      param = restriction.Param;

      // The default label sits before PASS, but C# matches case labels by value, not position, so
      // only PASS returns the file list. For example, LOCKED throws DOCFLDR_DELETE_FAILED_LOCKED
      // carrying Param, and any unlisted code throws DOCFLDR_DELETE_FAILED.
      switch (code)
      {
        case (int)DeleteFolderRestrictionCodes.LOCKED:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_FAILED_LOCKED, new string[] { param });
        case (int)DeleteFolderRestrictionCodes.NESTED_NOT_EMPTY:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_FAILED_NOT_EMPTY, new string[] { param });
        default:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_FAILED);
        case (int)DeleteFolderRestrictionCodes.PASS:
          return fileBuilder.Array;
      }
    }

    public static DocumentRestrictions UpdateFolder(Folder folder)
    {
      DocumentRestrictions retRestriction = new DocumentRestrictions();

      try
      {
        // A null FullUncPath is replaced by DBNull.Value so the procedure receives a database NULL
        // for that argument.
        object fullpath = folder.FullUncPath;
        if (fullpath == null)
          fullpath = DBNull.Value;
        Director dir = new Director(UPDATE_FOLDER_SP, folder.FolderId, folder.FolderName,
                               folder.ParentId, folder.CreateDate, folder.CreateUserId,
                               folder.Active, folder.Library, fullpath);
        Builder restrictionsBuilder = new RestrictionsBuilder();
        dir.AddResultSetBuilder(restrictionsBuilder);
        dir.Execute();

        // Returns null, not an empty DocumentRestrictions, when the update reports no
        // restrictions; GetFolderMoveRestrictions returns an empty object in the same case.
        if (restrictionsBuilder.Array == null
            || restrictionsBuilder.Array.Count == 0)
          return null;
        else
        {
          foreach (DocumentRestriction restriction in restrictionsBuilder.Array)
          {
            // This costs one extra database call per restriction. GetFolderById throws when the id
            // has no folder, and the catch below turns that into DOCFLDR_UPDATE_FAILED.
            Folder folder2 = Folders.GetFolderById(restriction.OffendingMasterId);
            object param;
            if (folder2 != null)
              param = folder2.FolderName;
            else
              param = restriction.OffendingMasterId;

            retRestriction.Add(restriction.Code, restriction.OffendingMasterId, param);
          }
        }
      }
      catch (Exception eUpdateFile)
      {
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_UPDATE_FAILED, eUpdateFile);
      }
      return retRestriction;
    }


    /// <summary>
    /// Gets the delete restrictions of a folder.
    /// </summary>
    public static ArrayList GetFolderDeleteRestrictions(long folderId)
    {
      // Returns the raw DeleteFolderRestriction rows without interpreting their codes, whereas
      // DeleteFolder throws on anything but PASS.
      Director dir = new Director(GET_FOLDER_DELETE_RESTRICTIONS_SP, folderId);
      Builder deleteRestrictionBuild = new DeleteFolderRestrictionBuilder();
      dir.AddResultSetBuilder(deleteRestrictionBuild);
      dir.Execute();
      return deleteRestrictionBuild.Array;
    }

    public static File AddFile(long folderId,
                                string name, string comment, int checksum,
                                long fileSize, DateTime lastWriteTime, long createUserId,
                                long[] dependFileIterIds, string[] dependSources,
                                long[] attachFileIterIds, string[] attachSources, BOM bom,
                                FileClassification fileClass, bool hidden)
    {
      /* check dates are within SQL limits */
      System.Data.SqlTypes.SqlDateTime date;
      try
      {
        // The time is converted to UTC before the check. SqlDateTime throws when the value lies
        // outside the range SQL Server datetime accepts, and any such exception becomes
        // DOCFLDR_FILE_ADD_FAILED_INVALID_DATES.
        date = new System.Data.SqlTypes.SqlDateTime(lastWriteTime.ToUniversalTime());
      }
      catch (Exception)
      {
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_FILE_ADD_FAILED_INVALID_DATES);
      }

      // Comments longer than 3500 characters are cut, so a 4000-character comment keeps its first
      // 3500; comment must not be null here.
      if (comment.Length > 3500)
        comment = comment.Substring(0, 3500);

      // make sure we have an empty BOM string if there was no BOM specified.
      string bomStr = BomXml.CreateXmlStringFromBom(bom);
      if (bomStr == null) bomStr = "";
      // The site name is the last argument; the status result set is read first and the created
      // file row second.
      Director dir = new Director(ADD_FILE_SP, folderId, 1, comment, createUserId,
                             "", name, date, checksum, fileSize, bomStr, fileClass, hidden, Sites.GetSiteName());
      Builder countBuilder = new Int32Builder();
      dir.AddResultSetBuilder(countBuilder);
      Builder fileBuilder = new FileBuilder();
      dir.AddResultSetBuilder(fileBuilder);

      int ret = -1;
      dir.Execute();
      ret = (Int32) countBuilder.Array[0];
      // Status 2 and 3 both give DOCFILE_NAME_CONFLICTS_WITH_FILE. 4 means checked out in another
      // folder, 5 a root folder name conflict, and 6 a unique-name violation. Unknown values fall
      // to the default and give DOCFLDR_FILE_ADD_FAILED, whatever the label order.
      switch (ret)
      {
        case 1:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DOES_NOT_EXIST);
        case 2:
          throw new DocumentException(DocServiceErrCodes.DOCFILE_NAME_CONFLICTS_WITH_FILE, new string[] {name});
        case 3:
          throw new DocumentException(DocServiceErrCodes.DOCFILE_NAME_CONFLICTS_WITH_FILE, new string[] {name});
        case 4:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_FILE_ADD_FAILED_CHECKEDOUT_IN_OTHER, new string[] {name});
        case 5:
          throw new DocumentException(DocServiceErrCodes.DOCSERVICE_ROOT_FOLDER_NAME_CONFLICT, new string[] {name});
        case 6:
          throw new DocumentException(DocServiceErrCodes.UniqueFileNameRequiredViolated, new string[] {name});
        default:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_FILE_ADD_FAILED);
        case 0:
          // Associations are written only after the file row exists, using its iteration id,
          // create date and create user. The four dependency and attachment arrays are passed
          // through unchanged.
          File file = (File)fileBuilder.Array[0];

          Dependencies.AddFileAssociations(file.FileIterationId,
                                           dependFileIterIds, dependSources,
                                           attachFileIterIds, attachSources,
                                           file.CreateDate, file.CreateUserId);

          // The returned File is whatever Files.CalculateFileStatusByMasterID produces for the
          // master id, not the row just read from the procedure.
          return Files.CalculateFileStatusByMasterID(file.FileMasterId);
      }
    }

    public static ArrayList GetFileDeleteOrder(long[] fileIds)
    {
      // The file ids go to the procedure as one XML string.
      string xmlFileIds = XmlData.GetXMLfromEntityIDs(fileIds);

      Director dir = new Director(GET_FILE_DELETE_ORDER_SP, xmlFileIds);
      Builder fileBuilder = new Int64Builder();
      dir.AddResultSetBuilder(fileBuilder);
      dir.Execute();
      // An empty id list from the procedure is treated as failure and throws
      // DOCFLDR_DELETE_ORDER_FAILED; otherwise the list holds boxed longs in the order the
      // procedure returned them.
      if (fileBuilder.Array.Count == 0)
        throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_ORDER_FAILED);

      return fileBuilder.Array;
    }

    public static ArrayList DeleteFileFromFolder(long fileId, long folderId, bool checkRestrictions)
    {
      // Takes the restriction row first and then, despite its name, folderBuilder collects File
      // rows from the second result set.
      Director dir = new Director(DELETE_FILE_FROM_FOLDER_SP, fileId, folderId, checkRestrictions, Sites.GetSiteName());
      Builder restrictionsBuilder = new DeleteRestrictionBuilder();
      dir.AddResultSetBuilder(restrictionsBuilder);
      Builder folderBuilder = new FileBuilder();
      dir.AddResultSetBuilder(folderBuilder);

      int code = -1;
      string param = null;
      // CoreException propagates as is. Any other error leaves code at -1 and so becomes
      // DOCFLDR_DELETE_ORDER_FAILED, including a missing restriction row (index out of range) or a
      // bad cast.
      try
      {
        dir.Execute();
        DeleteRestriction restr = (DeleteRestriction)restrictionsBuilder.Array[0];
        code = restr.Code;
        param = restr.Param;
      }
      catch(CoreException)
      {
        throw;
      }
      catch
      {
        code = -1;
      }
      // CHECKED_OUT and CHANGE_NOTICE put Param in their messages. DELETE_FILE and any unlisted
      // code give the same DOCFLDR_DELETE_ORDER_FAILED, and only SUCCESS falls through to return
      // the file list.
      switch (code)
      {
        case (int)DeleteRestrictionCodes.CHECKED_OUT:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_FAILED_CHECKOUT, new string[] { param });
        case (int)DeleteRestrictionCodes.CHANGE_NOTICE:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_FAILED_REFERENCES, new string[] { param });
        case (int)DeleteRestrictionCodes.DELETE_FILE:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_ORDER_FAILED);
        default:
          throw new DocumentException(DocServiceErrCodes.DOCFLDR_DELETE_ORDER_FAILED);
        case (int)DeleteRestrictionCodes.SUCCESS:
          break;
      }

      return folderBuilder.Array;
    }

    public static int MoveFile(long fileId, long sourceProjectId, long destinationProjectId, long createUser, bool active)
    {
      // Returns the procedure's integer status. It stays 0 if no status row comes back, and it is
      // set to -1 when a non-Encodable exception occurs.
      int ret = 0;
      try
      {
        Director dir = new Director(MOVE_FILE_SP, fileId, sourceProjectId, destinationProjectId, createUser, active);
        Builder countBuilder = new Int32Builder();
        dir.AddResultSetBuilder(countBuilder);

        dir.Execute();
        if ((countBuilder.Array.Count != 0))
        {
          ret = (int)countBuilder.Array[0];
        }
      }
      catch(Exception e)
      {
        // EncodableException is rethrown so it reaches the caller unchanged; every other exception
        // is reduced to the -1 result.
        if(e is EncodableException)
          throw;

        ret = -1;
      }

      return ret;
    }

    public static int ShareFile(long projId, long fileId, long createUser, bool active)
    {
      // Same status convention as MoveFile, but here every exception, EncodableException included,
      // becomes -1.
      int ret = 0;
      try
      {
        // The procedure takes fileId before projId, the reverse of this method's parameter order,
        // so reordering either list silently swaps the ids.
        Director dir = new Director(SHARE_FILE_SP, fileId, projId, createUser, active);
        Builder countBuilder = new Int32Builder();
        dir.AddResultSetBuilder(countBuilder);

        dir.Execute();
        if ((countBuilder.Array.Count != 0))
        {
          ret = (int)countBuilder.Array[0];
        }
      }
      catch (Exception)
      {
        ret = -1;
      }

      return ret;
    }

    public static ArrayList GetFileRenameRestrictions(long fileId, string newFileName)
    {
      // Returns the rename restriction rows unchanged; an empty list means the procedure reported
      // none.
      Director dir = new Director(GET_FILE_RENAME_RESTRICTIONS_SP, fileId, newFileName);
      Builder restrictionsBuilder = new RenameRestrictionBuilder();
      dir.AddResultSetBuilder(restrictionsBuilder);

      dir.Execute();
      return restrictionsBuilder.Array;
    }

    public static DocumentRestrictions MoveFolder(long folderId, long newParentFolderId, long userId)
    {
      DocumentRestrictions retRestriction = new DocumentRestrictions();

      // The move and the restriction check happen in one procedure call; unlike UpdateFolder there
      // is no try block, so exceptions from Execute or GetFolderById reach the caller.
      Director dir = new Director(MOVE_FOLDER_SP, folderId, newParentFolderId, userId);
      Builder restrictionsBuilder = new RestrictionsBuilder();
      dir.AddResultSetBuilder(restrictionsBuilder);
      dir.Execute();

      // Returns null when no restrictions come back, so callers must check for null before using
      // the result.
      if (restrictionsBuilder.Array == null || restrictionsBuilder.Array.Count == 0)
        return null;
      else
      {
        foreach (DocumentRestriction restriction in restrictionsBuilder.Array)
        {
          Folder folder = Folders.GetFolderById(restriction.OffendingMasterId);
          object param;
          if (folder != null)
            param = folder.FolderName;
          else
            param = restriction.OffendingMasterId;

          retRestriction.Add(restriction.Code, restriction.OffendingMasterId, param);
        }
      }
      return retRestriction;
    }

    public static DocumentRestrictions GetFolderMoveRestrictions(long folderId, long newParentFolderId)
    {
      // Created up front and returned even when empty, so callers of this method get an object
      // with no entries rather than null.
      DocumentRestrictions retRestriction = new DocumentRestrictions();
      Director dir = new Director(GET_FOLDER_MOVE_RESTRICTIONS_SP, folderId, newParentFolderId);
      Builder restrictionsBuilder = new RestrictionsBuilder();
      dir.AddResultSetBuilder(restrictionsBuilder);

      dir.Execute();

      if (restrictionsBuilder.Array == null || restrictionsBuilder.Array.Count == 0)
        return retRestriction;
      else
      {
        foreach (DocumentRestriction restriction in restrictionsBuilder.Array)
        {
          // Each offending id costs one GetFolderById call, and that call throws
          // DOCFLDR_DOES_NOT_EXIST if the folder is gone.
          Folder folder = Folders.GetFolderById(restriction.OffendingMasterId);
          object param;
          if (folder != null)
            param = folder.FolderName;
          else
            param = restriction.OffendingMasterId;

          retRestriction.Add(restriction.Code, restriction.OffendingMasterId, param);
        }

      }
      return retRestriction;
    }

    public static DocumentRestrictions GetFolderRenameRestrictions(Folder folder)
    {
      DocumentRestrictions retRestriction = new DocumentRestrictions();


      // Checks the name currently set on the folder object against its parent, using its id;
      // nothing is written to the database.
      Director dir = new Director(GET_FOLDER_RENAME_RESTRICTIONS_SP, folder.FolderId, folder.ParentId, folder.FolderName);
      Builder restrictionsBuilder = new RestrictionsBuilder();
      dir.AddResultSetBuilder(restrictionsBuilder);
      dir.Execute();

      if (restrictionsBuilder.Array == null || restrictionsBuilder.Array.Count == 0)
      {
        return retRestriction;
      }
      else
      {
        foreach (DocumentRestriction restriction in restrictionsBuilder.Array)
        {
          // Each offending id is resolved to a folder name in the same way as in MoveFolder and
          // UpdateFolder, adding one query per restriction.
          Folder folder2 = Folders.GetFolderById(restriction.OffendingMasterId);
          object param;
          if (folder2 != null)
            param = folder2.FolderName;
          else
            param = restriction.OffendingMasterId;

          retRestriction.Add(restriction.Code, restriction.OffendingMasterId, param);
        }
      }

      return retRestriction;
    }
  }

}
