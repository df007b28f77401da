/*
 * Connects a data-management sign-in to Inventor's menus and to transcript recording and replay.
 * Activate keeps the Inventor application object and creates log-in, log-out and status buttons,
 * each with a change definition of the same internal name. It then subscribes to EdmSecurity's
 * sign-in, sign-out and registration events and builds the menus. The sign-in events switch which
 * buttons are enabled, and the registration events call UpdateMenus, which adds or removes a
 * pop-up bar in each listed file menu. Deactivate undoes this: it signs out, unsubscribes, clears
 * the singleton, detaches handlers, releases the COM application object and forces a collection.
 */
using Connectivity.Common;
using System;
using System.Collections.Specialized;
using Inventor;
using System.Runtime.InteropServices;

namespace Connectivity.InventorAddin.EdmAddin
{
	internal class EdmAddInServer
	{
        // settings to enable/disable transcripts
        public static readonly bool kSupportTranscripting = true;
        public static readonly Guid AddinGuid = new Guid("FFFFFFFF-87FB-40FB-BC8E-F397C40B59F1");
        /// <summary>
        /// The "B" format wraps the hyphenated GUID in braces, and ToUpper upper-cases its hex
        /// digits. This string is the client id for both the pop-up command bar and the change
        /// manager.
        /// </summary>
        public static readonly string kAddinGUID_RegFormat = AddinGuid.ToString("B").ToUpper();
        /// <summary>
        /// The display names and descriptions for the buttons and the pop-up bar are looked up
        /// through this helper. Each lookup key is the text passed to GetString.
        /// </summary>
        private static ResourceUtil m_resourceUtil = new ResourceUtil(System.Reflection.Assembly.GetExecutingAssembly());
        
		#region Data Members

        /// <summary>
        /// Activate uses this internal name to find an existing pop-up bar. UpdateMenus uses it to
        /// create the bar and to find or delete its control in each file menu.
        /// </summary>
        private const string m_dmserverPopUpCmdBarInternalName = "DMServerPopUp";
        private const string EdmTranscriptWrapper = "EdmTranscriptWrapper.dll";
        
        // Inventor applcation object
        private Inventor.Application m_InventorApplication;

        // command definitions
        private EdmLoginButton m_loginButton;
        private EdmLogoutButton m_logoutButton;
        private EdmStatusButton m_statusButton;

        // user interface objects
        private Inventor.ButtonDefinition m_loginButtonDef;
        private Inventor.ButtonDefinition m_logoutButtonDef;
        private Inventor.ButtonDefinition m_statusButtonDef;
        private Inventor.CommandBar m_dmserverPopUpCmdBar;


        private EdmLoginChangeDefinition m_loginChangeDefiniton;
        private EdmLogoutChangeDefinition m_logoutChangeDefiniton;
        private EdmStatusChangeDefinition m_statusChangeDefiniton;

        //for transcript support
        [DllImport(EdmTranscriptWrapper)]
        private static extern void CreateChangeProcessorWrapper();
        [DllImport(EdmTranscriptWrapper)]
        private static extern void DeleteChangeProcessorWrapper();

        /// <summary>
        /// Holds the names of the file-menu command bars that get the pop-up. UpdateMenus returns
        /// early while the collection is empty, and Deactivate sets it to null.
        /// </summary>
        private StringCollection m_environmentsFileMenu = new StringCollection();

		#endregion

		#region Constructors/Destructors

        /// <summary>
        /// Constructor. Do Not Use Or Delete.
        /// </summary>
		public EdmAddInServer()
		{
		}
		#endregion Constructors/Destructors

		#region ApplicationAddInServer Implementation
        // AddInSiteObject provides access to the Inventor Application object.
        // The FirstTime flag indicates if the Addin is loaded for the first time.
        public void Activate(ApplicationAddInSite AddInSiteObject, bool FirstTime)
        {
            // EdmSecurity is given the application object before any buttons, events or automatic
            // sign-in are set up.
            m_InventorApplication = AddInSiteObject.Application;
            EdmSecurity.Instance.SetInventorApplicationObject(m_InventorApplication);

            // Add Menu
            m_environmentsFileMenu.Add("AppFileMenu");
            m_environmentsFileMenu.Add("AssemblyFileMenu");
            m_environmentsFileMenu.Add("PartFileMenu");
            m_environmentsFileMenu.Add("PresentationFileMenu");
            m_environmentsFileMenu.Add("DrawingMangerFileMenu"); 


            Inventor.UserInterfaceManager oUserInterfaceManager;
            oUserInterfaceManager = m_InventorApplication.UserInterfaceManager;

            // Any exception while loading icons or creating buttons and change definitions is
            // swallowed. The fields after the failing step then stay null, which is why the event
            // handlers and Deactivate check for null.
            try
            {
                //---------------------------------
                // Create login button and its menu
                System.Drawing.Icon loginIcon = new System.Drawing.Icon(GetType(), "VaultLogIn.ico");
                string login_buttonDisplayName = m_resourceUtil.GetString("Log In...");
                string login_description = m_resourceUtil.GetString("Login button");
                // The change definition created below reuses this internal name and display name,
                // so each button and its transcript entry share a name.
                string login_buttonInternalName = "LoginCmdIntName";

                m_loginButton = new EdmLoginButton(m_InventorApplication);
                m_loginButtonDef = m_loginButton.CreateButtonDefinition(login_buttonDisplayName, login_buttonInternalName, login_description, loginIcon);

                //-----------------------------------
                // create logout button and its menu

                System.Drawing.Icon logoutIcon = new System.Drawing.Icon(GetType(), "VaultLogOut.ico");
                string logout_buttonDisplayName = m_resourceUtil.GetString("Log Out...");
                string logout_description = m_resourceUtil.GetString("Logout button");
                string logout_buttonInternalName = "LogoutCmdIntName";

                m_logoutButton = new EdmLogoutButton(m_InventorApplication);
                m_logoutButtonDef = m_logoutButton.CreateButtonDefinition(logout_buttonDisplayName, logout_buttonInternalName, logout_description, logoutIcon);

                //-----------------------------------
                // create status button and its menu
                System.Drawing.Icon statusIcon = new System.Drawing.Icon(GetType(), "VaultStatus.ico");
                string status_buttonDisplayName = m_resourceUtil.GetString("Status...");
                string status_description = m_resourceUtil.GetString("Status button");
                string status_buttonInternalName = "StatusCmdIntName";

                m_statusButton = new EdmStatusButton(m_InventorApplication);
                m_statusButtonDef = m_statusButton.CreateButtonDefinition(status_buttonDisplayName, status_buttonInternalName, status_description, statusIcon);

                // The buttons start in the signed-out state, where only log-in is enabled.
                // OnEdmSignIn and OnEdmSignOut switch these flags afterwards.
                m_loginButtonDef.Enabled = true;
                m_logoutButtonDef.Enabled = false;
                m_statusButtonDef.Enabled = false;

                //-----------------------------
                // Changedefn really makes Transcripting work
                m_loginChangeDefiniton = new EdmLoginChangeDefinition(m_InventorApplication);
                // CreateChangeDefinition registers the definition under the add-in client id and
                // hooks OnReplay. A recorded login can then be replayed through a new
                // LoginRequest.
                m_loginChangeDefiniton.CreateChangeDefinition(login_buttonInternalName, login_buttonDisplayName);

                m_logoutChangeDefiniton = new EdmLogoutChangeDefinition(m_InventorApplication);
                m_logoutChangeDefiniton.CreateChangeDefinition(logout_buttonInternalName, logout_buttonDisplayName);

                m_statusChangeDefiniton = new EdmStatusChangeDefinition(m_InventorApplication);
                m_statusChangeDefiniton.CreateChangeDefinition(status_buttonInternalName, status_buttonDisplayName);

                //Necessary only for transcript support
                CreateChangeProcessorWrapper();
            }
            catch (System.Exception)
            {
            }

            // Attempt to fix duplication issue.
            // Its possible that the DMServerPopup command bar still exists during chance definition so Delete and Add here again
            try
            {
                // The indexer throws when no command bar has this internal name. The catch then
                // leaves the field null, so UpdateMenus creates the bar. Otherwise the existing
                // bar is reused instead of a second one being added.
                m_dmserverPopUpCmdBar = oUserInterfaceManager.CommandBars[m_dmserverPopUpCmdBarInternalName];
            }
            catch (System.Exception)
            {
            }

            // The handlers are attached before SignInAutomatic runs below, so any sign-in event it
            // raises already updates the buttons.
            EdmSecurity.Instance.EdmSignIn += new EventHandler(OnEdmSignIn);
            EdmSecurity.Instance.EdmSignOut += new EventHandler(OnEdmSignOut);
            EdmSecurity.Instance.AddinRegistered += new EventHandler(OnAddinRegistered);
            EdmSecurity.Instance.AddinUnregistered += new EventHandler(OnAddinUnregistered);

            // Builds or removes the menus to match the current count of registered add-ins. It
            // needs the button definitions created above.
            UpdateMenus();

            EdmSecurity.Instance.SignInAutomatic();

        }

		// This method is called when the addin is unloaded. It gives the addin a chance to clean up any
		// resource allocations that it has made and removed references to the Inventor appliction object.
		public void Deactivate()
		{
            try
            {
                // Sign-out is wrapped so that a failure here does not stop the rest of the
                // cleanup.
                EdmSecurity.Instance.SignOut();
            }
            catch (System.Exception)
            {
            }

            // unsubscribe events and clear singleton
            EdmSecurity.Instance.EdmSignIn -= new EventHandler(OnEdmSignIn);
            // Removing a newly created delegate works because delegates compare equal when they
            // have the same target and method. Each removal therefore cancels the matching
            // subscription made in Activate.
            EdmSecurity.Instance.EdmSignOut -= new EventHandler(OnEdmSignOut);
            EdmSecurity.Instance.AddinRegistered -= new EventHandler(OnAddinRegistered);
            EdmSecurity.Instance.AddinUnregistered -= new EventHandler(OnAddinUnregistered);

            EdmSecurity.ClearInstance();

			// Detach buttons
            if (m_loginButton != null)
            {
                // These null checks cover an Activate that stopped partway, when some buttons or
                // change definitions were never created.
                m_loginButton.Detach();
            }
            if (m_logoutButton != null)
            {
                m_logoutButton.Detach();
            }
            if (m_statusButton != null)
            {
                m_statusButton.Detach();
            }

            //Detach change definition handlers
            if (m_loginChangeDefiniton != null)
            {
                m_loginChangeDefiniton.Detach();
            }

            if (m_logoutChangeDefiniton != null)
            {
                m_logoutChangeDefiniton.Detach();
            }

            if (m_statusChangeDefiniton != null)
            {
                m_statusChangeDefiniton.Detach();
            }

            // Clearing the fields drops the references to the COM button definitions and the
            // command bar. This lets them be released before the collection below runs.
            m_loginButton = null;
            m_logoutButton = null;
            m_statusButton = null;
            m_loginButtonDef = null;
            m_logoutButtonDef = null;
            m_statusButtonDef = null;
            m_loginChangeDefiniton = null;
            m_logoutChangeDefiniton = null;
            m_statusChangeDefiniton = null;
            m_environmentsFileMenu = null;
            m_dmserverPopUpCmdBar = null;

            // This runs whether or not Activate reached CreateChangeProcessorWrapper.
            DeleteChangeProcessorWrapper();

			//Release references
            if (System.Runtime.InteropServices.Marshal.IsComObject(m_InventorApplication))
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_InventorApplication);
			// The application object is released only if it is a runtime-callable wrapper, and the
			// field is cleared either way.
			m_InventorApplication = null;

			//Perform garbage collection to make sure Inventor actually unloads this module. 
			//Inventor unloads the dll when there are no longer any active objects exposed 
			//to Inventor.

			System.GC.WaitForPendingFinalizers();
			// Pending finalizers run first, and the collection then reclaims objects that are now
			// unreachable.
			System.GC.Collect();
		}

		// This property is provided to allow the AddIn to expose an API
		// of its own to other programs. Typically, this  would be done by
		// implementing the AddIn's API interface in a class and returning

		// that class object through this property.
		public object Automation
		{
			// This property is provided to allow the AddIn to expose an

			// API of its own to other programs. Typically, this  would be
			// done by implementing the AddIn's API interface in a class
			// and returning

			// that class object through this property.
			get
			{
				// Returning null means the add-in exposes no automation API to other programs.
				return null;
			}
		}
		#endregion
        #region Private Methods

        /// <summary>
        /// Keeps the pop-up bar in step with EdmSecurity.RegisteredAddinsCount. When the count is
        /// above zero, it creates the bar if none is held, makes sure the bar has three buttons,
        /// and inserts the bar into each listed file menu that lacks it. When the count is zero, it
        /// only deletes the bar's control from each file menu and keeps the bar for reuse. An
        /// exception at any step ends the whole update silently.
        /// </summary>
        internal void UpdateMenus()
        {
            if (m_InventorApplication == null)
            {
                return;
            }

            if (m_environmentsFileMenu.Count < 1)
            {
                return;
            }

            Inventor.UserInterfaceManager oUserInterfaceManager;
            oUserInterfaceManager = m_InventorApplication.UserInterfaceManager;

            try
            {
                // add menu only if an addin area is registered.
                if (EdmSecurity.Instance.RegisteredAddinsCount > 0)
                {
                    // add command bar only if required
                    if (m_dmserverPopUpCmdBar == null)
                    {
                        string name = m_resourceUtil.GetString("Data Management Server");
                        m_dmserverPopUpCmdBar = oUserInterfaceManager.CommandBars.Add(name, m_dmserverPopUpCmdBarInternalName, Inventor.CommandBarTypeEnum.kPopUpCommandBar, kAddinGUID_RegFormat);
                    }
                    // Exactly three controls counts as fully populated. Any other count, for
                    // example one control left from an interrupted run, is cleared so that the
                    // block below adds all three buttons again.
                    if (m_dmserverPopUpCmdBar.Controls.Count != 3)
                    {
                        foreach (Inventor.CommandBarControl ctrl in m_dmserverPopUpCmdBar.Controls)
                        {
                            ctrl.Delete();
                        }
                    }

                    // populate controls
                    if (m_dmserverPopUpCmdBar.Controls.Count <= 0)
                    {
                        m_dmserverPopUpCmdBar.Controls.AddButton(m_loginButtonDef, 0);
                        m_dmserverPopUpCmdBar.Controls.AddButton(m_logoutButtonDef, 0);
                        m_dmserverPopUpCmdBar.Controls.AddButton(m_statusButtonDef, 0);
                    }

                    foreach (string menu in m_environmentsFileMenu)
                    {
                        Inventor.CommandBar environmentFileMenu = oUserInterfaceManager.CommandBars[menu] as Inventor.CommandBar;

                        // A menu already holding the pop-up is skipped, so repeated calls from the
                        // registration events do not add duplicates.
                        if (!CommandBarControlExists(environmentFileMenu, m_dmserverPopUpCmdBarInternalName))
                        {

                            // "File | Vault | Login..."
                            // "File | Vault | Logout..."
                            // "File | Vault | Status..."
                            if (CommandBarControlExists(environmentFileMenu, "VaultMenuPopup"))
                            {
                                Inventor.CommandBarControl vaultMenuPopupCtrl = environmentFileMenu.Controls["VaultMenuPopup"] as Inventor.CommandBarControl;
                                // The pop-up is added at the index of the existing Vault pop-up
                                // control. If that control is absent, the block below uses the
                                // index of the projects command instead.
                                environmentFileMenu.Controls.AddPopup(m_dmserverPopUpCmdBar, vaultMenuPopupCtrl.index);
                            }
                            // "File | Vault Projects..."
                            // "File | Login..."
                            // "File | Logout..."
                            // "File | Status..."
                            else
                            {
                                Inventor.CommandBarControl appProjCmdBarCtrl = environmentFileMenu.Controls["AppProjectsCmd"] as Inventor.CommandBarControl;
                                environmentFileMenu.Controls.AddPopup(m_dmserverPopUpCmdBar, appProjCmdBarCtrl.index);
                            }

                        }
                    }
                }
                else
                {
                    // remove if command bar exists
                    if (m_dmserverPopUpCmdBar != null)
                    {
                        // Only the control placed in each file menu is deleted.
                        // m_dmserverPopUpCmdBar stays set, so a later registration puts the same
                        // bar back without creating it again.
                        foreach (string menu in m_environmentsFileMenu)
                        {
                            Inventor.CommandBar environmentFileMenu = oUserInterfaceManager.CommandBars[menu] as Inventor.CommandBar;

                            if (CommandBarControlExists(environmentFileMenu, m_dmserverPopUpCmdBarInternalName))
                            {
                                Inventor.CommandBarControl dmserverCmdBarCtrl = environmentFileMenu.Controls[m_dmserverPopUpCmdBarInternalName] as Inventor.CommandBarControl;
                                dmserverCmdBarCtrl.Delete();
                            }
                        }
                    }

                }
            }
            catch (System.Exception )
            {
            }
 
        }

        /// <summary>
        /// Relies on the Controls indexer throwing for an unknown name. Any exception, including
        /// one from a null cmdBar, is reported as false.
        /// </summary>
        internal bool CommandBarControlExists(Inventor.CommandBar cmdBar, string cmdBarCtrlName)
        {
            bool exists = true;
            try
            {
                CommandBarControl cmdBarCtrl = cmdBar.Controls[cmdBarCtrlName];
            }
            catch (System.Exception )
            {
                exists = false;
            }
            return exists;
        }

        #endregion 

        #region Event Handlers
        /// <summary>
        /// After sign-in, log-in is disabled and log-out and status are enabled. Each definition is
        /// checked for null because Activate may have failed before creating it.
        /// </summary>
        private void OnEdmSignIn(System.Object sender, System.EventArgs e)
        {
            if (m_loginButtonDef != null)
            {
                m_loginButtonDef.Enabled = false;
            }

            if (m_logoutButtonDef != null)
            {
                m_logoutButtonDef.Enabled = true;
            }

            if (m_statusButtonDef != null)
            {
                m_statusButtonDef.Enabled = true;
            }
        }

        /// <summary>
        /// Mirrors OnEdmSignIn and restores the signed-out state that Activate sets at start-up.
        /// </summary>
        private void OnEdmSignOut(System.Object sender, System.EventArgs e)
        {
            if (m_loginButtonDef != null)
            {
                m_loginButtonDef.Enabled = true;
            }

            if (m_logoutButtonDef != null)
            {
                m_logoutButtonDef.Enabled = false;
            }

            if (m_statusButtonDef != null)
            {
                m_statusButtonDef.Enabled = false;
            }
        }

        /// <summary>
        /// Registering an add-in changes the count that UpdateMenus tests, so the pop-up may now
        /// need to be added.
        /// </summary>
        private void OnAddinRegistered(System.Object sender, System.EventArgs e)
        {
            UpdateMenus();
        }

        /// <summary>
        /// Unregistering can bring the count to zero, in which case UpdateMenus removes the pop-up
        /// from the file menus.
        /// </summary>
        private void OnAddinUnregistered(System.Object sender, System.EventArgs e)
        {
            UpdateMenus();
        }
        #endregion
    }
}
