using System;
using System.Collections;
using System.Data.SqlClient;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization.Formatters;
using System.Xml.Serialization;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Document.DataAccess;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;
using Connectivity.Core.DataAccess;

namespace Connectivity.Document.Services { 
	/// <summary>
	/// Summary description for LabelService.
	/// </summary>
    [Connectivity.Core.DataAccess.Service]
    public class LabelService : System.ContextBoundObject {

        /// <summary>
        /// Stateless service; each call reads and writes through the static data-access classes, so
        /// one instance can serve any number of requests.
        /// </summary>
        public LabelService () {}

        /// <summary>
        /// Get all labels
        /// </summary> 
        /// <returns></returns>      
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelRead)]
        public ArrayList GetAllLabels() {
            return Labels.GetLabels();        
        }

        /// <summary>
        /// Find label by label Name
        /// </summary>
        /// <param name="labelName"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelRead)]
        public Label FindLabelByName(string labelName)
        {
            // Blank or whitespace-only names are rejected here, before any database lookup is
            // made.
            if (labelName == null || labelName.Trim() == string.Empty )
            {
                // invalid label name
                throw new DocumentException(DocServiceErrCodes.INVALID_PARAMETER_VALUE);
            }

            Label label = Labels.GetLabelByName(labelName);
            if ( label == null )
            {
                // An unknown name yields an empty Label rather than null, so callers must test the
                // returned object's fields to tell "not found" from a match.
                label = new Label();
            }
            return label;
        }
    
        /// <summary>
        /// Find labels by Names
        /// </summary>
        /// <param name="labelNames"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelRead)]
        public ArrayList FindLabelsByNames(string[] labelNames)
        {
            if (labelNames == null || labelNames.Length == 0)
            {
                // invalid label names
                throw new DocumentException(DocServiceErrCodes.INVALID_PARAMETER_VALUE);
            }

            // retrieve the labels
            ArrayList labels = new ArrayList();
            // A null or blank entry is passed straight to the lookup; only the array itself is
            // checked for null or empty.
            foreach(string labelName in labelNames)
            {
                Label label = Labels.GetLabelByName(labelName);
                if ( label == null )
                {
                        // One entry is added per requested name, even a missing one, so the result
                        // lines up index for index with labelNames.
                        label = new Label();
                }
                labels.Add(label);
            }

            return labels;
        }

        /// <summary>
        /// Add a label from a folder
        /// </summary>
        /// <param name="folderId"></param>
        /// <param name="labelName"></param>
        /// <param name="comment"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelCreate)]
        public Label AddLabel(long folderId, string labelName, string comment)
        {
            // The current user is read before any check and becomes the label's creator.
            User user = SystemIdentity.CurrentIdentity.User;

            Folder folder = Folders.FindFolderById(folderId);
            if (folder == null)
            {
                // folder not found
                throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
            }

            // Ensure that this directory has at least one file underneath it
            // before creating the label
            bool containsFiles = false;
            // The folder's own latest files are checked first, so the descendant walk below only
            // runs when the folder itself is empty.
            if (Files.GetLatestFilesByFolderId(folderId, true).Count > 0)
            {
                containsFiles = true;
            }
            // If no files exist in this directory, check subdirectories,
            // which are also copied due to recursion iff parent directory has child folders
            if (!containsFiles && folder.ChildCount > 0)
            {
                // GetDescendantIds is only called when the folder reports children; a folder with
                // ChildCount 0 and no files fails straight away.
                ArrayList allChildFolders = Folders.GetDescendantIds(new long[] { folderId });
                foreach (long childFolderId in allChildFolders)
                {
                    if (Files.GetLatestFilesByFolderId(childFolderId, true).Count > 0)
                    {
                        containsFiles = true;
                        // One file anywhere in the tree is enough, so the scan stops at the first
                        // non-empty folder.
                        break;
                    }
                }
            }

            // The emptiness check runs before the name checks, so an empty folder reports the
            // empty-folder error even when the name is also invalid.
            if (!containsFiles)
            {
                // Cannot create a label for an empty folder
                throw new DocumentException(DocServiceErrCodes.CANNOT_CREATE_LABEL_FROM_AN_EMPTY_FOLDER);
            }

            if (!Label.IsValidName(labelName))
            {
                // invalid label name
                throw new DocumentException(DocServiceErrCodes.LABEL_NAME_INVALID);
            }

            // check length of the label name
            if (!Label.IsValidNameLength(labelName))
            {
                // invalid label name
                throw new DocumentException(DocServiceErrCodes.LABEL_NAME_TOO_LONG);
            }

            // Check for the label name uniqueness
            Label label = Labels.GetLabelByName(labelName);
            // Names must be unique across all labels, not just within one folder.
            if (label != null)
            {
                throw new DocumentException(DocServiceErrCodes.LABEL_NAME_NOT_UNIQUE);
            }

            // The label is built from the folder's current contents; nothing is checked or locked
            // between the uniqueness test and this call.
            return (Labels.CreateLabelFromFolder(folderId, labelName, comment, user.Id));            
        }


        /// <summary>
        /// Delete a label
        /// </summary>
        /// <param name="labelId"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelDelete)]
        public void DeleteLabel(long labelId)
        {
            Label label = Labels.GetLabelById(labelId);
            if (label == null)
            {
                // A missing id is reported as an error here, not ignored.
                throw new DocumentException(DocServiceErrCodes.LABEL_NOT_FOUND);
            }
            Labels.DeleteLabel(labelId);
        }


        /// <summary>
        /// Update label
        /// </summary>
        /// <param name="labelId"></param>
        /// <param name="labelName"></param>
        /// <param name="comment"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.LabelCreate)]
        public Label UpdateLabel(long labelId, string labelName, string comment)
        {
            // Null is rejected, but an empty name only reaches the validity check below if it
            // differs from the stored name.
            if (labelName == null)
            {
                // invalid label name
                throw new DocumentException(DocServiceErrCodes.INVALID_PARAMETER_VALUE);
            }

            Label label = Labels.GetLabelById(labelId);
            if (label == null)
            {
                throw new DocumentException(DocServiceErrCodes.LABEL_NOT_FOUND);
            }

            // name has changed
            if (!labelName.Equals(label.LabelName))
            {
                // Name rules apply only when the name really changes, so a label keeping its name
                // while its comment changes is never re-validated.
                if (!Label.IsValidName(labelName))
                {
                    // invalid label name
                    throw new DocumentException(DocServiceErrCodes.LABEL_NAME_INVALID);
                }

                // check length of the label name
                if (!Label.IsValidNameLength(labelName))
                {
                    // invalid label name
                    throw new DocumentException(DocServiceErrCodes.LABEL_NAME_TOO_LONG);
                }

                // The looked-up label is only used for the uniqueness test; the update below works
                // from labelId alone.
                label = Labels.GetLabelByName(labelName);
                if (label != null)
                {
                    throw new DocumentException(DocServiceErrCodes.LABEL_NAME_NOT_UNIQUE);
                }
            }

            // The comment is always written, even when the name did not change.
            return Labels.UpdateLabel(labelId, labelName, comment);
        }
    }
}
