using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// The running client application as the common dialogs see it: its product name, the help
	/// file its dialogs use and who shows help. An application object becomes the current one
	/// (CommonApp.Instance) through MakeCurrent, which also raises Initializing.
	/// </summary>
	public class ApplicationClass
	{
		/// <summary>
		/// Shows help for ctl: helpNamespace is the help file, helpKeyword the topic (may be empty).
		/// </summary>
		public delegate void HelpRequestedHandler(Control ctl, Point mousePos, string helpNamespace, string helpKeyword);

		/// <summary>
		/// Raised when an application object becomes the current one; sender is that object.
		/// </summary>
		public static event EventHandler Initializing;

		private string m_productName = String.Empty;
		private string m_dialogHelpNamespace = String.Empty;
		private HelpRequestedHandler m_helpRequested;

		public ApplicationClass()
		{
		}

		public string ProductName
		{
			get { return m_productName; }
			set { m_productName = value; }
		}

		/// <summary>
		/// The help file of the common dialogs.
		/// </summary>
		public string DialogHelpNamespace
		{
			get { return m_dialogHelpNamespace; }
			set { m_dialogHelpNamespace = value; }
		}

		/// <summary>
		/// When set, help requests go to this handler instead of the Windows Forms help.
		/// </summary>
		public HelpRequestedHandler HelpRequested
		{
			get { return m_helpRequested; }
			set { m_helpRequested = value; }
		}

		/// <summary>
		/// Makes this object CommonApp.Instance and raises Initializing with it as sender.
		/// </summary>
		protected void MakeCurrent()
		{
			CommonApp.m_instance = this;
			EventHandler handler = Initializing;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		/// <summary>
		/// Shows the dialog help topic helpKeyword for ctl. Without a handler and without a help
		/// file nothing is shown.
		/// </summary>
		internal void ShowHelp(Control ctl, string helpKeyword)
		{
			if (m_helpRequested != null)
			{
				m_helpRequested(ctl, Control.MousePosition, m_dialogHelpNamespace, helpKeyword);
				return;
			}
			if (m_dialogHelpNamespace == null || m_dialogHelpNamespace.Length == 0)
				return;
			if (helpKeyword != null && helpKeyword.Length > 0)
				Help.ShowHelp(ctl, m_dialogHelpNamespace, helpKeyword);
			else
				Help.ShowHelp(ctl, m_dialogHelpNamespace);
		}
	}

	/// <summary>
	/// The current application object and the user's preferences, shared by every dialog in the
	/// process.
	/// </summary>
	public class CommonApp
	{
		internal static ApplicationClass m_instance;
		private static GlobalPreferences m_globalPreferences;

		/// <summary>
		/// The current application; a plain one is made when no application has started.
		/// </summary>
		public static ApplicationClass Instance
		{
			get
			{
				if (m_instance == null)
					m_instance = new ApplicationClass();
				return m_instance;
			}
		}

		/// <summary>
		/// The user's global preferences, loaded from their file on first use.
		/// </summary>
		public static GlobalPreferences GlobalPreferences
		{
			get
			{
				if (m_globalPreferences == null)
				{
					GlobalPreferences preferences = new GlobalPreferences();
					preferences.Load(String.Empty);
					m_globalPreferences = preferences;
				}
				return m_globalPreferences;
			}
		}
	}
}
