using System.Windows.Forms;

using Connectivity.Explorer.Framework;


namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Contains load/save access to the suppress check out dialog setting and for all of the check out 
    /// dialog preferences.
    /// </summary>
    public class SuppressCheckOutDialogOnFileOpen
    {
        /// <summary>
        /// Separate category from "CheckOutDialogOptions"; the key names repeat but the stored
        /// values are independent.
        /// </summary>
        private const string CATEGORY = "CheckOutDialogOnFileOpenOptions";
        private const string SUPPRESS_SETTING = "Suppressed";
        private const string GET_LATEST_VERSION = "GetLatestVersion";
        private const string INCLUDE_CHILDREN = "IncludeChildren";
        private const string INCLUDE_PARENTS = "IncludeParents";

        /// <summary>
        /// Gets or sets whether the dialog is suppressed.
        /// When it is suppressed, it will close and the option to show it is disabled.
        /// </summary>
        static public bool SuppressSetting
        {
            // The on-open check-out dialog is shown by default.
            get { return GlobalPreferences.Get(CATEGORY, SUPPRESS_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, SUPPRESS_SETTING, value); }
        }

        /// <summary>
        /// Gets or sets bool if the latest file version should be retrieved with a check out.
        /// </summary>
        static public bool GetLatestVersion
        {
            get { return GlobalPreferences.Get(CATEGORY, GET_LATEST_VERSION, false); }
            set { GlobalPreferences.Set(CATEGORY, GET_LATEST_VERSION, value); }
        }

        /// <summary>
        /// Gets or sets bool if child files should be included in the check out.
        /// </summary>
        static public bool IncludeChildren
        {
            // Default is false here, unlike the plain check-out dialog's true, so opening a file
            // checks out only that file until the user changes it.
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_CHILDREN, false); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_CHILDREN, value); }
        }

        /// <summary>
        /// Gets or sets bool if parent files should be included in the check out.
        /// </summary>
        static public bool IncludeParents
        {
            get { return GlobalPreferences.Get(CATEGORY, INCLUDE_PARENTS, false); }
            set { GlobalPreferences.Set(CATEGORY, INCLUDE_PARENTS, value); }
        }
    }
}
