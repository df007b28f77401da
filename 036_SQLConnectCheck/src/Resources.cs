/*
 * Serves the program's message strings by key from the embedded resource set
 * "SQLConnectCheck.Resources" through one ResourceManager, made on first use and reused afterward.
 * Each message property looks up its key in the culture held in Culture; when Culture is null, the
 * manager uses the current UI culture.
 */
using System.Globalization;
using System.Resources;

namespace SQLConnectCheck
{
    /// <summary>
    /// The program's messages, read from Resources.resx.
    /// </summary>
    internal class Resources
    {
        private static ResourceManager resourceMan;

        /// <summary>
        /// The constructor is private, so the class is used only through its static members.
        /// </summary>
        private Resources()
        {
        }

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("SQLConnectCheck.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string InvalidCommandlineSyntax
        {
            // GetString returns null when the key is not in the resources, so callers can get a
            // null message.
            get { return ResourceManager.GetString("InvalidCommandlineSyntax", Culture); }
        }

        internal static string ServerNameIsRequired
        {
            get { return ResourceManager.GetString("ServerNameIsRequired", Culture); }
        }

        internal static string UserNameIsRequired
        {
            get { return ResourceManager.GetString("UserNameIsRequired", Culture); }
        }

        internal static string UserNotSA
        {
            get { return ResourceManager.GetString("UserNotSA", Culture); }
        }

        internal static string FailedToWriteToOutputFiles
        {
            get { return ResourceManager.GetString("FailedToWriteToOutputFiles", Culture); }
        }

        internal static string OriginalException
        {
            get { return ResourceManager.GetString("OriginalException", Culture); }
        }
    }
}
