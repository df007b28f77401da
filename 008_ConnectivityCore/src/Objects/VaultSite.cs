/*
 * Describes one vault as hosted at one site: its server, database, file store root, active flag
 * and last replication time, all fixed at construction. It also serves as an IResourceCtx,
 * exposing Server, RootPath and VaultGuid through explicit interface members. The Replicator
 * relies on this when it passes a VaultSite to ReplicateResource to locate resources on disk.
 */
using System;

namespace Connectivity.Core.Objects
{
	public class VaultSite: IResourceCtx
	{
		public readonly DateTime LastReplication;
		public readonly string   Server;
		public readonly Guid     VaultGuid;
		public readonly string   DatabaseName;
		public readonly string   RootPath;
		public readonly bool     Active;

		public VaultSite(string  server,
                       Guid    vaultguid, 
                       string  databasename, 
                       DateTime lastreplication,
                       string  fspath,
                       bool    active)
		{
			Server         = server;
			VaultGuid      = vaultguid;
			DatabaseName   = databasename;
			LastReplication = lastreplication;
			// The fspath argument becomes RootPath, the root the IResourceCtx view reports.
			RootPath       = fspath;
			Active         = active;
		}

        #region IResourceCtx Members

        string IResourceCtx.Server
        {
            get { return Server; }
        }

        string IResourceCtx.RootPath
        {
            get { return RootPath; }
        }

        Guid IResourceCtx.Guid
        {
            get { return VaultGuid; }
        }

        #endregion
    }
}
