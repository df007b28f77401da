using System;
using System.Windows.Forms;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// The details of a scan of files before check-in: a list of messages, one per line, and
	/// the chosen line.
	/// </summary>
	public class ViewDetail : UserControl
	{
		private readonly ListBox m_details = new ListBox();

		public event EventHandler DetailIndexChanged;

		public ViewDetail()
		{
			m_details.Dock = DockStyle.Fill;
			m_details.HorizontalScrollbar = true;
			m_details.IntegralHeight = false;
			m_details.SelectedIndexChanged += delegate(object sender, EventArgs e)
			{
				EventHandler handler = DetailIndexChanged;
				if (handler != null)
					handler(this, e);
			};
			Controls.Add(m_details);
		}

		/// <summary>Empties the list for a new scan.</summary>
		public void InitCheckinDetails()
		{
			m_details.Items.Clear();
		}

		/// <summary>Adds a message; each of its lines becomes an entry.</summary>
		public void AppendMessageText(string text)
		{
			if (text == null)
				return;
			foreach (string line in text.Replace("\r\n", "\n").Split('\n'))
			{
				if (line.Length > 0)
					m_details.Items.Add(line);
			}
		}

		public int DetailSelectedIndex
		{
			get { return m_details.SelectedIndex; }
		}

		public int DetailCount
		{
			get { return m_details.Items.Count; }
		}
	}
}
