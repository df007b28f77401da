/*
 * Implements IResourcehandler for document files by delegating to the Files data-access class.
 * GetResources turns file iterations into Resource records. The other three methods forward
 * queries about iterations missing from a site, and marking an iteration as present, straight to
 * Files.
 */
using System.Collections;
using System.Collections.Generic;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Document.DataAccess;
namespace Connectivity.Document.Services
{
    public class ResourceHandlerDocument : IResourcehandler
    {
        public List<Resource> GetResources(List<long> iters)
        {
            List<Resource> resources = new List<Resource>();
            ArrayList files = Files.GetFilesByIds(iters.ToArray());
            Resource r;
            // foreach casts each ArrayList element to Objects.File, so the list returned by
            // GetFilesByIds must hold only File objects.
            foreach(Objects.File f in files)
            {
                // GetExtension keeps the leading dot, so a file name such as "part.txt" gives
                // ".txt".
                r = new Resource(f.MasterId, f.FileIterationId, f.IterationNumber, System.IO.Path.GetExtension(f.FileName), f.CheckinDate, f.Checksum);
                resources.Add(r);
            }
            return resources;
        }

        public List<long> GetNonlocalResourceIDs(string server)
        {
            return DataAccess.Files.GetFilesNotOnSite(server);
        }

        public ResourceSummary GetNonlocalResourceSummary(string server)
        {
            return DataAccess.Files.SummarizeFilesNotOnSite(server);
        }

        public void MarkLocalResource(long iter, int checksum)
        {
            // The current site name comes from Sites.GetSiteName on every call; it is not taken as
            // a parameter.
            DataAccess.Files.MarkFileOnSite(Connectivity.Core.DataAccess.Sites.GetSiteName(), iter, checksum);
        }

    }
}
