using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// Asks for another name when the file's name is already used by a definition of this type.
	/// The proposed key is filled in; Key holds the name typed after OK.
	/// </summary>
	internal class AttachNewKeyDialog : Form
	{
		private Label labelMessage;
		private TextBox textBoxKey;
		private Button btn_ok;
		private Button btn_cancel;

		public AttachNewKeyDialog(string key, string file, string ext)
		{
			labelMessage = new Label();
			textBoxKey = new TextBox();
			btn_ok = new Button();
			btn_cancel = new Button();

			Text = String.Format(LocalResources.GetString("IDS_NEWKEYTITLE"), ext);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 130);

			labelMessage.Name = "labelMessage";
			labelMessage.SetBounds(12, 12, 336, 44);
			labelMessage.Text = String.Format(LocalResources.GetString("IDS_NEWKEYMESSAGE"), System.IO.Path.GetFileName(file), ext);
			textBoxKey.Name = "textBoxKey";
			textBoxKey.SetBounds(12, 62, 336, 20);
			textBoxKey.Text = key;
			textBoxKey.TextChanged += new EventHandler(textBoxKey_TextChanged);
			btn_ok.Name = "btn_ok";
			btn_ok.Text = LocalResources.GetString("IDS_OK");
			btn_ok.DialogResult = DialogResult.OK;
			btn_ok.SetBounds(192, 96, 75, 23);
			btn_cancel.Name = "btn_cancel";
			btn_cancel.Text = LocalResources.GetString("IDS_CANCEL");
			btn_cancel.DialogResult = DialogResult.Cancel;
			btn_cancel.SetBounds(273, 96, 75, 23);

			Controls.AddRange(new Control[] { labelMessage, textBoxKey, btn_ok, btn_cancel });
			AcceptButton = btn_ok;
			CancelButton = btn_cancel;
		}

		public string Key
		{
			get { return textBoxKey.Text.Trim(); }
		}

		// A blank name can't be a dictionary key.
		private void textBoxKey_TextChanged(object sender, EventArgs e)
		{
			btn_ok.Enabled = textBoxKey.Text.Trim().Length > 0;
		}
	}
}
