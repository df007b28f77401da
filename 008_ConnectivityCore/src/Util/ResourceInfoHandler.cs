/*
 * Fans resource queries out to a list of handler objects that the static constructor creates once
 * from type names in ResourceConfig. Lookups merge the handlers' results in configured order,
 * while marking applies to every handler.
 */
namespace Connectivity.Core.Util
{
    using System;
    using System.Collections.Generic;

    using Connectivity.Core.Objects;
    using Connectivity.Core.Exceptions;

    public class ResourceInfoHandler
    {
        static List<IResourcehandler> resourcehandlers;

        static ResourceInfoHandler()
        {
            resourcehandlers = new List<IResourcehandler>();
            foreach (string s in ResourceConfig.Instance().ResourceHandlers)
            {
                // Passing true makes an unresolvable name throw, which fails the type initializer,
                // so every later use of this class throws TypeInitializationException. Each
                // handler type needs a public parameterless constructor.
                IResourcehandler rih = (IResourcehandler)Activator.CreateInstance(Type.GetType(s, true));
                resourcehandlers.Add(rih);
            }
        }

        //-----------------------------------
        // Methods
        //-----------------------------------

        public static List<Resource> GetResources(List<long> iters)
        {
            List<Resource> returnList = new List<Resource>();
            foreach (IResourcehandler rih in resourcehandlers)
            {
                returnList.AddRange(rih.GetResources(iters));
                // Stops once the result count equals the requested count. Example: for 3 ids, if
                // the first handler returns 2 and the second returns 1, the third is never asked.
                // Only counts are compared, not which ids matched.
                if (iters.Count == returnList.Count)
                {
                    break;
                }
            }
            return returnList;
        }

        public static List<long> GetNonlocalResourceIDs(string server)
        {
            List<long> fileIters = new List<long>();

            foreach (IResourcehandler rih in resourcehandlers)
            {
                fileIters.AddRange(rih.GetNonlocalResourceIDs(server));
            }

            return fileIters;
        }

        //---------------------------------
        public static ResourceSummary GetNonlocalResourceSummary(string server)
        {
            ResourceSummary resultsSummary = new ResourceSummary();

            foreach (IResourcehandler rih in resourcehandlers)
            {
                // AddSummary returns the combined summary, so the result must be reassigned to
                // accumulate across handlers.
                resultsSummary = resultsSummary.AddSummary(rih.GetNonlocalResourceSummary(server));
            }

            return resultsSummary;
        }

        //---------------------------------
        public static void MarkLocalResource(long iter, int checksum)
        {
            foreach (IResourcehandler rih in resourcehandlers)
            {
                // Every handler receives the mark, with no early stop.
                rih.MarkLocalResource(iter, checksum);
            }
        }

        //---------------------------------
    }
}
