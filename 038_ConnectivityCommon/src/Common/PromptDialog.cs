/*
 * Builds its whole layout in the constructor from one PromptItem: the icon by style, the title
 * from the item or the product name, the check box shown and ticked by the instruction flags, and
 * a right-aligned row with one button per entry of Responses. A button click records the button's
 * Tag as the answer and closes with OK; closing any other way keeps the preset Esc answer. The
 * caller reads Response and DontAskAgain after ShowDialog returns.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// Asks one prompt: its text, a button per answer and, when the prompt allows it, the
	/// "don't ask again" box.
	/// </summary>
	internal class PromptDialog : Form
	{
		private PromptItem m_item;
		private EPromptResponse m_response;
		private CheckBox m_dontAskCheckBox;

		public PromptDialog(PromptItem item)
		{
			m_item = item;
			// Preset so that closing without a button returns the Esc answer; an Esc answer of
			// None becomes Cancel.
			m_response = item.EscResponse == EPromptResponse.None ? EPromptResponse.Cancel : item.EscResponse;

			Text = (item.Title != null && item.Title.Length > 0) ? item.Title : CommonApp.Instance.ProductName;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(420, 150);

			PictureBox icon = new PictureBox();
			icon.Image = (item.Style == EPromptStyle.Information ? SystemIcons.Information : SystemIcons.Warning).ToBitmap();
			icon.Location = new Point(12, 12);
			icon.Size = new Size(32, 32);
			Controls.Add(icon);

			Label text = new Label();
			text.Name = "m_textLabel";
			text.Text = item.Text;
			text.Location = new Point(56, 12);
			text.Size = new Size(352, 64);
			Controls.Add(text);

			m_dontAskCheckBox = new CheckBox();
			m_dontAskCheckBox.Name = "m_dontAskCheckBox";
			m_dontAskCheckBox.Text = "Don't ask me again";
			m_dontAskCheckBox.Location = new Point(56, 80);
			m_dontAskCheckBox.Size = new Size(352, 20);
			m_dontAskCheckBox.Visible = (item.Instruction & EPromptInstruction.CheckForDontAskAgain) != 0;
			m_dontAskCheckBox.Checked = (item.Instruction & EPromptInstruction.CheckboxChecked) != 0;
			Controls.Add(m_dontAskCheckBox);

			EPromptResponse[] responses = item.Responses;
			// Buttons are 75 wide with a 6-pixel gap (an 81 step); with four answers the first
			// starts at 420 - 12 - 324 = 84.
			int x = ClientSize.Width - 12 - responses.Length * 81;
			foreach (EPromptResponse response in responses)
			{
				Button button = new Button();
				button.Name = "m_" + response + "Button";
				button.Text = response.ToString();
				button.Tag = response;
				button.Location = new Point(x, 112);
				button.Size = new Size(75, 25);
				button.Click += new EventHandler(Button_Click);
				Controls.Add(button);
				// Enter then picks the default answer, and OnShown gives its button the focus.
				if (response == item.DefaultResponse)
					AcceptButton = button;
				x += 81;
			}
		}

		/// <summary>
		/// The answer given; the Esc answer (Cancel when it has none) if the prompt was closed.
		/// </summary>
		public EPromptResponse Response
		{
			get { return m_response; }
		}

		public bool DontAskAgain
		{
			// A ticked box counts only when it is shown: CheckboxChecked without
			// CheckForDontAskAgain gives false.
			get { return (m_item.Instruction & EPromptInstruction.CheckForDontAskAgain) != 0 && m_dontAskCheckBox.Checked; }
		}

		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);
			Button accept = AcceptButton as Button;
			if (accept != null)
				accept.Focus();
		}

		private void Button_Click(object sender, EventArgs e)
		{
			// Tag holds the EPromptResponse set when the button was made.
			m_response = (EPromptResponse)((Button)sender).Tag;
			DialogResult = DialogResult.OK;
			Close();
		}
	}
}
