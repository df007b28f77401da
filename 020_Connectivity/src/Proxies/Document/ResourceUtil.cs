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
                // A missing resource falls back to its own name plus placeholders {0} to {9}, so
                // String.Format with up to ten arguments still shows which key and values were
                // involved.
                resource = resourceName + ":{0} {1} {2} {3} {4} {5} {6} {7} {8} {9}";
            }
            return resource;
        }
    }
}
