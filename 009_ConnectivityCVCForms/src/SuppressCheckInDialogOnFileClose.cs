using System.Windows.Forms;

using Connectivity.Explorer.Framework;


namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Contains load/save access to the suppress check in dialog on file close setting and all of the 
    /// check in dialog preferences.
    /// </summary>
    public class SuppressCheckInDialogOnFileClose
    {
        /// <summary>
        /// Same preference names as SuppressCheckInDialog but under its own category, so the
        /// check-in-on-close choices are stored apart from the plain check-in choices.
        /// </summary>
        private const string CATEGORY = "CheckInDialogOnFileCloseOptions";
        private const string SUPPRESS_SETTING = "Suppressed";
        private const string KEEP_CHECKED_OUT_SETTING = "KeepFilesCheckedOut";
        private const string DELETE_WORKING_COPY = "DeleteWorkingCopy";
        private const string INCLUDE_CHILDREN = "IncludeChildren";
        private const string INCLUDE_PARENTS = "IncludeParents";

        /// <summary>
        /// Changing these strings makes earlier saved DWF choices for this dialog unreachable.
        /// </summary>
        private const string CREATE_DWF_ATTACHMENT = "CreateDWFAttachment";
        private const string APPLY_TO_ALL_FILES = "CreateDWFAttachmentApplyToAllFiles";

        /// <summary>
        /// Gets or sets whether the dialog is suppressed.
        /// When it is suppressed, it will close and the option to show it is disabled.
        /// </summary>
        static public bool SuppressSetting
        {
            // Not suppressed until the user chooses so; this flag does not affect
            // SuppressCheckInDialog.SuppressSetting.
            get { return GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        /// <summary>
        /// Gets or sets bool if files should remain checked out after a check in.
        /// </summary>
        static public bool KeepCheckedOutSetting
        {
            get { return GlobalPreferences.Get(CATEGORY, KEEP_CHECKED_OUT_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, KEEP_CHECKED_OUT_SETTING, value); }
        }

        /// <summary>
        /// Gets or sets bool if the local working copy should be deleted after the checkin.
        /// </summary>
        static public bool DeleteWorkingCopy
        {
            // Like the plain check-in dialog, the working copy is deleted and children are
            // included unless the user has stored otherwise.
            get { return GlobalPreferences.Get(CATEGORY, DELETE_WORKING_COPY, true); }
            set { GlobalPreferences.Set(CATEGORY, DELETE_WORKING_COPY, value); }
        }

        /// <summary>
        /// Gets or sets bool if child files should be included in the check in.
        /// </summary>
        static public bool IncludeChildren
        {
            // Defaults to true here, unlike the on-open check-out and undo check-out dialogs,
            // which default children to false.
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, true); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        /// <summary>
        /// Gets or sets bool if parent files should be included in the check in.
        /// </summary>
        static public bool IncludeParents
        {
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }

        /// <summary>
        /// Gets or sets bool if a DWF attachment should be created for each file being checked in.
        /// </summary>
        static public bool CreateDWFAttachment
        {
            get { return GlobalPreferences.Get(CATEGORY, CREATE_DWF_ATTACHMENT, false); }
            set { GlobalPreferences.Set(CATEGORY, CREATE_DWF_ATTACHMENT, value); }
        }

        /// <summary>
        /// Gets or sets whether to apply the current DWF attachment setting to all files.
        /// </summary>
        static public bool ApplyToAllFiles
        {
            get { return GlobalPreferences.Get(CATEGORY, APPLY_TO_ALL_FILES, false); }
            set { GlobalPreferences.Set(CATEGORY, APPLY_TO_ALL_FILES, value); }
        }
    }
}
