/* IMPORTS*/

using System;
using System.IO;
using System.Security.Cryptography;
using System.Collections.Generic;
using System.Web.Services;
using System.Web.Services.Protocols;
using Connectivity.Proxies.Utils;
using Connectivity.Core.WorkflowDef;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Core.Database;
using Connectivity.Core.Security;
using Connectivity.Core.DataAccess;
using System.Diagnostics;
using Connectivity.Core.Services;

namespace Connectivity.Core.Replication
{
    #region Replicator (public)

    /// <summary>
    /// Validates the stored files of one vault against their recorded checksums and, unless
    /// validating only, downloads bad or missing ones from other sites.
    /// </summary>
    public class Replicator : IDisposable
    {
        /// <summary>
        /// Random data plus its signature, sent to prove this site's identity when signing in.
        /// </summary>
        private struct SiteSignature
        {
            public byte[] data;
            public byte[] signature;
        };

        // this context is used for downloading from all sites except the local site.
        private SecurityContext remoteSecCtxt;

        /// <summary>
        /// Keyed by server name, so a server listed twice in the site table makes Add throw in the
        /// constructor.
        /// </summary>
        private Dictionary<string, Site> CurrentSites;
        private CryptoExchange Cryptographer;
        private ReplicationOptions Options;

        // This replication object is either validation only or replication.
        public Replicator(ReplicationOptions options)
        {
            // Options is a flags value; Validation and AllowOrphans are tested separately below.
            Options = options;

            // get the set of sites and create an in memory map for checking site names
            using (Transaction trans = new Transaction(TransactionReqs.RequiresNone,
                DatabaseReqs.RequiresSystem))
            {
                CurrentSites = new Dictionary<string, Site>();
                // The site map and cryptographer are built once per instance; sites added later
                // are not seen by it.
                foreach (Site site in Sites.GetAllSites())
                {
                    CurrentSites.Add(site.Server, site);
                }
                Cryptographer = Sites.CreateSiteCryptographer();
            }
        }

        public void Dispose()
        {}

        /// <summary>
        /// Validation means report only: nothing is downloaded and the last replication time is not
        /// updated.
        /// </summary>
        public bool ValidateOnly { get { return (Options & ReplicationOptions.Validation) > 0;}}
        /// <summary>
        /// When set, a resource that cannot be replicated is logged and skipped instead of aborting
        /// the vault.
        /// </summary>
        public bool OrphansAllowed { get { return (Options & ReplicationOptions.AllowOrphans) > 0; } }
        #region core routine
        internal static TraceSwitch TraceSwitch = new TraceSwitch(
            "ReplicationResourceTraceSwitch",
            "Control tracing of Replication log messages");

        // one vault at a time is processed
        public void ReplicateVault(Guid vaultguid)
        {
            Trace.WriteLineIf(TraceSwitch.TraceVerbose, string.Format("Started Replicate Vault at {0}", DateTime.Now));
            try
            {
                // The vault entry for this site supplies the root path and guid used as the
                // resource context.
                VaultSite vaultSite = Sites.GetVaultSite(Sites.GetSiteName(), vaultguid);

                // Runs the whole pass as this site's own signed-in principal; it is released in
                // the finally below.
                SystemPrincipal prin = SystemPrincipal.Assign(SignIntoLocalSite(vaultSite.VaultGuid));
                try
                {
                    using (Transaction tr = new Transaction(TransactionReqs.RequiresNone,
                        DatabaseReqs.RequiresVault))
                    {
                        // locate all non-local resources
                        // Default database timeout is 30 seconds, so select the resources in chunks.
                        List<long> resourceIDs =
                            ResourceInfoHandler.GetNonlocalResourceIDs(Sites.GetSiteName());

                        // The count logged here is the number of resources, not of blocks.
                        Trace.WriteLineIf(TraceSwitch.TraceVerbose, string.Format("Vault {0}, at Site {1} is replicating {2} number of iterations",
                            vaultSite.DatabaseName, vaultSite.Server, resourceIDs.Count));

                        // Resource details are fetched 100 ids per query so that no single query
                        // runs up against the database timeout. For 250 ids the blocks are 0-99,
                        // 100-199 and 200-249.
                        for (int i = 0; i < resourceIDs.Count; i += 100)
                        {
                            // Clamps the last block so GetRange never reads past the end of the
                            // list.
                            int blockEnd = Math.Min(i + 100, resourceIDs.Count);

                            List<Resource> resources = ResourceInfoHandler.GetResources(resourceIDs.GetRange(i, blockEnd - i));
                            foreach (Resource resource in resources)
                            {
                                ReplicateResource(vaultSite, resource);
                            }
                        }
                    }
                    // Set only after every resource has been processed without an exception, so a
                    // pass that throws leaves the old time in place.
                    if (!ValidateOnly)
                    {
                        Sites.SetVaultSiteLastReplication(vaultguid);
                    }
                }
                finally
                {
                    prin.Dispose();
                }
            }
            finally
            {
                Trace.WriteLineIf(TraceSwitch.TraceVerbose, string.Format("Finished Replicate Vault at {0}", DateTime.Now));
            }
        }

        /// <summary>
        /// Calculates the checksum of a resource in the file store
        /// </summary>
        /// <returns>the checksum, or -1 if the resource does not exist</returns>
        public int GetChecksumFromFilestore(IResourceCtx resContext, Resource res)
        {
            int checksum;
            // A missing file gives -1, which never matches a real stored checksum because -1 means
            // not available.
            if (ResourceStore.ResourceExists(resContext, res))
            {
                using (Stream filestream = ResourceStore.GetResourceStream(resContext, res))
                {
                    checksum = Utilities.CalcCRC32(filestream);
                }
            }
            else
            {
                return -1;
            }
            return checksum;
        }


        /// <summary>
        /// Either throws with the code and the failed sites, or only logs when orphans are allowed;
        /// callers return false after it in case it does not throw.
        /// </summary>
        private void OnReplicateFailure(System.Enum code, Resource res, List<string> arguments)
        {
            Trace.WriteLineIf(TraceSwitch.TraceError,
                string.Format("Replication could not replicate resource id: {0} version id: {1}. Replication has tried all available sites.\r\n",
                    res.ResourceId, res.VersionId));

            if (OrphansAllowed)
            {
                Trace.WriteLineIf(TraceSwitch.TraceError, "Replication continuing because orphans were allowed for this call.\r\n");
            }
            else
            {
                throw new Core.Exceptions.EncodableException(code, arguments.ToArray());
            }
        }

        /// <summary>
        /// Validates a single resource and, unless validating only, replicates it from another site
        /// </summary>
        /// <returns>true if resource is valid</returns>
        public bool ReplicateResource(IResourceCtx resContext, Resource res)
        {
            // First see if we already have the resource locally, just check the checksum
            int checksum;
            try
            {
                checksum = GetChecksumFromFilestore(resContext, res);
                // A stored checksum of -1 means unknown, so the file is re-downloaded even if it
                // exists.
                if (res.Checksum != -1 && checksum == res.Checksum)
                {
                    // Records that the resource is present here, along with its verified checksum.
                    ResourceInfoHandler.MarkLocalResource(res.VersionId, checksum);
                    return true;
                }
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(TraceSwitch.TraceError, string.Format("Validation error: {0}", e.Message));
                OnReplicateFailure(Exceptions.CoreErrCodes.IOError, res,
                    new List<string>(new string[] { e.Message }));
                return false;
            }

            // At this point either:
            // - the resource is missing
            // - the checksum doesn't match
            // - the checksum is not available
            // either way, if we are doing validate, we can exit now.
            // If we are replicating, we need to download it from another site.

            if (ValidateOnly)
            {
                return false;
            }

            // Get the list of sites to download from.
            Random rnd = new Random();
            // Sites that hold this version; the list is consumed as sites fail.
            List<string> sites = ResourceStore.GetIterSites(res.VersionId);
            List<string> failedSites = new List<string>();

            // No site has a copy, so the metadata refers to a file that exists nowhere.
            if (sites.Count == 0)
            {
                OnReplicateFailure(Exceptions.CoreErrCodes.OrphanedMetaData, res, failedSites);
                return false;
            }

            // Sites.Count must be > 0.
            // Loop until all sites are attempted
            do
            {
                int remoteIndex;
                // Reuses the sign-in from the previous resource when its host is among this
                // resource's sites, which saves a sign-in per file.
                if (remoteSecCtxt != null)
                {
                    remoteIndex = sites.IndexOf(remoteSecCtxt.RemoteHost);
                }
                else
                {
                    // remoteIndex = -1 implies start fresh with a new site
                    remoteIndex = -1;
                }

                // Select a new site and download the resource
                try
                {
                    if (remoteIndex == -1)
                    {
                        // A random starting site spreads downloads across the sites.
                        remoteIndex = rnd.Next(0, sites.Count);
                        remoteSecCtxt = SignIntoSite(resContext.Guid, sites[remoteIndex]);
                    }

                    string downloadToPath = Path.GetDirectoryName(ResourceStore.GetAbsoluteResourcePath(resContext, res));
                    string fileName = Path.GetFileName(ResourceStore.GetAbsoluteResourcePath(resContext, res));

                    using (SystemPrincipal.Assign())
                    {
                        Trace.WriteLineIf(TraceSwitch.TraceInfo, string.Format("Replicating resource id: {0} version id: {1} From Site {2}.\r\n", res.ResourceId, res.VersionId, sites[remoteIndex]));
                        // Downloaded under the system principal, using the ticket from the remote
                        // sign-in.
                        DownloadResource(remoteSecCtxt, res, downloadToPath, resContext.RootPath, fileName);
                    }

                    // Validate against checksum
                    checksum = GetChecksumFromFilestore(resContext, res);
                    // After download the file must exist and, when a checksum is recorded, match
                    // res.Checksum.
                    if (checksum == -1 || (res.Checksum != -1 && checksum != res.Checksum))
                    {
                        throw new Exception(String.Format(
                            ResourceUtil.GetString("Replicator"),
                            "Checksum failed"));
                    }
                    ResourceInfoHandler.MarkLocalResource(res.VersionId, checksum);
                    return true;
                }
                catch (Exception e)
                {
                    Trace.WriteLineIf(TraceSwitch.TraceInfo,
                        new Exception("Failed to Replicate above resource. Trying next site if available.\r\n",
                        e));
                    // The failed site is dropped and the context cleared so the next pass signs
                    // into a different random site. Each site is tried at most once.
                    failedSites.Add(sites[remoteIndex]);
                    sites.RemoveAt(remoteIndex);
                    remoteSecCtxt = null;
                }
            } while (sites.Count > 0);
            // Reached only after every listed site has failed.
            OnReplicateFailure(Exceptions.CoreErrCodes.CouldNotReplicate, res, failedSites);
            return false;
        }
        #endregion core routine

        #region helper methods

        // check if sender is using MTOM
        private static void CheckForMTom(SiteServiceProxy.SiteServiceWse service)
        {
            // Large binary parts are expected to travel as MTOM attachments; without it the call
            // is still made but the problem is logged.
            if (service != null && !service.RequireMtom)
            {
                Trace.WriteLineIf(TraceSwitch.TraceError,
                    "ERROR ---> WSE:MTom is not turn on! (See your admiinistrator)");
            }
        }

        private static SiteServiceProxy.SiteServiceWse GetSiteService(SecurityContext secCtxt)
        {
            SiteServiceProxy.SiteServiceWse siteService;
            siteService = new SiteServiceProxy.SiteServiceWse();

            // Points the proxy's default URL at the remote host and carries the ticket obtained
            // from the sign-in.
            siteService.Url = SecurityUtilities.AdjustWebMethodUrlHostName(siteService.Url, secCtxt.RemoteHost);
            siteService.Timeout = SecurityUtilities.GetWebMethodTimeout(siteService.Timeout);
            siteService.SecurityHeaderValue = new SiteServiceProxy.SecurityHeader();
            siteService.SecurityHeaderValue.UserId = secCtxt.UserID;
            siteService.SecurityHeaderValue.Ticket = secCtxt.Ticket;

            CheckForMTom(siteService);

            return siteService;
        }

        /// <summary>
        /// Unauthenticated proxy used only for signing in; server here already includes the port.
        /// </summary>
        private static SiteServiceProxy.SiteServiceWse GetSiteService(string server)
        {
            SiteServiceProxy.SiteServiceWse siteService;
            siteService = new SiteServiceProxy.SiteServiceWse();
            siteService.Url = SecurityUtilities.AdjustWebMethodUrlHostName(siteService.Url, server);
            siteService.Timeout = SecurityUtilities.GetWebMethodTimeout(siteService.Timeout);

            CheckForMTom(siteService);

            return siteService;
        }

        // This function stores the downloaded resource in the specified repository root path
        private static void DownloadResource(SecurityContext secCtxt, Resource res, string downloadToPath, string tempRootPath, string fileName)
        {
            // Parts are requested as inclusive byte ranges. With a part size of 1000 the first
            // range is 0-999 and the next 1000-1999.
            long _partSizeInBytes = ResourcePartsUtils.PartSizeInBytes;
            long _fileOffset = 0;
            long _toFileOffset = _partSizeInBytes - 1;
            // A unique directory per download keeps parallel downloads of the same file from
            // mixing their parts.
            string _tempDir = System.IO.Path.Combine(tempRootPath,
				System.IO.Path.Combine("TemporaryReplicatorDir", Guid.NewGuid().ToString()))
                + System.IO.Path.DirectorySeparatorChar;
            int partsCount = 0;
            bool tempDirCreated = false;

            try
            {
                {
                    SiteServiceProxy.SiteServiceWse siteService = GetSiteService(secCtxt);

                    int chunkIndex = 1;
                    long savedFileSize = 0;

                    // ResourcePartInvalidByteRange means the offset was past the end, which happens
                    // when the previous part was exactly full-sized and last.
                    while (true)
                    {
                        byte[] buffer;
                        try
                        {
                            // download Resource Buffer
                            buffer = siteService.DownloadResource(res.ResourceId, res.VersionId, res.Version, res.Extension, _fileOffset, _toFileOffset);
                        }
                        catch (SoapException exp)
                        {
                            // Invalid file offset; it happens when theprevious DownloadResource was the LAST chunk in which 
                            //			case we exit the loop
                            if (SoapExceptionParser.GetErrorCode(exp) == ((int)Exceptions.CoreErrCodes.ResourcePartInvalidByteRange).ToString())
                            {
                                break;
                            }
                            throw;
                        }

                        // The number of bytes in the buffer may be less than what we asked for if it's an attachment
                        ++partsCount;
                        // A short buffer marks the last part.
                        savedFileSize = buffer.Length;

                        /*
                         *	partsCount == 1 AND savedFileSize < _partSizeInBytes --> SMALL FILE  -> save directly to file 
                         *	partsCount == 1 AND savedFileSize = _partSizeInBytes --> BIG FILE    -> save to chunks directory
                         *	partsCount > 1							--> BIG FILE	 -> save to chunks directory										
                         */

                        if (partsCount == 1 && savedFileSize < _partSizeInBytes)
                        {
                            // save Resource Buffer
                            SecurityUtilities.SaveFileToDisk(buffer, downloadToPath, fileName);
                            // A file that fits in a single short part is written straight to its
                            // final name, and no temp directory is made.
                            return;
                        }

                        // Save in Temporary Dir

                        tempDirCreated = true;
                        SecurityUtilities.SaveFileToDisk(buffer, _tempDir, ResourcePartsUtils.BuildChunkFileName(chunkIndex));

                        // A short part ends the loop; a full one asks for the next range.
                        if (savedFileSize < _partSizeInBytes) break;

                        // Reset File Offset values
                        _fileOffset = _toFileOffset + 1;
                        // Advances the range by one part size; _fileOffset follows from the old
                        // end plus one.
                        _toFileOffset += _partSizeInBytes;

                        // Increment the file part counter
                        ++chunkIndex;
                    }

                    // Rebuild the file from its parts
                    ResourcePartsUtils.RebuildFileFromParts(fileName,
                        partsCount,
                        -1,
                        downloadToPath,
                        _tempDir);
                }
            }
            finally
            {
                // Parts are deleted whether the rebuild succeeded or failed.
                if (tempDirCreated == true)
                {
                    ResourcePartsUtils.CleanupTempDir(_tempDir);
                }
            }
        }

        private SiteSignature GenerateSignature()
        {
            SiteSignature sitesig;

            RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider();
            // 500 fresh random bytes each call, so one signature cannot be replayed for a later
            // sign-in.
            byte[] data = new byte[500];
            rng.GetBytes(data);

            sitesig.data = data;
            sitesig.signature = Cryptographer.Sign(data);

            return sitesig;
        }

        private SecurityContext SignIntoSite(Guid vaultguid, string server)
        {
            // An unknown server name throws KeyNotFoundException here, and that failure is handled
            // like any other failed site.
            if (!CurrentSites[server].Active)
            {
                throw new Exception(string.Format("Site {0} is inactive.", server));
            }

            // Sign into the site using the proxy class
            SecurityContext secCtxt;
            using (SystemPrincipal.Assign())
            {
                // Get a signature
                SiteSignature siteSig;
                siteSig = GenerateSignature();

                // Determine which port the server
                string url = server + ":" + CurrentSites[server].Port;

                SiteServiceProxy.SiteServiceWse ss = GetSiteService(url);

                // NOTE: Upon return, the SOAP header will contain the ticket
                ss.SignInSite(Sites.GetSiteName(), siteSig.data, siteSig.signature, vaultguid);

                secCtxt = new SecurityContext(ss.SecurityHeaderValue.UserId, ss.SecurityHeaderValue.Ticket, url);
            }

            // Return the context
            return secCtxt;
        }

        /// <summary>
        /// The local site is called in-process, but it still goes through the same signed sign-in.
        /// </summary>
        private Core.Security.Token SignIntoLocalSite(Guid vaultguid)
        {
            // Get a signature
            SiteSignature sitesig = GenerateSignature();

            // we know it's local, so call directly.
            SiteServices ss = new SiteServices();
            Core.Security.Token token = ss.SignInSite(Sites.GetSiteName(), sitesig.data, sitesig.signature, vaultguid);

            return token;
        }
        #endregion
    }

    #endregion Replicator (public)
}
