/*
 * Maps a command name and file to the handler object that serves it, or to null when no handler
 * applies. GetCommandHandler first reads the version from an Apprentice once per instance and
 * keeps it in two fields, so later calls reuse it. It then switches on the command. Copy, rename
 * and pack-and-go are offered only from a minimum version, and batch plotting chooses a print
 * handler by file extension. Any other command, including one given to GetDefaultCommandHandler,
 * goes to a DefaultExtHandler.
 */
using System;

using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	public class InventorExtHandler : IExtHandler
    {

        #region Member Vars
        /// <summary>
        /// Set once by GetCommandHandler from Apprentice.InventorVersion and compared against the
        /// thresholds in the switch; it is only meaningful when m_inventorVersionInitialized is
        /// true.
        /// </summary>
        private long m_inventorVersion;
        /// <summary>
        /// Stays false when the Apprentice lookup throws, so the next call to GetCommandHandler
        /// tries the lookup again.
        /// </summary>
        private bool m_inventorVersionInitialized;
        #endregion

        public InventorExtHandler()
		{

        }

        #region IExtHandler Members

        /// <summary>
        /// A new DefaultExtHandler is created on every call, and the answer depends only on the
        /// command string.
        /// </summary>
        public object GetDefaultCommandHandler(string command)
        {

            IExtHandler genericHandler = new DefaultExtHandler();
            return genericHandler.GetDefaultCommandHandler(command);

        }

        /// <summary>
        /// Gets the command handler
        /// </summary>
        /// <returns>a command handler instance or null</returns>
        public object GetCommandHandler(string command, string filename, string fileClass)
        {
            // If the version cannot be read, the method returns null for every command, even ones
            // such as document.view that do not check the version.
            try
            {
                if (!m_inventorVersionInitialized)
                {
                    using (Apprentice apprentice = new Apprentice())
                    {
                        m_inventorVersion = apprentice.InventorVersion;
                    }
                    // The flag is set after the using block has disposed the Apprentice, and only
                    // when the read succeeded.
                    m_inventorVersionInitialized = true;
                }
            }
            catch (Exception)
            {
                return null;
            }

            switch (command)
            {
                // If the stored version is below 9, the break leaves the switch and the method
                // returns null. Pack-and-go uses 8 as its threshold.
                case "document.copy":
                {
                    if (m_inventorVersion >= 9)
                        return new CopyExtensionHandler();
                    break;
                }
                case "document.rename":   
                {
                    if (m_inventorVersion >= 9)
                        return new RenameExtensionHandler();
                    break;    
                }
                case "document.packandgo":
                {
                    if (m_inventorVersion >= 8)
                        return new PackAndGoExtensionHandler();
                    break;
                }
                case "document.view":
                    return new ViewExtensionHandler();
                case "document.viewlauncher":
                    return new ViewLauncherExtHandler();

                case "document.bombuilder":
                    return new BomBuilderExtensionHandler();

                case "document.commandvalidator":
                    return new CommandValidatorExtensionHandler();

                case "document.move":
                    return new MoveExtensionHandler();

                case "document.replace":
                    return new ReplaceExtensionHandler();

                case "document.edit":
                    return new EditExtensionHandler();

                case "document.propertyupdate":
                    return new PropertyUpdateExtensionHandler();

                case "document.fileclass":
                    return new FileClassExtensionHandler();

                case "document.batchplot":
                    // Extensions are compared ignoring case, so ".IDW" and ".idw" give the same
                    // handler. Only .dwg needs a second Apprentice, which checks whether the file
                    // is an Inventor DWG.
                    System.IO.FileInfo fi = new System.IO.FileInfo(filename);
                    if (string.Compare(fi.Extension, ".idw", true) == 0)
                        return new InventorDrawingPrintHandler();
                    
                    else if (string.Compare(fi.Extension, ".ipn", true) == 0 )
                        return new InventorPresentationPrintHandler();
                    
                    else if (string.Compare(fi.Extension, ".dwg", true) == 0)
                    {
                        try 
                        {
                            using (Apprentice apprentice = new Apprentice())
                            {                                
                                // The cast to object lets the conditional mix a handler with null.
                                // A DWG that fails the check gets null, not the default print
                                // handler.
                                return apprentice.IsInventorDWG(filename) ? (object)new InventorDrawingPrintHandler() : null;
                            }
                        }
                        catch
                        {
                            // Any failure while opening or checking the DWG results in no handler
                            // rather than an exception.
                            return null;
                        }
                    }   
                    else
                        return new InventorDefaultPrintHandler();
                      
            }
            
            // Reached by any unknown command and by the version-gated cases that fall below their
            // threshold.
            return null;

        }
        #endregion
    }
}
