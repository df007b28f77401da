/*
 * Read-only wrapper that exposes the file id and path of one CompFilePath record from the
 * component service.
 */
using Connectivity.Services.Component;
using ComponentServiceProxy = Connectivity.Proxies.Component.ComponentServiceProxy;

namespace Connectivity.Services.Component
{
   public class FilePath
   {
      private      ComponentServiceProxy.CompFilePath m_serverState;
      public FilePath(ComponentServiceProxy.CompFilePath serverState)
      {
         m_serverState = serverState;
      }

      public       long         FileId      { get { return m_serverState.FileId;   } }
      public       string       Path        { get { return m_serverState.Path;     } }
   };// class FilePath
};// Connectivity.Services.Component
