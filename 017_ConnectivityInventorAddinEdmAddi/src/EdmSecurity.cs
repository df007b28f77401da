/*
 * Keeps one security object per session for an Inventor add-in host: it tracks which add-ins have
 * registered, which proxy classes they need and whether they accept anonymous sign-in, and it
 * drives sign-in and sign-out through a vault connection manager. Instance creates the object
 * lazily, attaches an app provider and subscribes to re-sign-in notifications; ClearInstance
 * undoes this. Registering or unregistering an add-in updates proxy discovery on the connection
 * and recomputes whether anonymous login is offered. On success, each sign-in path saves global
 * preferences, marks every registered add-in as supporting its proxies and raises EdmSignIn.
 * Sign-in, sign-out, preference reads and the status dialog each run inside a FrameworkUsage
 * scope, which swaps product name, help handler and help namespace on a shared application object
 * and writes the saved values back on dispose.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
using Inventor;
using Microsoft.Win32;
using Connectivity.Common;
using Connectivity.Common.Vault;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;

namespace Connectivity.InventorAddin.EdmAddin
{
	/// <summary>
	/// Nearly every member reaches the connection through m_edmCommonAppProvider, so those members
	/// throw while it is null, as they do on an instance left over after ClearInstance.
	/// </summary>
	public class EdmSecurity
	{
		#region Constructors and Singleton Implementation
		/// <summary>
		/// The default x'tor.  This class adheres to the singleton pattern since Inventor
		/// creates a new instance of this class every time an interface is referenced
		/// in a kTransientObject way.  This should only be instantiated in the Instance
		/// accessor below.
		/// </summary>
		private EdmSecurity() { }

		/// <summary>
		/// Implementing a Singleton pattern to insure only one instance of this class is created per session.
		/// Inventor creates a new class for every interface referenced on the kTransientObject object model.
		/// </summary>
		public static EdmSecurity Instance
		{
			get
			{
				// The first read builds the object, gives it a new app provider and subscribes its
				// re-sign-in handler. Later reads return that same object until ClearInstance sets
				// the field back to null.
				if (m_instance == null)
				{
					m_instance = new EdmSecurity();
					m_instance.m_edmCommonAppProvider = new EdmAppProvider();
					//subscribe to resignin notification
					m_instance.m_ReSignInHandler = new EventHandler<ReSignInEventArgs>(m_instance.SecurityServiceMethods_ReSignInCompleted);
					// The delegate is kept in a field so that ClearInstance can remove exactly
					// this subscription. Without the removal, the static event would keep the old
					// instance reachable and keep calling it.
					SecurityServiceMethods.ReSignInCompleted += m_instance.m_ReSignInHandler;
				}
				return m_instance;
			}
		}

        /// <summary>
        /// This method allows for the singleton instance to be cleared.
        /// </summary>
        internal static void ClearInstance()
        {
            // Calling this twice, or before any Instance read, does nothing.
            if (m_instance == null)
                return;

            // Unsubscribes before the fields are cleared, so a notification arriving afterwards
            // cannot reach the dropped object.
            SecurityServiceMethods.ReSignInCompleted -= m_instance.m_ReSignInHandler;
            m_instance.m_ReSignInHandler = null;
            // The old object keeps null fields, so a reference still held elsewhere throws on
            // use; the next Instance call makes a new instance (a reactivated add-in needs one).
            m_instance.m_registeredAddins = null;
            m_instance.m_edmCommonAppProvider = null;
            m_instance.m_InventorApp = null;
            m_instance = null;
        }

        /// <summary>
        /// Impartial internal method to explicity set the Inventor Application object.
        /// This was required for the External component to be able to message a
        /// successful login (when no inventor addin is loaded)
        /// There is no error checking/validation.
        /// </summary>
        /// <param name="appl"></param>
        internal void SetInventorApplicationObject(Inventor.Application appl)
        {
            // There is no null check: a null appl is stored and then throws at the SoftwareVersion
            // read on the next line.
            this.m_InventorApp = appl;
	        SoftwareVersion version = this.m_InventorApp.SoftwareVersion;
            // Only the major part of the host version is passed on to the provider.
            m_edmCommonAppProvider.SetInventorMajorVersion(version.Major);
        }

        #endregion

        #region Member Variables
        private static EdmSecurity m_instance = null;
        /// <summary>
        /// Source of the connection manager, global preferences and the help settings that
        /// FrameworkUsage applies; a null value here makes FrameworkUsage throw
        /// ArgumentNullException.
        /// </summary>
        internal EdmAppProvider m_edmCommonAppProvider = null;
        /// <summary>
        /// Needed only by the two Execute...Request methods; it stays null until
        /// SetInventorApplicationObject is called.
        /// </summary>
        protected Inventor.Application m_InventorApp = null;

        /// <summary>
        /// Keys are add-in Guids and values are RegisteredAddin objects; the sign-in paths, the
        /// anonymous count and the compatibility check all iterate or look up this table.
        /// </summary>
        protected System.Collections.Hashtable m_registeredAddins = new System.Collections.Hashtable();
        /// <summary>
        /// Resources are looked up in this assembly; CheckForAllowingAnonymousSignIn uses them to
        /// set the anonymous checkbox text.
        /// </summary>
        private Connectivity.Common.ResourceUtil m_resourceUtil = new Connectivity.Common.ResourceUtil(System.Reflection.Assembly.GetExecutingAssembly());

        private System.EventHandler<ReSignInEventArgs> m_ReSignInHandler;	//added for resignin reference
        private int m_reSignInCount = 0;
        #endregion

        #region Properties

        /// <summary>
        /// The security context of the current vault connection.
        /// </summary>
        public Connectivity.Proxies.Utils.SecurityContext SecurityContext
        {
            // Reads through the manager on each call, so the result always belongs to whichever
            // connection is current.
            get { return VaultConnection.SecurityContext; }
        }

        private VaultConnectionManager VaultConnectionManager
        {
            // The chain runs provider, then manager, then connection, then preferences; nothing
            // along it is cached.
            get { return m_edmCommonAppProvider.VaultConnectionManager; }
        }

        private LoginPreferences LoginPreferences
        {
            get { return VaultConnectionManager.LoginPreferences; }
        }

        internal VaultConnection VaultConnection
        {
            get { return VaultConnectionManager.Connection; }
        }

        internal int RegisteredAddinsCount
        {
            get { return m_registeredAddins.Count; }
        }

        #endregion
        
        #region Events
        /// <summary>
        /// Both events are raised through FireEdmEvent, so a throwing subscriber cannot stop the
        /// others or the sign-in flow.
        /// </summary>
        public event EventHandler EdmSignIn;
        public event EventHandler EdmSignOut;

        /// <summary>
        /// Raised when an addin registers with EDM. That registered
        /// addin passes in an array of ProxyRequirement objects
        /// that expresses proxies that addin is interested in.
        /// </summary>
        internal event System.EventHandler AddinRegistered;

        /// <summary>
        /// Raised when a registered addin unregisters with EDM.
        /// </summary>
        internal event System.EventHandler AddinUnregistered;
        #endregion

        #region Addin Registration

        public bool RegisterAddin(Guid addinId, string addinName, ProxyRequirement[] proxies, bool allowAnonymous)
        {
            // The object is built before the duplicate check, so for a Guid that is already
            // registered it is simply discarded.
            RegisteredAddin addin = new RegisteredAddin(addinId, addinName, proxies, allowAnonymous);
            // A second registration under the same Guid returns false and changes nothing: no
            // event, no discovery and no anonymous recompute.
            if (m_registeredAddins.Contains(addinId))
                return false;

            // The add-in is added before the event fires, so RegisteredAddinsCount already
            // includes it when handlers run.
            m_registeredAddins.Add(addinId, addin);
            try
            {
                // Exceptions from subscribers are swallowed so that registration always continues
                // to proxy discovery.
                if (AddinRegistered != null)
                    AddinRegistered(this, EventArgs.Empty);
            }
            catch (System.Exception) { }

            // Counts the required proxies and how many of them the connection already reports as
            // discovered. Example: two required proxies with one discovered gives 2 against 1, so
            // the flag stays false. With no required proxies both counts are 0 and the flag is
            // set.
            int requiredCount = 0;
            int discoveredCount = 0;
            foreach (ProxyRequirement proxy in addin.RegisteredProxies)
            {
                if (proxy.RequiredForSignin)
                    ++requiredCount;

                // Every proxy is registered for discovery, required or not; only required ones
                // count toward the flag.
                VaultConnection.RegisterProxyDiscovery(proxy.AssemblyName, proxy.ClassName, proxy.RequiredForSignin);
                if (proxy.RequiredForSignin && VaultConnection.IsProxyDiscovered(proxy.AssemblyName, proxy.ClassName))
                    ++discoveredCount;
            }

            if (requiredCount == discoveredCount)
                addin.ContextSupportsRequiredProxies = true;

            // A newly registered add-in that allows anonymous access can turn anonymous login on.
            CheckForAllowingAnonymousSignIn();
            return true;
        }

        public bool UnregisterAddin(Guid addinId)
        {
            // An unknown Guid returns false without signing out.
            if (!m_registeredAddins.ContainsKey(addinId))
                return false;

            RegisteredAddin addin = m_registeredAddins[addinId] as RegisteredAddin;
            // Each proxy is unregistered with the same required flag it was registered with.
            foreach (ProxyRequirement proxy in addin.RegisteredProxies)
                VaultConnection.UnregisterProxyDiscovery(proxy.AssemblyName, proxy.ClassName, proxy.RequiredForSignin);

            m_registeredAddins.Remove(addinId);
            try
            {
                if (AddinUnregistered != null)
                    AddinUnregistered(this, EventArgs.Empty);
            }
            catch (System.Exception) { }

            // Anonymous access is recomputed first, then the whole session is signed out.
            // Unregistering any one add-in therefore also clears the support flags of all
            // remaining add-ins and raises EdmSignOut if the sign-out succeeds.
            CheckForAllowingAnonymousSignIn();
            SignOut();
            return true;
        }

        public System.Exception DiscoverProxy(string assmName, string className, string host)
        {
            // The connection's exception is returned, not thrown; a null result is left for the
            // caller to interpret.
            return VaultConnection.DiscoverProxy(assmName, className, host);
        }

        public bool IsProxyDiscoveredByCurrentContext(string assmName, string className)
        {
            // Returns false when not signed in, whatever the connection last discovered.
            if (!IsSignedIn())
                return false;

            return VaultConnection.IsProxyDiscovered(assmName, className);
        }

        public bool IsSignedIn()
        {
            return VaultConnection.IsSignedIn();
        }

        public bool IsSignedInAsAnonymous()
        {
            return VaultConnection.IsSignedInAsAnonymous();
        }

        public bool IsContextCompatibleWithProxies(Guid addinId)
        {
            // Unknown Guids give false. The flag is set at registration when all required proxies
            // are discovered, set to true by any successful sign-in and set to false by any
            // sign-out.
            if (!m_registeredAddins.ContainsKey(addinId))
                return false;

            RegisteredAddin addin = m_registeredAddins[addinId] as RegisteredAddin;
            return addin.ContextSupportsRequiredProxies;
        }

        private void SecurityServiceMethods_ReSignInCompleted(object sender, ReSignInEventArgs e)
        {
            // The counter is only incremented; the new context is passed to Update on the current
            // connection's SecurityContext.
            m_reSignInCount++;
            SecurityContext.Update(e.SecurityContext);
        }

        public EdmSecurityContext GetEdmSecurityContext()
        {
            // Returns null when not signed in; otherwise it returns a new wrapper on every call.
            if (!IsSignedIn())
                return null;

            return new EdmSecurityContext(SecurityContext);
        }

        public EdmLoginPreferences GetEdmLoginPreferences(out LoginPreferences loginPreferences)
        {
            // The scope makes the provider's product and help settings current while the
            // preferences are read.
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))	//needed to refresh the context
            {
                // The out parameter receives the live preferences object, while the returned
                // EdmLoginPreferences is a snapshot of the current login. Its Password is the
                // stored value, which SignInAutomatic passes through Security.Decrypt before use.
                loginPreferences = LoginPreferences;
                LoginPreferences.AppLoginPreference appLogin = loginPreferences.CurrentLogin;
                return new EdmLoginPreferences(appLogin.UserName, appLogin.Server, appLogin.VaultName, appLogin.Password,
                    appLogin.Options, appLogin.Autologin, appLogin.LoginAssist, appLogin.Anonymous);
            }
        }

        #endregion

        #region Command Handlers

        public void OnLoginButtonExecute()
        {
            // The transcripting request is issued only after the dialog sign-in succeeds.
            bool signedIn = SignInDialog();
            if (signedIn && EdmAddInServer.kSupportTranscripting)
                ExecuteSignInRequest();
        }

        public void OnLogoutButtonExecute()
        {
            // With transcripting on, sign-out goes through the command request instead of a direct
            // SignOut call.
            if (EdmAddInServer.kSupportTranscripting)
                ExecuteSignOutRequest();
            else
                SignOut();

            System.Windows.Forms.DialogResult result;
            // The dialog shows the current login and is disposed before its result is acted on. OK
            // restarts the login flow, including its own dialog.
            using (Connectivity.Common.Vault.SignOut signOutDialog = new Connectivity.Common.Vault.SignOut(VaultConnection.LoginPreferences.CurrentLogin))
            {
                result = signOutDialog.ShowDialog();
            }

            if (result == System.Windows.Forms.DialogResult.OK)
                OnLoginButtonExecute();
        }

        public void ExecuteSignInRequest()
        {
            // Requires SetInventorApplicationObject to have run first; otherwise a message box is
            // shown and no request is made.
            if (m_InventorApp == null)
            {
                System.Windows.Forms.MessageBox.Show("The Edm Addin must be loaded in order to execute the command.");
                return;
            }

            LoginRequest request = new LoginRequest();
            // The request runs against the host's active document.
            request.Execute(m_InventorApp, "LoginCmdIntName", m_InventorApp.ActiveDocument);
        }

        public void ExecuteSignOutRequest()
        {
            // Same guard as ExecuteSignInRequest.
            if (m_InventorApp == null)
            {
                System.Windows.Forms.MessageBox.Show("The Edm Addin must be loaded in order to execute the command.");
                return;
            }

            LogoutRequest request = new LogoutRequest();
            request.Execute(m_InventorApp, "LogoutCmdIntName", m_InventorApp.ActiveDocument);
        }

        #endregion

        #region Authentication Methods

        #region Edm Addin Routines

        private void SaveGlobalPreferences()
        {
            // Called only after a successful sign-in, so failed attempts leave the saved global
            // preferences unchanged.
            GlobalPreferences preferences = m_edmCommonAppProvider.GlobalPreferences;
            preferences.Save();
        }

        private void FireEdmEvent(System.MulticastDelegate multicastDelegate, object sender, EventArgs e)
        {
            // Each handler is invoked separately so that a failing
            //   handler does not keep the others from being notified.

            if (multicastDelegate == null) // no events were registered
                return;

            // The invocation list is taken as a snapshot, so subscribers added or removed during
            // dispatch do not affect this round.
            Delegate[] list = multicastDelegate.GetInvocationList();
            foreach (Delegate delg in list)
            {
                // A fresh argument array is built for each handler before DynamicInvoke, which
                // wraps a handler's exception; the empty catch drops it.
                object[] parms = { sender, e };
                try
                {
                    delg.DynamicInvoke(parms);
                }
                catch
                {
                    // We are only informing the subscribers that an event
                    //   has occurred; their failures are ignored.
                }
            }
        }

        private void FireEdmSignIn()
        {
            FireEdmEvent(EdmSignIn, this, EventArgs.Empty);
        }

        private void FireEdmSignOut()
        {
            FireEdmEvent(EdmSignOut, this, EventArgs.Empty);
        }
        private void AttemptToLoadDefaultPreferences()
        {
            // Empty preferences are always replaced by the defaults. Otherwise the defaults
            // replace the current login only when the persisted file is at least as new as the
            // current login's file. An equal write time also reloads, and a missing file or a null
            // FileInfo keeps the current values.
            if (this.AreCurrentLoginPreferencesEmpty())
            {
                this.LoadAndSetDefaultPreferences();
            }
            else
            {
                string xmlInTime = EdmPreferences.PersistentPath;
                System.IO.FileInfo currentFileInfo = VaultConnection.LoginPreferences.CurrentLogin.FileInfo;
                if (currentFileInfo != null && System.IO.File.Exists(xmlInTime))
                {
                    System.IO.FileInfo persistedFileInfo = new System.IO.FileInfo(xmlInTime);
                    if (persistedFileInfo.LastWriteTime >= currentFileInfo.LastWriteTime)
                    {
                        this.LoadAndSetDefaultPreferences();
                    }
                }
            }
        }

        internal bool SignInAutomatic()
        {
            bool retVal = false;
            // Disposed before returning, so the swapped help and product settings last only for
            // this attempt.
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))	//needed to refresh the context
            {
                this.AttemptToLoadDefaultPreferences();

                string userName;
                string password;
                string life;
                string vaultName;
                string server;

                LoginPreferences.AppLoginPreference appLogin = LoginPreferences.CurrentLogin;
                bool autoLogin = VaultConnection.LoginPreferences.CurrentLogin.Autologin;

                int anonCount = this.AddinsThatAllowAnonymousAccess();
                bool wasAnonymous = appLogin.Anonymous;
                bool authenticate = true;
                // Skips authentication when the last login was anonymous and no registered add-in
                // allows anonymous access. Example: Anonymous true with anonCount 0 returns false
                // without contacting the server; with anonCount 1 the anonymous login goes ahead.
                if (wasAnonymous && anonCount <= 0)
                {
                    authenticate = false;
                }

                // Nothing is attempted unless Autologin is set, so the method returns false in
                // that case.
                if (autoLogin)
                {
                    if (authenticate)
                    {
                        userName = appLogin.UserName;
                        life = appLogin.Password;
                        // The stored password is decrypted just before the call.
                        password = Security.Decrypt(life);
                        vaultName = appLogin.VaultName;
                        server = appLogin.Server;
                        // The last argument sits where SignInWithParameters passes
                        // showUIOnFailure, so this automatic path passes false there.
                        retVal = VaultConnectionManager.SignIn(userName, password, vaultName, server, wasAnonymous, false);
                        if (retVal)
                        {
                            SaveGlobalPreferences();

                            // Every add-in is marked as supported after a successful sign-in,
                            // whatever its own proxy discovery found.
                            foreach (RegisteredAddin addin in m_registeredAddins.Values)
                                addin.ContextSupportsRequiredProxies = true;

                            this.FireEdmSignIn();
                        }
                    }
                }
            }
            return retVal;
        }


        internal bool SignInDialog()
        {
            bool retVal = false;
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))	//needed to refresh the context
            {
                this.AttemptToLoadDefaultPreferences();
                // Default preferences are loaded first, so the sign-in call starts from them when
                // the current login is empty or older.
                retVal = VaultConnectionManager.SignIn(true);
                if (retVal)
                {
                    SaveGlobalPreferences();
                    foreach (RegisteredAddin addin in m_registeredAddins.Values)
                        addin.ContextSupportsRequiredProxies = true;

                    this.FireEdmSignIn();
                }
            }
            return retVal;
        }

        /// <summary>
        /// Unlike the automatic and dialog paths, this one does not load default preferences before
        /// signing in.
        /// </summary>
        internal bool SignInWithParameters(string userName, string password, string vaultName, string host, bool isAnonymous,bool showUIOnFailure)
        {
            bool success = false;
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))
            {
                // A null or empty password becomes String.Empty without Decrypt; any other value
                // is expected in the encrypted form that Security.Decrypt reads.
                string decryptedPassword = (password != null) && (password.Length > 0) ? Security.Decrypt(password) : String.Empty;
                success = VaultConnectionManager.SignIn(userName, decryptedPassword, vaultName, host, isAnonymous, showUIOnFailure);
                if (success)
                {
                    SaveGlobalPreferences();
                    foreach (RegisteredAddin addin in m_registeredAddins.Values)
                        addin.ContextSupportsRequiredProxies = true;
                    this.FireEdmSignIn();
                }
            }
            return success;
        }
        internal bool SignOut()
        {
            bool retVal = false;
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))	//needed to refresh the context
            {
                // The support flags are cleared even when the manager reports failure; EdmSignOut
                // is raised only on success.
                retVal = VaultConnectionManager.SignOut(false);

                // now for special processing of each addin
                foreach (RegisteredAddin addin in m_registeredAddins.Values)
                    addin.ContextSupportsRequiredProxies = false;
                
                if (retVal)
                    this.FireEdmSignOut();
            }
            return retVal;
        }
        internal void StatusDialog()
        {
            // The modal status dialog runs inside the scope, so its help requests go to this
            // provider's handler.
            using (FrameworkUsage fwUsage = new FrameworkUsage(m_edmCommonAppProvider))	//needed to refresh the context
            {
                using (StatusDialog dialog = new StatusDialog())
                {
                    dialog.ShowDialog();
                }
            }
        }
        #endregion
        #region Login Perferences

        internal bool AreCurrentLoginPreferencesEmpty()
        {
            // A signed-in connection always counts as not empty, even with blank fields.
            if (IsSignedIn())
                return false;

            bool areEmpty = true;
            string userName = VaultConnection.LoginPreferences.CurrentLogin.UserName;
            string vaultName = VaultConnection.LoginPreferences.CurrentLogin.VaultName;
            string serverName = VaultConnection.LoginPreferences.CurrentLogin.Server;
            // Empty means user, vault and server are all null or zero-length. Example: blank user
            // and vault with server "x" gives false.
            if ((userName != null && userName.Length > 0) || (vaultName != null && vaultName.Length > 0) || (serverName != null && serverName.Length > 0))
                areEmpty = false;

            return areEmpty;
        }

        internal void LoadAndSetDefaultPreferences()
        {
            try
            {
                EdmPreferences preferences = new EdmPreferences();
                // Any exception from loading or reading is swallowed, so values applied before the
                // failure stay applied and the rest keep their old values.
                preferences.Load();

                String section = "Login";
                if (preferences.CategoryExists(section))
                {
                    string userName = string.Empty;
                    string server = string.Empty;
                    string vault = string.Empty;
                    bool booleanValue = false;

                    // Only keys that Get reports as found overwrite the current login; missing
                    // keys leave the existing value in place.
                    if (preferences.Get(section, "UserName", ref userName))
                        VaultConnection.LoginPreferences.CurrentLogin.UserName = userName;

                    if (preferences.Get(section, "Server", ref server))
                        VaultConnection.LoginPreferences.CurrentLogin.Server = server;

                    if (preferences.Get(section, "Vault", ref vault))
                        VaultConnection.LoginPreferences.CurrentLogin.VaultName = vault;

                    if (preferences.Get(section, "Anonymous", ref booleanValue))
                        VaultConnection.LoginPreferences.CurrentLogin.Anonymous = booleanValue;

                    // booleanValue is shared with the Anonymous read above, and each assignment
                    // happens only when Get reports the key as found.
                    if (preferences.Get(section, "AutoLogin", ref booleanValue))
                        VaultConnection.LoginPreferences.CurrentLogin.Autologin = booleanValue;
                }
            }
            catch (System.Exception) { }
        }

        internal int AddinsThatAllowAnonymousAccess()
        {
            int retValue = 0;
            // Counts add-ins, not proxies; zero means no registered add-in accepts anonymous
            // access.
            foreach (RegisteredAddin addin in m_registeredAddins.Values)
            {
                if (addin.AllowAnonymous)
                    ++retValue;
            }
            return retValue;
        }

        internal void CheckForAllowingAnonymousSignIn()
        {
            // One permitting add-in is enough to allow anonymous login; the checkbox text is set
            // on every call, whatever the result.
            bool allowed = this.AddinsThatAllowAnonymousAccess() > 0 ? true : false;
            Instance.VaultConnection.AllowAnonymousLogin = allowed;
            string text = m_resourceUtil.GetString("Content Center library read only user");
            Instance.VaultConnection.AnonymousLoginDlgCheckText = text;
        }
        #endregion
        #endregion

        /// <summary>
        /// Meant for a using block: the constructor applies the provider's values and Dispose
        /// writes the saved ones back. Nested scopes restore in reverse order because each one
        /// saves the values current at its own start.
        /// </summary>
        private class FrameworkUsage : IDisposable
        {
            #region Constructors
            /// <summary>
            /// Creates a FrameworkUsage object.  It will push the specified FWL environment onto the stack.
            /// </summary>
            /// <param name="appProvider"></param>
            public FrameworkUsage(EdmAppProvider appProvider)
            {
                // This is what makes every scoped member throw once the provider has been cleared
                // by ClearInstance.
                if (appProvider == null)
                {
                    throw new System.ArgumentNullException("appProvider",
                        "FrameworkUsage() - An ICommonAppProvider must be set to execute this method.");
                }

                // first store off the current values to reset later
                this.m_currentFWXProductName = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.ProductName;
                // The current values are saved before being overwritten, so that Dispose can put
                // them back.
                this.m_currentFWXHelpRequested = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.HelpRequested;
                this.m_currentFWXDialogHelpNameSpace = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.DialogHelpNamespace;

                // then set the requested values
                Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.ProductName = appProvider.AppName;
                Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.HelpRequested = new Connectivity.Common.ApplicationClass.HelpRequestedHandler(appProvider.HelpRequested);
                Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.DialogHelpNamespace = appProvider.DialogHelpNameSpace;
            }
            #endregion

            #region IDisposable Implementation

            /// <summary>
            /// Reset the FWX envionment to the original values.
            /// </summary>
            public void Dispose()
            {
                Dispose(true);
                // After an explicit Dispose the finalizer is not needed, so it is suppressed.
                System.GC.SuppressFinalize(this);
            }

            private void Dispose(bool disposing)
            {
                if (!this.disposed)
                {
                    // Values are written back only on an explicit Dispose; the finalizer path
                    // passes false and restores nothing, so a scope that is never disposed leaves
                    // the swapped values in place.
                    if (disposing)
                    {
                        // now reset the old parameters
                        CommonApp.Instance.ProductName = this.m_currentFWXProductName;
                        CommonApp.Instance.HelpRequested = this.m_currentFWXHelpRequested;
                        CommonApp.Instance.DialogHelpNamespace = this.m_currentFWXDialogHelpNameSpace;
                    }
                }
                // Set on both paths, so a second Dispose does nothing.
                disposed = true;
            }

            ~FrameworkUsage()
            {
                Dispose(false);
            }
            #endregion

            #region Data members
            private string m_currentFWXProductName;
            private ApplicationClass.HelpRequestedHandler m_currentFWXHelpRequested;
            private string m_currentFWXDialogHelpNameSpace;
            bool disposed = false;
            #endregion
        }
    }

    #region EdmSecurityContext and EdmLoginPreferences
    /// <summary>
    /// A read-only view over a connection security context; the null check means a wrapper always
    /// has a context to read from.
    /// </summary>
    public sealed class EdmSecurityContext
    {
        internal EdmSecurityContext(Connectivity.Proxies.Utils.SecurityContext securityContext)
        {
            if (securityContext == null)
                throw new ArgumentNullException("securityContext");

            // The reference is kept rather than copied, so the properties read whatever that
            // context object holds at each call.
            this.m_securityContext = securityContext;
        }

        /// <summary>
        /// This returns the underlying SecurityContext.  It's not strongly
        /// typed because the Declarations library has no reference to the
        /// SecurityContext object type.  Therefore the return value is weakly
        /// typed.
        /// </summary>
        public object ConnectivitySecurityContext
        {
            get { return this.m_securityContext; }
        }

        #region We expose only what we want
        public System.Int64 UserID
        {
            get { return this.m_securityContext.UserID; }
        }

        public string Ticket
        {
            get { return this.m_securityContext.Ticket; }
        }

        public string RemoteHost
        {
            get { return this.m_securityContext.RemoteHost; }
        }

        #endregion

        #region Data members
        private Connectivity.Proxies.Utils.SecurityContext m_securityContext;
        #endregion
    }

    public class EdmLoginPreferences
    {
        /// <summary>
        /// Every field is assigned here, so the field defaults below never survive and null
        /// arguments stay null.
        /// </summary>
        public EdmLoginPreferences(string userName,
            string server,
            string vaultName,
            string password,
            bool options,
            bool autologin,
            bool loginAssist,
            bool anonymous)
        {
            this.m_UserNameProperty = userName;
            this.m_ServerProperty = server;
            this.m_VaultProperty = vaultName;
            this.m_PasswordProperty = password;
            this.m_OptionsProperty = options;
            this.m_AutoLoginProperty = autologin;
            this.m_LoginAssistProperty = loginAssist;
            this.m_AnonymousProperty = anonymous;
        }

        public string UserName
        {
            get { return this.m_UserNameProperty; }
        }
        public string Server
        {
            get { return this.m_ServerProperty; }
        }
        public string VaultName
        {
            get { return this.m_VaultProperty; }
        }
        public string Password
        {
            get { return this.m_PasswordProperty; }
        }
        public bool Options
        {
            get { return this.m_OptionsProperty; }
        }
        public bool Autologin
        {
            get { return this.m_AutoLoginProperty; }
        }
        public bool LoginAssist
        {
            get { return this.m_LoginAssistProperty; }
        }
        public bool Anonymous
        {
            get { return this.m_AnonymousProperty; }
        }

        private bool m_OptionsProperty = false;
        private bool m_AutoLoginProperty = false;
        private bool m_LoginAssistProperty = false;
        private bool m_AnonymousProperty = false;
        private string m_UserNameProperty = String.Empty;
        private string m_ServerProperty = String.Empty;
        private string m_VaultProperty = String.Empty;
        private string m_PasswordProperty = String.Empty;
    }

    #endregion

    #region Proxy Discovery Classes
    /// <summary>
    /// Instances of this class are used to register
    /// an addin's proxy requirements with the security object
    /// during addin initialization.
    /// </summary>
    public class ProxyRequirement
    {
        public string AssemblyName
        {
            get { return m_assemblyName; }
        }

        public string ClassName
        {
            get { return m_className; }
        }

        public bool RequiredForSignin
        {
            get { return this.m_requiredForSignin; }
        }

        protected bool m_requiredForSignin;
        protected string m_assemblyName = String.Empty;
        protected string m_className = String.Empty;

        public ProxyRequirement(string assmName,
                                string className,
                                bool isRequired)
        {
            m_assemblyName = assmName;
            m_className = className;
            m_requiredForSignin = isRequired;
        }
    }

    /// <summary>
    /// This class encompasses the security interaction
    /// that is expected from an addin.
    /// This class is used internally by the EdmSecurity object.
    /// EdmSecurity owns a collection of these objects when
    /// one or more addins have registered with the security object.
    /// </summary>
    internal class RegisteredAddin
    {
        /// <summary>
        /// Starts false and is changed only by EdmSecurity: during registration, on each successful
        /// sign-in and on each sign-out.
        /// </summary>
        protected bool m_contextSupportsRequiredProxies = false;
        protected bool m_allowAnonymous = false;
        protected Guid m_addinId = Guid.Empty;
        protected string m_addinName = String.Empty;
        protected System.Collections.ArrayList m_proxyRequirements = new System.Collections.ArrayList();

        /// <summary>
        /// Constructs a RegisteredAddin object.
        /// </summary>
        /// <param name="addinId">The GUID for this addin.</param>
        /// <param name="addinName">The name of this addin.</param>
        /// <param name="proxies">The proxy discovery requirements for this addin.</param>
        /// <param name="allowAnonymous">True to indicate that this addin functions properly with a Read Only account.</param>
        public RegisteredAddin(Guid addinId, string addinName, ProxyRequirement[] proxies, bool allowAnonymous)
        {
            // Parsing the Guid's string form gives back an equal Guid value.
            m_addinId = new Guid(addinId.ToString());
            m_addinName = addinName;
            m_allowAnonymous = allowAnonymous;

            // A null proxies array leaves the list empty; a null element inside the array throws
            // at the property read below.
            if (proxies != null)
            {
                for (int proxyIndex = 0; proxyIndex < proxies.Length; proxyIndex++)
                {
                    string assemblyName = proxies[proxyIndex].AssemblyName;
                    string className = proxies[proxyIndex].ClassName;
                    bool required = proxies[proxyIndex].RequiredForSignin;
                    // Each entry is copied into a plain ProxyRequirement, so the stored list holds
                    // base-class objects with the values read at registration.
                    ProxyRequirement pr = new ProxyRequirement(assemblyName, className, required);
                    m_proxyRequirements.Add(pr);
                }
            }
        }

        public System.Collections.ArrayList RegisteredProxies
        {
            // Returns the live list, so callers that iterate it see the stored entries directly.
            get { return this.m_proxyRequirements; }
        }

        public bool ContextSupportsRequiredProxies
        {
            get { return this.m_contextSupportsRequiredProxies; }
            set { this.m_contextSupportsRequiredProxies = value; }
        }

        public bool AllowAnonymous
        {
            get { return this.m_allowAnonymous; }
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            // Equality compares hash codes, and for a RegisteredAddin the hash code is that of its
            // add-in Guid.
            return (obj.GetHashCode() == this.GetHashCode());
        }

        public override int GetHashCode()
        {
            // Hash depends only on the Guid, matching the key that EdmSecurity uses in its table.
            return this.m_addinId.GetHashCode();
        }
    }
    #endregion
}
