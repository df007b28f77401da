using System.Windows.Forms;

using Connectivity.Explorer.Framework;


namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Contains load/save access to the suppress check in dialog setting and all of the check in 
    /// dialog preferences.
    /// </summary>
    public class SuppressCheckInDialog
    {
        /// <summary>
        /// Persisted category key, kept separate from "CheckInDialogOnFileCloseOptions" so the
        /// plain check-in and on-close check-in dialogs remember their choices independently even
        /// though the preference names match.
        /// </summary>
        private const string CATEGORY = "CheckInDialogOptions";
        private const string SUPPRESS_SETTING = "Suppressed";
        private const string KEEP_CHECKED_OUT_SETTING = "KeepFilesCheckedOut";
        private const string DELETE_WORKING_COPY = "DeleteWorkingCopy";
        private const string INCLUDE_CHILDREN = "IncludeChildren";
        private const string INCLUDE_PARENTS = "IncludeParents";

        /// <summary>
        /// The DWF keys live in the same category as the other check-in choices; changing either
        /// string orphans the stored value.
        /// </summary>
        private const string CREATE_DWF_ATTACHMENT = "CreateDWFAttachment";
        private const string APPLY_TO_ALL_FILES = "CreateDWFAttachmentApplyToAllFiles";

        /// <summary>
        /// Gets or sets whether the dialog is suppressed.
        /// When it is suppressed, it will close and the option to show it is disabled.
        /// </summary>
        static public bool SuppressSetting
        {
            // False by default so the dialog is shown until the user asks to suppress it.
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
            // Defaults differ per setting: DeleteWorkingCopy and IncludeChildren start true, the
            // rest start false.
            get { return GlobalPreferences.Get(CATEGORY, DELETE_WORKING_COPY, true); }
            set { GlobalPreferences.Set(CATEGORY, DELETE_WORKING_COPY, value); }
        }

        /// <summary>
        /// Gets or sets bool if child files should be included in the check in.
        /// </summary>
        static public bool IncludeChildren
        {
            // Children are included by default for this check-in dialog.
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
            // Stored under a name prefixed with the DWF setting, so it reads as a companion to
            // CreateDWFAttachment rather than a general apply-to-all flag.
            get { return GlobalPreferences.Get(CATEGORY, APPLY_TO_ALL_FILES, false); }
            set { GlobalPreferences.Set(CATEGORY, APPLY_TO_ALL_FILES, value); }
        }
    }
}
