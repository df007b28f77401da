/*
 * Drives the indexing-service COM administration objects. IndexingService owns one admin object:
 * it starts the service when created, stops and restarts it around adding or removing catalogs,
 * and generates numbered catalog names. VaultCatalog wraps one catalog's admin object; it starts
 * the catalog when created and adds directory scopes, passing logon credentials for UNC paths.
 * FullContentInfo only holds a catalog name and an enabled flag. Lookups that fail with the
 * element-not-found HRESULT become null instead of exceptions.
 */
using System;
using System.IO;
using System.Security;
using System.Globalization;
using System.Text;
using System.Security.Permissions;
using System.Runtime.InteropServices;

using CIODMLib;

using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;


namespace Connectivity.Core.Util
{
    public class FullContentInfo
    {
        private bool m_enabled;
        private string m_catalogName = String.Empty;

        public FullContentInfo()
        {
        }

        public string CatalogName
        { get { return m_catalogName; } set { m_catalogName = value; } }

        /// <summary>
        /// True only when the flag is set and the name differs from String.Empty; a null name
        /// assigned through CatalogName passes that test.
        /// </summary>
        public bool Enabled
        { get { return m_enabled && (String.Empty != m_catalogName); }
          set { m_enabled = value; } }
    }

    public class VaultCatalog
    {
        private ICatAdm m_iCatAdm;

        /// <summary>
        /// Starting here means every wrapper handed out has asked for its catalog to run or resume.
        /// </summary>
        public VaultCatalog(ICatAdm iCatAdm)
        {
            m_iCatAdm = iCatAdm;
            Start();
        }

        // ----- properties -----

        public string Name
        { get { 
              // Name and Location return String.Empty for a null catalog object, while the state
              // members call it directly.
              return (m_iCatAdm != null) ? m_iCatAdm.CatalogName : String.Empty; 
          } 
        }

        public string Location
        { get { 
            return (m_iCatAdm != null) ? m_iCatAdm.CatalogLocation : String.Empty; 
          } 
        }

        // ----- static methods -----



        public static string DefaultLocation(string catalog)
        {
            // Appends a fixed subfolder path and then the catalog name to the machine-wide
            // application data folder, using backslash separators.
            return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Autodesk" + 
                                "\\VaultServer\\catalogs\\" + catalog;
        }


        /// <summary>
        /// Returns null when no scope exists for the directory, or when the result is not an
        /// IScopeAdm; any other COM error is rethrown.
        /// </summary>
        private IScopeAdm GetDirectoryScope(string directory)
        {
            try
            {
                return m_iCatAdm.GetScopeByPath(directory) as IScopeAdm;
            }
            catch (COMException ce)
            {
                // ErrorCode is a signed int, so the unsigned HRESULT is cast to compare bit
                // patterns; this relies on the default unchecked context.
                if (ce.ErrorCode == (int)IndexingService.E_ELEMENT_NOTFOUND)
                    return null;
                else
                    throw;
            }
        }

        public void UpdateLoginInfo(string dirPath, string userName, string password)
        {
            // The path is normalized first so the scope lookup uses the same form that
            // AddDirectory registered.
            dirPath = IOUtil.UncPathToLocalPath(dirPath);
            IScopeAdm scopeAdm = GetDirectoryScope(dirPath);
            // Credentials are updated only for an existing scope whose path is still UNC after
            // normalization. COM failures are swallowed, so the caller gets no sign of them.
            if ((null != scopeAdm) && Shlwapi.PathIsUNC(dirPath)) {
                try
                {
                    scopeAdm.SetLogonInfo(userName, password);
                }
                catch (COMException)
                {}
            }
        }

        // Adds the specified directory to the afftected catalog
        // Does nothing if the directory is already included in the catalog
        public void AddDirectory(string directory)
        {
            directory = IOUtil.UncPathToLocalPath(directory);
            // An existing scope means nothing is done.
            if (null == GetDirectoryScope(directory))
            {
                try
                {
                    IScopeAdm scopeAdm;
                    if (Shlwapi.PathIsUNC(directory)) {
                        // UNC scopes need the impersonating user's credentials; with none
                        // available, the add fails with a CoreException.
                        ImpersonatingUser iu = ConfigServiceUtil.GetImpersonatingUser();
                        if(null == iu)
                            throw new CoreException(CoreErrCodes.AddDirectoryToCatalogFailed);
    
                        scopeAdm = m_iCatAdm.AddScope(directory, false, iu.UserName, iu.Password) as IScopeAdm;
                    }else {
                        scopeAdm = m_iCatAdm.AddScope(directory, false, null, null) as IScopeAdm;
                    }
                    if (null == scopeAdm)
                        throw new CoreException(CoreErrCodes.AddDirectoryToCatalogFailed);
                }
                catch (COMException)
                {
                    // COM failures are rewrapped as the same CoreException. A CoreException thrown
                    // inside the try is not caught here and propagates unchanged.
                    throw new CoreException(CoreErrCodes.AddDirectoryToCatalogFailed);
                }
            }
        }

        public bool Started
        { get { return m_iCatAdm.IsCatalogRunning(); } }

        public bool Stopped
        { get { return m_iCatAdm.IsCatalogStopped(); } }

        public bool Paused
        { get { return m_iCatAdm.IsCatalogPaused(); } }

        /// <summary>
        /// Reports false whenever the catalog is stopped, whatever IsUpToDate says.
        /// </summary>
        public bool UpToDate
        { get { return !this.Stopped && m_iCatAdm.IsUpToDate; } }

        public void Start()
        {
            // A paused catalog is resumed rather than restarted; a running one is left alone.
            if (this.Paused)
                m_iCatAdm.ContinueCatalog();
            else if (!this.Started)
                m_iCatAdm.StartCatalog();
        }

        public void Stop()
        {
            // Stops only from the running or paused states.
            if (this.Started || this.Paused)
                m_iCatAdm.StopCatalog();
        }

        public void Pause()
        {
            // Only a running catalog can be paused.
            if (this.Started)
                m_iCatAdm.PauseCatalog();
        }
    }

    public class IndexingService
    {
        /// <summary>
        /// This single admin object is shared by every method, including the catalog enumeration in
        /// MaxCatalogNumber.
        /// </summary>
        AdminIndexServerClass m_aisc = new AdminIndexServerClass();

        /// <summary>
        /// Both classes compare COMException.ErrorCode against this HRESULT to turn a missing
        /// catalog or scope into null.
        /// </summary>
        static public uint E_ELEMENT_NOTFOUND = 0x80070490;

        public IndexingService()
        {
            Start();
        }

        public void Start()
        {
            // Content indexing is enabled before the state check, so it is on even when the
            // service is already running.
            m_aisc.EnableCI(true);

            if (m_aisc.IsPaused())
                m_aisc.Continue();
            else if (!m_aisc.IsRunning())
                m_aisc.Start();
        }

        public void Stop()
        {
            if (m_aisc.IsRunning() || m_aisc.IsPaused())
                m_aisc.Stop();
        }

        public void Pause()
        {
            if (m_aisc.IsRunning())
                m_aisc.Pause();
        }

        /// <summary>
        /// Returns null when no catalog has that name. Otherwise the returned wrapper starts the
        /// catalog.
        /// </summary>
        public VaultCatalog GetVaultCatalog(string catalogName)
        {
            ICatAdm iCatAdm = this.GetCatalogByName(catalogName) as ICatAdm;
            if (iCatAdm == null)
                return null;
            return new VaultCatalog(iCatAdm);
        }

        public VaultCatalog AddVaultCatalog(string catalogName, string location)
        {
            // A null location falls back to the default folder under the machine-wide application
            // data folder.
            string theLocation = (location == null) ? VaultCatalog.DefaultLocation(catalogName) : location;
            ICatAdm iCatAdm = null;
            this.Stop();
            
            try
            {
                iCatAdm = m_aisc.AddCatalog(catalogName, theLocation) as ICatAdm;
            }
            finally
            {
                // The service is restarted even when AddCatalog throws; that exception still
                // reaches the caller.
                this.Start();
            }
            return new VaultCatalog(iCatAdm);
        }

        public void RemoveVaultCatalog(string catalogName)
        {
            ICatAdm iCatAdm = this.GetCatalogByName(catalogName) as ICatAdm;
            // A missing catalog returns without stopping the service.
            if (iCatAdm == null)
                return;
            this.Stop();
            
            try
            {
                try
                {
                    // The location is read before removal so the folder can be deleted afterwards.
                    string iCatAdmLocation = iCatAdm.CatalogLocation;
                    m_aisc.RemoveCatalog(catalogName, true);
                    DirectoryInfo dir = new DirectoryInfo(iCatAdmLocation);
                    // The folder delete is not recursive. IO and security errors from removal or
                    // deletion are swallowed, while other exceptions propagate after the restart
                    // in finally.
                    dir.Delete();
                }
                catch (IOException)
                { }
                catch (SecurityException)
                { }
            }
            finally
            {
                this.Start();
            }
        }

        /// <summary>
        /// The name is the fixed prefix plus up to the first 6 characters of kvname, then a number.
        /// For example, kvname "Vault" with existing catalog JALRANIXVault3 gives JALRANIXVault4.
        /// kvname must not be null.
        /// </summary>
        public string GenerateCatalogName(string kvname)
        {
            // A kvname shorter than six characters is used whole. With no existing catalog
            // matching the prefix, the number is 1.
            StringBuilder betterName = new StringBuilder("JALRANIX");
            betterName.Append(kvname.Substring(0, Math.Min(6, kvname.Length)));
            betterName.Append(MaxCatalogNumber(betterName.ToString()));
            return betterName.ToString();
        }

        /// <summary>
        /// Walks every catalog through the admin object's find-first/find-next cursor. It keeps
        /// names that start with the prefix (ignoring case) and whose remaining text parses as an
        /// Int32. The result is one more than the highest such number, and at least 1. For example,
        /// Vault1 and Vault3 under the prefix give "4", while VaultX is ignored.
        /// </summary>
        private string MaxCatalogNumber(string catalogPrefix)
        {
            int max = 1;
            if (m_aisc.FindFirstCatalog())
            {
                do
                {
                    ICatAdm catalog = m_aisc.GetCatalog() as ICatAdm;
                    if (catalog.CatalogName.StartsWith(catalogPrefix, true, CultureInfo.InvariantCulture))
                    {
                        int num;
                        if (Int32.TryParse(catalog.CatalogName.Substring(catalogPrefix.Length), out num)
                                && (num >= max))
                            max = num + 1;
                    }
                } while (m_aisc.FindNextCatalog());
            }
            return max.ToString();
        }

        private object GetCatalogByName(string name)
        {
            // The service is started first so the lookup runs against a running service.
            Start();
            try
            {
                return m_aisc.GetCatalogByName(name) as object;
            }
            catch (COMException ce)
            {
                if (ce.ErrorCode == (int)E_ELEMENT_NOTFOUND)
                    return null;
                else
                    throw;
            }
        }
    }

    // Added unmanaged methods
    public class Shlwapi
    {
        /// <summary>
        /// Imports the Windows shell helper that reports whether a path is in UNC form, such as
        /// \\server\share.
        /// </summary>
        [DllImport("shlwapi.dll", EntryPoint="PathIsUNC")]
        public static extern bool PathIsUNC(string path);
    }
}
