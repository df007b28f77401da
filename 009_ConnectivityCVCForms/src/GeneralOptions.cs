using System.Windows.Forms;



using Connectivity.Explorer.Framework;


namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Thin static wrapper so the settings classes in this namespace read and write through
    /// ExplorerApp.GlobalPreferences without naming it; every value here is a boolean keyed by
    /// category plus preference name.
    /// </summary>
    static internal class GlobalPreferences
    {
        /// <summary>
        ///  Gets a preference boolean value.
        /// </summary>
        /// <param name="categoryName">the parent category name for the option</param>
        /// <param name="prefName">the preference name</param>
        /// <param name="defaultValue">the default value to return if the option doesnt yet exist</param>
        /// <returns>the preference value (true or false)</returns>
        static public bool Get(string categoryName, string prefName, bool defaultValue)
        {
            // The default is returned only while the option has never been stored; once Set has
            // run, the stored value wins even if the default later changes.
            return ExplorerApp.GlobalPreferences.Get(categoryName, prefName, defaultValue);
        }

        /// <summary>
        /// Sets a preference boolean value
        /// </summary>
        /// <param name="categoryName">the parent category name of the option</param>
        /// <param name="prefName">the preference name</param>
        /// <param name="prefValue">the preference value (true or false)</param>
        static public void Set(string categoryName, string prefName, bool prefValue)
        {
            ExplorerApp.GlobalPreferences.Set(categoryName, prefName, prefValue);
        }
    }

    /// <summary>
    /// Contains load/save access for general option settings.
    /// </summary>
    public class GeneralOptions
    {
        /// <summary>
        /// Category and property strings are persisted keys; renaming either makes previously saved
        /// choices unreachable and falls back to the default.
        /// </summary>
        private const string CATEGORY = "GeneralOptions";
        private const string PROPERTY = "UseLargeStatusIcons";

        /// <summary>
        /// Gets or Sets whether to use large status icons in file dialogs.
        /// </summary>
        static public bool UseLargeStatusIcons
        {
            // Defaults to small icons until the user turns large icons on.
            get { return GlobalPreferences.Get(CATEGORY, PROPERTY, false); }
            set { GlobalPreferences.Set(CATEGORY, PROPERTY, value); }
        }
    }
}
