using System.Windows.Forms;

using Connectivity.Explorer.Framework;


namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Contains load/save access to the suppress undo check out dialog setting and for all of the undo check out 
    /// dialog preferences.
    /// </summary>
    public class SuppressUndoCheckOutDialog
    {
        /// <summary>
        /// Persisted category for the undo check-out dialog; renaming it or its keys loses the
        /// stored choices.
        /// </summary>
        private const string CATEGORY = "UndoCheckOutDialogOptions";
        private const string SUPPRESS_SETTING = "Suppressed";
        private const string REPLACE_WORKING_COPY = "ReplaceWorkingCopy";
        private const string INCLUDE_CHILDREN = "IncludeChildren";
        private const string INCLUDE_PARENTS = "IncludeParents";

        /// <summary>
        /// Gets or sets whether the dialog is suppressed.
        /// When it is suppressed, it will close and the option to show it is disabled.
        /// </summary>
        static public bool SuppressSetting
        {
            // The undo check-out dialog is shown by default.
            get { return GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        /// <summary>
        /// Gets or sets bool if the latest file version is replaced in the working folder when undo check out is performed.
        /// </summary>
        static public bool ReplaceWorkingCopy
        {
            // Off by default, so undo check-out leaves the working copy in place unless the user
            // has chosen to replace it.
            get { return GlobalPreferences.Get(CATEGORY, REPLACE_WORKING_COPY, false); }
            set { GlobalPreferences.Set(CATEGORY, REPLACE_WORKING_COPY, value); }
        }

        /// <summary>
        /// Gets or sets bool if child files should be included in the undo check out.
        /// </summary>
        static public bool IncludeChildren
        {
            // Both related-file options default to false for undo check-out.
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, false); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        /// <summary>
        /// Gets or sets bool if parent files should be included in the undo check out.
        /// </summary>
        static public bool IncludeParents
        {
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }
    }
}
