/*
 * Holds one site registry entry in readonly fields that are set only by the constructor, so a Site
 * cannot change after it is built.
 */
using System;

using Exceptions = Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Used internally to Manage the SiteRegistry.
    /// </summary>
    public class Site
    {
        public readonly long SiteId;
        public readonly string Description;
        public readonly string Server;					
        public readonly string SiteUser;					
        public readonly string PublicKey;					
        public readonly long Port;					
        public readonly bool Active;

        /// <summary>
        /// The parameters run server, description, public key, site user, which differs from the
        /// field order, so callers must pass positional arguments in exactly this order.
        /// </summary>
        public Site(long siteid, String server, String desc, String publickey, String siteuser, long port, bool bactive)
        {
            SiteId = siteid;
            Server = server;
            Description = desc;
            PublicKey = publickey;
            SiteUser = siteuser;
            Port = port;
            Active = bactive;
        }


    }
}
