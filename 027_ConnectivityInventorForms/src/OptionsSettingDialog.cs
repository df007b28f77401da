/*
 * Stores each option dialog's choices in ExplorerApp.GlobalPreferences, exposed as static bool
 * properties grouped by dialog. Every getter calls Get with the class's CATEGORY, a key and a bool
 * third argument, and every setter calls Set straight away. No value is held in these classes, so
 * all state lives in that store. Several classes reuse the same key strings, such as "Suppressed"
 * and "IncludeChildren", and only CATEGORY keeps their entries apart. The five Suppress classes
 * match the OptionSettingDlgType values by name, and GeneralOptions holds one display flag.
 */
using System.Windows.Forms;
using Connectivity.Explorer.Framework;

namespace Connectivity.Inventor.Forms
{
	/// <summary>
	/// Holds a single flag under its own GeneralOptions category, with no link to the per-dialog
	/// classes below.
	/// </summary>
	public class GeneralOptions
	{
        const string CATEGORY = @"GeneralOptions";
        const string PROPERTY = @"UseLargeStatusIcons";

        public static bool UseLargeStatusIcons
        {
            // Each read calls Get again, so a value written through Set by any caller is what the
            // next read sees.
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, PROPERTY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, PROPERTY, value); }
        }
	}


	/// <summary>
	/// Check-in choices: the shared suppress and include keys plus KeepFilesCheckedOut and the two
	/// DWF attachment keys, which only this class and its file-close twin carry.
	/// </summary>
	public class SuppressCheckInDialog
	{
        const string CATEGORY = @"CheckInDialogOptions";
        const string SUPPRESS_SETTING = @"Suppressed";
        const string KEEP_CHECKED_OUT_SETTING = @"KeepFilesCheckedOut";
        const string INCLUDE_CHILDREN = @"IncludeChildren";
        const string INCLUDE_PARENTS = @"IncludeParents";

        const string CREATE_DWF_ATTACHMENT = @"CreateDWFAttachment";
        /// <summary>
        /// The stored key name differs from the property name ApplyToAllFiles. Renaming the
        /// property leaves the stored entry alone, but changing this string makes the property read
        /// and write a different entry from the one earlier Set calls wrote.
        /// </summary>
        const string APPLY_TO_ALL_FILES = @"CreateDWFAttachmentApplyToAllFiles";
        const string DIRECT_PARENTS_ONLY = @"DirectParentsOnly";

        /// <summary>
        /// The key string "Suppressed" appears in all five Suppress classes. CATEGORY is the only
        /// thing that separates them, so each dialog kind is suppressed independently.
        /// </summary>
        public static bool SuppressSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        public static bool KeepCheckedOutSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, KEEP_CHECKED_OUT_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, KEEP_CHECKED_OUT_SETTING, value); }
        }

        /// <summary>
        /// Get is passed true for IncludeChildren here, in the file-close check-in class and in
        /// undo check-out. The two check-out classes pass false for the same key.
        /// </summary>
        public static bool IncludeChildren
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        public static bool IncludeParents
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }


        public static bool CreateDWFAttachment
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, CREATE_DWF_ATTACHMENT, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, CREATE_DWF_ATTACHMENT, value); }
        }

        public static bool ApplyToAllFiles
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, APPLY_TO_ALL_FILES, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, APPLY_TO_ALL_FILES, value); }
        }

        public static bool DirectParentsOnly
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DIRECT_PARENTS_ONLY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DIRECT_PARENTS_ONLY, value); }
        }
	}


	/// <summary>
	/// Same keys as SuppressCheckInDialog plus DeleteWorkingCopy, all under a separate category. A
	/// check-in started by closing a file therefore keeps its own stored choices apart from a plain
	/// check-in.
	/// </summary>
	public class SuppressCheckInDialogOnFileClose
	{
        /// <summary>
        /// Must differ from the CATEGORY of SuppressCheckInDialog. If the two matched, the two
        /// dialogs would overwrite each other's identically named keys.
        /// </summary>
        const string CATEGORY = @"CheckInDialogOnFileCloseOptions";
        const string SUPPRESS_SETTING = @"Suppressed";
        const string KEEP_CHECKED_OUT_SETTING = @"KeepFilesCheckedOut";
        const string DELETE_WORKING_COPY = @"DeleteWorkingCopy";
        const string INCLUDE_CHILDREN = @"IncludeChildren";
        const string INCLUDE_PARENTS = @"IncludeParents";

        const string CREATE_DWF_ATTACHMENT = @"CreateDWFAttachment";
        const string APPLY_TO_ALL_FILES = @"CreateDWFAttachmentApplyToAllFiles";
        const string DIRECT_PARENTS_ONLY = @"DirectParentsOnly";

        public static bool SuppressSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        public static bool KeepCheckedOutSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, KEEP_CHECKED_OUT_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, KEEP_CHECKED_OUT_SETTING, value); }
        }

        /// <summary>
        /// Only this class reads or writes DeleteWorkingCopy; the plain check-in class has no
        /// matching key.
        /// </summary>
        public static bool DeleteWorkingCopy
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DELETE_WORKING_COPY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DELETE_WORKING_COPY, value); }
        }

        public static bool IncludeChildren
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        public static bool IncludeParents
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }

        public static bool CreateDWFAttachment
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, CREATE_DWF_ATTACHMENT, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, CREATE_DWF_ATTACHMENT, value); }
        }

        public static bool ApplyToAllFiles
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, APPLY_TO_ALL_FILES, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, APPLY_TO_ALL_FILES, value); }
        }
	
	/// <summary>
	/// Uses the same DirectParentsOnly key string as the four other Suppress classes, kept apart
	/// only by this class's category.
	/// </summary>
	public static bool DirectParentsOnly
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DIRECT_PARENTS_ONLY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DIRECT_PARENTS_ONLY, value); }
        }
	}


    /// <summary>
    /// Check-out choices: GetLatestVersion takes the place of the keep-checked-out and DWF keys
    /// that the check-in classes carry.
    /// </summary>
    public class SuppressCheckOutDialog
    {
        const string CATEGORY = "CheckOutDialogOptions";
        const string SUPPRESS_SETTING = "Suppressed";
        const string GET_LATEST_VERSION = "GetLatestVersion";
        const string INCLUDE_CHILDREN = "IncludeChildren";
        const string INCLUDE_PARENTS = "IncludeParents";
        const string DIRECT_PARENTS_ONLY = "DirectParentsOnly";

        public static bool SuppressSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        /// <summary>
        /// Get is passed true for GetLatestVersion here and in the file-open class, while most
        /// other flags pass false.
        /// </summary>
        public static bool GetLatestVersion
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, GET_LATEST_VERSION, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, GET_LATEST_VERSION, value); }
        }

        /// <summary>
        /// The check-in and undo check-out classes pass true for this same key; here Get is passed
        /// false.
        /// </summary>
        public static bool IncludeChildren
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        public static bool IncludeParents
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }

        public static bool DirectParentsOnly
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DIRECT_PARENTS_ONLY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DIRECT_PARENTS_ONLY, value); }
        }
    }


    /// <summary>
    /// Same five keys as SuppressCheckOutDialog under its own category, so a check-out started by
    /// opening a file uses separately stored choices.
    /// </summary>
    public class SuppressCheckOutDialogOnFileOpen
    {
        /// <summary>
        /// Must stay distinct from "CheckOutDialogOptions". Otherwise the plain check-out and
        /// open-triggered check-out would share every entry.
        /// </summary>
        const string CATEGORY = "CheckOutDialogOnFileOpenOptions";
        const string SUPPRESS_SETTING = "Suppressed";
        const string GET_LATEST_VERSION = "GetLatestVersion";
        const string INCLUDE_CHILDREN = "IncludeChildren";
        const string INCLUDE_PARENTS = "IncludeParents";
        const string DIRECT_PARENTS_ONLY = "DirectParentsOnly";

        public static bool SuppressSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        public static bool GetLatestVersion
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, GET_LATEST_VERSION, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, GET_LATEST_VERSION, value); }
        }

        public static bool IncludeChildren
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        public static bool IncludeParents
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }

        public static bool DirectParentsOnly
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DIRECT_PARENTS_ONLY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DIRECT_PARENTS_ONLY, value); }
        }
    }


    /// <summary>
    /// Undo check-out choices: ReplaceWorkingCopy replaces the keys specific to check-in and
    /// check-out, and the suppress, include and direct-parents keys match the other classes.
    /// </summary>
    public class SuppressUndoCheckOutDialog
    {
        const string CATEGORY = "UndoCheckOutDialogOptions";
        const string SUPPRESS_SETTING = "Suppressed";
        const string REPLACE_WORKING_COPY = "ReplaceWorkingCopy";
        const string INCLUDE_CHILDREN = "IncludeChildren";
        const string INCLUDE_PARENTS = "IncludeParents";
        const string DIRECT_PARENTS_ONLY = "DirectParentsOnly";

        public static bool SuppressSetting
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        /// <summary>
        /// Get is passed true here, one of the few flags in this file besides IncludeChildren and
        /// GetLatestVersion to pass true.
        /// </summary>
        public static bool ReplaceWorkingCopy
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, REPLACE_WORKING_COPY, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, REPLACE_WORKING_COPY, value); }
        }

        /// <summary>
        /// Like the check-in classes, undo check-out passes true for IncludeChildren, whereas both
        /// check-out classes pass false.
        /// </summary>
        public static bool IncludeChildren
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, true); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        public static bool IncludeParents
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }
        public static bool DirectParentsOnly
        {
            get { return ExplorerApp.GlobalPreferences.Get(CATEGORY, DIRECT_PARENTS_ONLY, false); }
            set { ExplorerApp.GlobalPreferences.Set(CATEGORY, DIRECT_PARENTS_ONLY, value); }
        }
    }
}
