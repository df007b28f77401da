using System.Text;
using System.Reflection;
using System.Resources;
using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Document
{
    public class ResourceUtil
    {
        private static ResourceManager m_resources = new ResourceManager("Connectivity.Proxies.Document.Strings", Assembly.GetExecutingAssembly()); 

        public static ResourceManager Resource()
        {
            return m_resources;
        }

        public static string GetString(string resourceName)
        {
            string resource = m_resources.GetString(resourceName);
            if (resource == null)
            {
                // A missing resource falls back to its own name, so String.Format with any
                // number of arguments still shows which key was involved.
                resource = resourceName;
            }
            return resource;
        }
    }
}
