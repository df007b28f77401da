using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// A modal progress window: a line of text over a progress bar.
	/// </summary>
	public class CommonProgressDlg : Form
	{
		/// <summary>
		/// The longest label text FormatLabelText leaves whole.
		/// </summary>
		public const int MaxLabelLength = 60;

		protected Label m_label;
		protected ProgressBar m_progressBar;

		public CommonProgressDlg()
		{
			m_label = new Label();
			m_progressBar = new ProgressBar();
			m_label.Location = new Point(12, 12);
			m_label.Size = new Size(360, 32);
			m_progressBar.Location = new Point(12, 50);
			m_progressBar.Size = new Size(360, 20);
			ClientSize = new Size(384, 84);
			Controls.Add(m_label);
			Controls.Add(m_progressBar);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = CommonApp.Instance.ProductName;
		}

		/// <summary>
		/// Shortens text to MaxLabelLength characters by putting "..." in place of the middle
		/// parts between separators, keeping the first part and the last one (a path's root
		/// and file name).
		/// </summary>
		public static string FormatLabelText(string text, char separator)
		{
			if (text == null || text.Length <= MaxLabelLength)
				return text;

			int first = text.IndexOf(separator);
			int last = text.LastIndexOf(separator);
			if (first >= 0 && last > first)
			{
				string head = text.Substring(0, first + 1);
				string tail = text.Substring(last);
				if (head.Length + 3 + tail.Length <= MaxLabelLength)
				{
					// Keep as many middle parts from the end as still fit.
					string middle = text.Substring(first + 1, last - first - 1);
					while (head.Length + 3 + middle.Length + tail.Length > MaxLabelLength)
					{
						int next = middle.IndexOf(separator);
						if (next < 0)
						{
							middle = String.Empty;
							break;
						}
						middle = middle.Substring(next + 1);
					}
					return head + "..." + ((middle.Length > 0) ? separator + middle : String.Empty) + tail;
				}
			}
			return "..." + text.Substring(text.Length - (MaxLabelLength - 3));
		}
	}
}
