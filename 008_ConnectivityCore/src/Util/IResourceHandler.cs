using System.Collections.Generic;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// Interface to be implemented by objects responsibile for 
    /// resource retrieval. (file parts, xml data, etc.)
    /// </summary>
    public interface IResourcehandler
    {
        /// <summary>
        /// Factory method for retrieving resources.
        /// </summary>
        /// <param name="IterationID"></param>
        /// <returns></returns>
        List<Resource> GetResources(List<long> IterationID);

        /// <summary>
        /// Used to find out what resource ids represent non-local server provisioned resources.
        /// </summary>
        /// <param name="server">The server name.</param>
        /// <returns></returns>
        List<long> GetNonlocalResourceIDs(string server);

        /// <summary>
        /// Gets a summary of the resources that live on a server other than the server that's
        /// asking for the summary.
        /// </summary>
        /// <param name="server"></param>
        /// <returns></returns>
        ResourceSummary GetNonlocalResourceSummary(string server);

        /// <summary>
        /// Tells the service that resource related to an iteration id should be converted to a local resource.
        /// </summary>
        /// <param name="iterid"></param>
        /// <param name="checksum"></param>
        void MarkLocalResource(long iterid, int checksum);
    }
}
