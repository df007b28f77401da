/*
 * Looks up a BOM component's display name by opening the file through the Apprentice wrapper and
 * reading DocDisplayName. Any exception while opening or reading makes the method return null.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Connectivity.Common.Utils;
using Inventor;
using Apprentice = Connectivity.Explorer.ExtensionHandlerInventor.Apprentice;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public class BomBuilderExtensionHandler : IBomBuilderExtensionHandler
    {
        public BomBuilderExtensionHandler()
        {
        }

        /// <summary>
        /// Gets the name of the Bom Component..
        /// </summary>
        /// <param name="fileName">Name of the component.</param>
        /// <returns></returns>
        public string GetComponentName(string fileName, bool internalPart)
        {
            string adapterComponentName = null;

            // The using block disposes the Apprentice instance on every path, including the early
            // return from the catch.
            using (Apprentice app = new Apprentice())
            {
                try
                {
                    app.OpenDoc(fileName);

                    // If no document file name is set after opening, the name stays null and
                    // CloseDoc is not called.
                    if (app.DocFileName != null)
                    {
                        adapterComponentName = app.DocDisplayName;

                        // clean up...
                        app.CloseDoc();
                    }
                }
                catch
                {
                    return null;
                }
            }
            return adapterComponentName;
        }
    }
}
