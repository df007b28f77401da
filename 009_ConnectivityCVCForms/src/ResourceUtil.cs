using System.Text;
using System.Windows.Forms;

using System.Reflection;
using System.Resources;


namespace Connectivity.CVC.Forms
{
    public class ResourceUtil
    {
        #region Member Variables

        /// <summary>
        /// Resolves "Connectivity.CVC.Forms.Resource" from the executing assembly; renaming the
        /// resource file or moving it to another assembly makes every lookup return null.
        /// </summary>
        static private ResourceManager m_resources = new ResourceManager(
            "Connectivity.CVC.Forms.Resource", System.Reflection.Assembly.GetExecutingAssembly());

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the resource manager.
        /// </summary>
        static public ResourceManager Resource()
        {
            return m_resources;
        }

        /// <summary>
        /// Gets a resource string.
        /// </summary>
        /// <param name="resourceName">the resource name</param>
        /// <returns>the string value</returns>
        static public string GetString(string resourceName)
        {
            // ResourceManager.GetString uses the current UI culture and returns null when the name
            // is not found.
            string stringValue = m_resources.GetString(resourceName);
            if (stringValue == null)
            {
                // A missing string is replaced by its name alone, so a String.Format call with
                // any number of arguments still succeeds and shows the name; for example "Title"
                // with "a" becomes "Title".
                stringValue = resourceName;
            }

            return stringValue;
        }

        #endregion
    }
}
