using System;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// The explorer application behind ExplorerApp.Application: the main window, the object types
	/// and the application-wide events.
	/// </summary>
	public class ExplorerMainApplication
	{
		private readonly ExplorerTypeManager m_typeManager = new ExplorerTypeManager();
		private ExplorerForm m_form;
		private string m_title = string.Empty;

		/// <summary>Raised after a command changed objects (what it added, removed or updated).</summary>
		public event EventHandler<DataChangeEventArgs> DataChange;

		/// <summary>Raised once when the application exits.</summary>
		public event EventHandler ApplicationExit;

		internal ExplorerMainApplication()
		{
		}

		public ExplorerTypeManager ExplorerTypeManager
		{
			get { return m_typeManager; }
		}

		/// <summary>The main window; null until the host made it.</summary>
		public ExplorerForm ExplorerForm
		{
			get { return m_form; }
			set
			{
				m_form = value;
				if (m_form != null)
					m_form.Text = m_title;
			}
		}

		public string Title
		{
			get { return m_title; }
			set
			{
				m_title = value;
				if (m_form != null)
					m_form.Text = value;
			}
		}

		public Cursor Cursor
		{
			get { return m_form != null ? m_form.Cursor : Cursor.Current; }
			set
			{
				if (m_form != null)
					m_form.Cursor = value;
				Cursor.Current = value;
			}
		}

		/// <summary>Re-reads the navigation tree and the active view.</summary>
		public void RefreshForm()
		{
			if (m_form != null)
				m_form.RefreshContents();
		}

		/// <summary>Tells listeners what a command changed.</summary>
		public void OnDataChange(ChangeList changes)
		{
			EventHandler<DataChangeEventArgs> handler = DataChange;
			if (handler != null)
				handler(this, new DataChangeEventArgs(changes));
		}

		public void OnApplicationExit()
		{
			EventHandler handler = ApplicationExit;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}

	public class DataChangeEventArgs : EventArgs
	{
		public DataChangeEventArgs(ChangeList changeList)
		{
			ChangeList = changeList;
		}

		public ChangeList ChangeList { get; private set; }
	}
}
