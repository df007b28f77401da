using System;
using System.Text;
using System.Resources;
using System.Reflection;

using Connectivity.Explorer.Framework;

namespace Connectivity.Inventor.Forms
{
    public class ResourceUtil
    {
        /// <summary>
        /// Looks up the Resource table embedded in this assembly. The base name must match the
        /// namespace-qualified resource name, or every lookup misses.
        /// </summary>
        private static ResourceManager m_resources = new ResourceManager("Connectivity.Inventor.Forms.Resource", Assembly.GetExecutingAssembly());

        public static ResourceManager Resource()
        {
            return m_resources;
        }

        public static String GetString(String resourceName)
        {
            // The lookup uses the current UI culture and falls back to neutral resources.
            String ret = m_resources.GetString(resourceName);

            if (ret == null)
            {
                // A missing name never yields null. The key comes back without placeholders, so a
                // String.Format call with any number of arguments still succeeds and shows the key,
                // for example "Foo" when two arguments are passed.
                ret = resourceName;
            }
            return ret;
        }
    }
}
