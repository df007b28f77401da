using System;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// The buttons of a CommonMessageBox; OK, Ok and Okay are the same single OK button.
	/// </summary>
	public enum ButtonType
	{
		OK,
		Ok = OK,
		Okay = OK,
		YesNo
	}

	/// <summary>
	/// Message boxes titled with the product name unless a title is given.
	/// </summary>
	public class CommonMessageBox
	{
		public static DialogResult Show(Exception ex)
		{
			return Show(ex.Message, null, ButtonType.OK, MessageBoxIcon.Error);
		}

		public static DialogResult Show(string text)
		{
			return Show(text, null, ButtonType.OK, MessageBoxIcon.None);
		}

		public static DialogResult Show(string text, string title)
		{
			return Show(text, title, ButtonType.OK, MessageBoxIcon.None);
		}

		public static DialogResult Show(string text, string title, ButtonType buttons)
		{
			return Show(text, title, buttons, buttons == ButtonType.YesNo ? MessageBoxIcon.Question : MessageBoxIcon.None);
		}

		public static DialogResult Show(string text, string title, ButtonType buttons, MessageBoxIcon icon)
		{
			if (title == null || title.Length == 0)
				title = CommonApp.Instance.ProductName;
			MessageBoxButtons boxButtons = (buttons == ButtonType.YesNo) ? MessageBoxButtons.YesNo : MessageBoxButtons.OK;
			return MessageBox.Show(text, title, boxButtons, icon);
		}
	}
}
