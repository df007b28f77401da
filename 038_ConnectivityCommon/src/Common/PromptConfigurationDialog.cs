/*
 * Works on a copy of the answers. The constructor copies each prompt's remembered answer into
 * m_answers by id, the combo box changes only that copy and the list's Answer column, and the OK
 * click alone writes the copy back to the items and saves it through the manager. UpdateAnswerList
 * refills the combo box for the selected row, with m_filling set so the refill is not taken as the
 * user's choice.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>
	/// Lists a prompt manager's prompts with their remembered answers and lets the user change
	/// them: "Always ask" or an answer the prompt may remember. OK stores the changes through the
	/// manager; Cancel drops them.
	/// </summary>
	public class PromptConfigurationDialog : CommonDialog
	{
		private const string ALWAYS_ASK = "Always ask";

		private PromptManager m_promptManager;
		private Hashtable m_answers = new Hashtable();
		private ListView m_promptList;
		private ComboBox m_answerComboBox;
		private Label m_answerLabel;
		private Button m_okButton;
		private Button m_cancelButton;
		private Button m_helpButton;
		/// <summary>
		/// True while UpdateAnswerList refills the combo box; the combo's change handler returns at
		/// once while it is set.
		/// </summary>
		private bool m_filling = false;

		public PromptConfigurationDialog(PromptManager promptManager)
		{
			m_promptManager = promptManager;
			InitializeComponent();

			foreach (PromptItem item in m_promptManager.PromptItems)
			{
				// Keyed by id, so a later item with the same id would overwrite the earlier copy.
				m_answers[item.Id] = item.UserResponse;
				ListViewItem row = new ListViewItem(new string[] { item.Context, item.Text, AnswerText(item.UserResponse) });
				row.Tag = item;
				m_promptList.Items.Add(row);
			}
			if (m_promptList.Items.Count > 0)
				m_promptList.Items[0].Selected = true;
			// Run after the selection, so an empty list leaves the combo box empty and disabled.
			UpdateAnswerList();
		}

		private void InitializeComponent()
		{
			m_promptList = new ListView();
			m_answerLabel = new Label();
			m_answerComboBox = new ComboBox();
			m_okButton = new Button();
			m_cancelButton = new Button();
			m_helpButton = new Button();
			SuspendLayout();

			m_promptList.Name = "m_promptList";
			m_promptList.View = View.Details;
			m_promptList.FullRowSelect = true;
			m_promptList.HideSelection = false;
			m_promptList.MultiSelect = false;
			m_promptList.Location = new Point(12, 12);
			m_promptList.Size = new Size(496, 220);
			m_promptList.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			m_promptList.Columns.Add("Command", 130);
			m_promptList.Columns.Add("Prompt", 240);
			m_promptList.Columns.Add("Answer", 110);
			m_promptList.SelectedIndexChanged += new EventHandler(m_promptList_SelectedIndexChanged);

			m_answerLabel.Text = "Answer:";
			m_answerLabel.Location = new Point(12, 244);
			m_answerLabel.Size = new Size(60, 20);
			m_answerLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;

			m_answerComboBox.Name = "m_answerComboBox";
			m_answerComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
			m_answerComboBox.Location = new Point(76, 240);
			m_answerComboBox.Size = new Size(160, 21);
			m_answerComboBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			m_answerComboBox.SelectedIndexChanged += new EventHandler(m_answerComboBox_SelectedIndexChanged);

			m_okButton.Name = "m_okButton";
			m_okButton.Text = "OK";
			m_okButton.Location = new Point(271, 276);
			m_okButton.Size = new Size(75, 25);
			m_okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			m_okButton.Click += new EventHandler(m_okButton_Click);

			m_cancelButton.Name = "m_cancelButton";
			m_cancelButton.Text = "Cancel";
			m_cancelButton.DialogResult = DialogResult.Cancel;
			m_cancelButton.Location = new Point(352, 276);
			m_cancelButton.Size = new Size(75, 25);
			m_cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

			m_helpButton.Name = "m_helpButton";
			m_helpButton.Text = "Help";
			m_helpButton.Location = new Point(433, 276);
			m_helpButton.Size = new Size(75, 25);
			m_helpButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			m_helpButton.Click += new EventHandler(m_helpButton_Click);

			AcceptButton = m_okButton;
			CancelButton = m_cancelButton;
			ClientSize = new Size(520, 313);
			Controls.Add(m_promptList);
			Controls.Add(m_answerLabel);
			Controls.Add(m_answerComboBox);
			Controls.Add(m_okButton);
			Controls.Add(m_cancelButton);
			Controls.Add(m_helpButton);
			MinimizeBox = false;
			MaximizeBox = false;
			Name = "PromptConfigurationDialog";
			StartPosition = FormStartPosition.CenterParent;
			Text = "Prompts";
			HelpRequested += new HelpEventHandler(PromptConfigurationDialog_HelpRequested);
			ResumeLayout(false);
		}

		private static string AnswerText(EPromptResponse response)
		{
			// None shows as "Always ask"; any other answer shows as its enum name, e.g. Yes as
			// "Yes".
			return (response == EPromptResponse.None) ? ALWAYS_ASK : response.ToString();
		}

		private PromptItem SelectedItem
		{
			get
			{
				if (m_promptList.SelectedItems.Count == 0)
					return null;
				return (PromptItem)m_promptList.SelectedItems[0].Tag;
			}
		}

		/// <summary>
		/// Offers "Always ask" and each answer the selected prompt may remember.
		/// </summary>
		private void UpdateAnswerList()
		{
			m_filling = true;
			m_answerComboBox.Items.Clear();
			PromptItem item = SelectedItem;
			m_answerComboBox.Enabled = (item != null);
			if (item != null)
			{
				m_answerComboBox.Items.Add(ALWAYS_ASK);
				foreach (EPromptResponse response in item.Responses)
				{
					if (item.CanRemember(response))
						m_answerComboBox.Items.Add(response.ToString());
				}
				// The current answer is added even when the prompt could not remember it, e.g. a
				// stored Help under a restriction (Help, CheckForDontAskAgain), so the combo can
				// still show it.
				string current = AnswerText((EPromptResponse)m_answers[item.Id]);
				if (!m_answerComboBox.Items.Contains(current))
					m_answerComboBox.Items.Add(current);
				m_answerComboBox.SelectedItem = current;
			}
			m_filling = false;
		}

		private void m_promptList_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdateAnswerList();
		}

		private void m_answerComboBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			PromptItem item = SelectedItem;
			if (m_filling || item == null || m_answerComboBox.SelectedItem == null)
				return;
			string text = (string)m_answerComboBox.SelectedItem;
			// Enum.Parse succeeds because every combo entry other than ALWAYS_ASK is the ToString
			// of an EPromptResponse.
			EPromptResponse response = (text == ALWAYS_ASK) ? EPromptResponse.None : (EPromptResponse)Enum.Parse(typeof(EPromptResponse), text);
			m_answers[item.Id] = response;
			// Column 2 is the Answer column; it keeps the list in step with m_answers before OK.
			m_promptList.SelectedItems[0].SubItems[2].Text = AnswerText(response);
		}

		private void m_okButton_Click(object sender, EventArgs e)
		{
			foreach (PromptItem item in m_promptManager.PromptItems)
			{
				// Prompts registered after the dialog opened have no entry here and keep their own
				// answers.
				if (m_answers.ContainsKey(item.Id))
					item.UserResponse = (EPromptResponse)m_answers[item.Id];
			}
			// Writes every registered item's answer, changed or not, and saves the preferences
			// file.
			m_promptManager.SavePromptItems();
			DialogResult = DialogResult.OK;
			Close();
		}

		private void m_helpButton_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}

		private void PromptConfigurationDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			ShowHelp();
			// Marked handled so the help request goes no further.
			hlpevent.Handled = true;
		}
	}
}
