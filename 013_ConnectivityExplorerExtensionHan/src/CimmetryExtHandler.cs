/*
 * Routes extension-handler requests for this viewer integration: default command handlers are
 * delegated to a new DefaultExtHandler, and only the "document.viewlauncher" command gets a
 * handler of its own.
 */
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Common;

namespace Connectivity.Explorer.ExtensionHandlerCimmetry
{
    public class CimmetryExtHandler :IExtHandler
    {
        #region IExtHandler Members

        public CimmetryExtHandler()
        {
        }
       
        public object GetDefaultCommandHandler(string command)
        {
            IExtHandler extHandler = new DefaultExtHandler();
            return extHandler.GetDefaultCommandHandler(command);
        }

        /// <summary>
        /// The result depends on the command string alone, and the match is exact and
        /// case-sensitive. The filename and fileClass arguments are not read, and any other command
        /// returns null.
        /// </summary>
        public object GetCommandHandler(string command, string filename, string fileClass)
        {
            switch (command)
            {
                case "document.viewlauncher":
                    return new ViewLauncherExtHandler();
            }
            return null;
        }    
        #endregion
    }

}
