using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// Base of the client's dialogs: help through the application's help file (HelpKeyword names
	/// the topic) and, with PersistLocation, a window position kept in the global preferences.
	/// </summary>
	public class CommonDialog : Form
	{
		private const string LOCATION_CATEGORY = "DialogLocations";

		/// <summary>
		/// Made before the subclass's InitializeComponent runs, which sets its help values.
		/// </summary>
		protected HelpProvider m_helpProviderDialog;
		private string m_helpKeyword = String.Empty;
		private bool m_persistLocation = false;

		public CommonDialog()
		{
			m_helpProviderDialog = new HelpProvider();
			ShowInTaskbar = false;
		}

		/// <summary>
		/// The help topic ShowHelp opens.
		/// </summary>
		[Category("Help"), DefaultValue("")]
		public string HelpKeyword
		{
			get { return m_helpKeyword; }
			set { m_helpKeyword = value; }
		}

		/// <summary>
		/// Whether the dialog reopens where the user last closed it.
		/// </summary>
		[DefaultValue(false)]
		public bool PersistLocation
		{
			get { return m_persistLocation; }
			set { m_persistLocation = value; }
		}

		/// <summary>
		/// Opens the dialog's help topic in the application's dialog help file.
		/// </summary>
		public void ShowHelp()
		{
			CommonApp.Instance.ShowHelp(this, m_helpKeyword);
		}

		protected override void OnLoad(EventArgs e)
		{
			if (m_persistLocation)
			{
				string stored = CommonApp.GlobalPreferences.Get(LOCATION_CATEGORY, Name, String.Empty);
				string[] parts = stored.Split(',');
				int x, y;
				if (parts.Length == 2 && Int32.TryParse(parts[0], out x) && Int32.TryParse(parts[1], out y))
				{
					StartPosition = FormStartPosition.Manual;
					Location = new Point(x, y);
				}
			}
			base.OnLoad(e);
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			if (m_persistLocation)
				CommonApp.GlobalPreferences.Set(LOCATION_CATEGORY, Name, Location.X + "," + Location.Y);
			base.OnFormClosed(e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && m_helpProviderDialog != null)
			{
				m_helpProviderDialog.Dispose();
				m_helpProviderDialog = null;
			}
			base.Dispose(disposing);
		}
	}
}
