/*
 * Sets up the add-in's application identity, help location and access to the shared vault
 * connection manager. The constructor hooks the application Initializing event and then starts the
 * vault explorer application base. When that event fires, the handler sets the product name,
 * initializes VaultCommon and works out the help directory. The help directory then feeds both
 * HelpRequested and the lazily cached VaultConnectionManager.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using Connectivity.Common.Vault;
using Connectivity.Common;
using Connectivity.Application.VaultBase ;


namespace Connectivity.InventorAddin.EdmAddin
{
	/// <summary>
	/// Implementation of  EdmAppProvider
	/// </summary>
	internal class EdmAppProvider
	{
		private string m_helpDirectory;
		private VaultConnectionManager m_vaultManager;
        /// <summary>
        /// Holds 12 until SetInventorMajorVersion stores a caller's value.
        /// </summary>
        private int m_inventorMajorVersion = 12;

		/// <summary>
		/// The Initializing handler is attached before VaultExplorerAppBase.Initialize runs, so it
		/// is already in place if that initialization raises the event.
		/// </summary>
		public EdmAppProvider()
		{
			//Hook application level events
			Connectivity.Common.ApplicationClass.Initializing += new EventHandler(ApplicationClass_Initializing);
            
            //Create new instance of application
            VaultExplorerAppBase.Initialize();
			VaultExplorerAppBase.Instance.ProductName = AppName;
		}

		private void ApplicationClass_Initializing(object sender, System.EventArgs e)
		{
			// The cast throws InvalidCastException if the event is raised by any other sender
			// type.
			Connectivity.Application.VaultBase.ApplicationClass app = (Connectivity.Application.VaultBase.ApplicationClass)sender;
			app.ProductName = AppName;

			VaultCommon.Initialize();

			Assembly asm = Assembly.GetExecutingAssembly();
			// The help folder is a "PSS" sibling of the assembly's folder. For example,
			// C:\A\Addins\x.dll gives C:\A\Addins, then C:\A, then C:\A\PSS.
			m_helpDirectory = Path.GetDirectoryName(asm.Location);
            m_helpDirectory = Path.GetDirectoryName(m_helpDirectory);
            m_helpDirectory = Path.Combine(m_helpDirectory, "PSS");
		}

		internal GlobalPreferences GlobalPreferences
		{ 
			get{ return CommonApp.GlobalPreferences; }
		}

		internal VaultConnectionManager VaultConnectionManager
		{ 
			get
			{
				// The shared manager is cached on first access. Its HelpFilePath is copied from
				// m_helpDirectory, which stays null until the Initializing handler has run.
				if (m_vaultManager == null)
				{
					LoginPreferences loginPrefs;
					if (VaultExplorerAppBase.Instance.VaultManager.LoginPreferences != null)
						loginPrefs = VaultExplorerAppBase.Instance.VaultManager.LoginPreferences;
					else
						loginPrefs = LoginPreferences.Create();

					m_vaultManager = VaultExplorerAppBase.Instance.VaultManager;
					m_vaultManager.HelpFilePath = this.m_helpDirectory;
 				}
				return m_vaultManager;
			}
		}

		internal void HelpRequested(System.Windows.Forms.Control ctl, System.Drawing.Point mousePos, string helpNamespace, 
										string helpKeyword)
		{					
			// helpNamespace is a file name resolved inside the help folder. A null or empty
			// keyword opens the file without a topic lookup.
			string path = Path.Combine(m_helpDirectory, helpNamespace);
			if (helpKeyword != null && helpKeyword != String.Empty)
				Help.ShowHelp(ctl, path, helpKeyword);
			else
				Help.ShowHelp(ctl, path);
		}


		internal string AppName
		{
			get { return  "Autodesk Inventor 2008";}
		}

        internal void SetInventorMajorVersion(int majorVersion)
        {
            this.m_inventorMajorVersion = majorVersion;
        }

		internal string DialogHelpNameSpace
		{get {return "ADMInvVault_5_0.chm"; }}
	}
}
