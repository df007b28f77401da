/*
 * Holds the explorer's modal forms and the restriction model that one of them shows.
 * ExplorerDialog adds F1 help and remembers a screen position per dialog type in one static table.
 * WizardDialog keeps an ordered list of page titles and types, creates each page the first time it
 * is shown, and lets the shown page refuse Next or Back. RestrictionsDialog builds its text and
 * its buttons only in OnLoad, so its properties and SetMessagesExplicit must be set before it is
 * shown. AdvancedConditionBuilder keeps a list of SearchCondition objects paired by index with the
 * rows of a ListBox.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	using Connectivity.Explorer.Document;

	/// <summary>
	/// Base of the explorer's dialogs: help through the application's help file (F1) and,
	/// with PersistLocation, the dialog reopens where it was last closed.
	/// </summary>
	public class ExplorerDialog : Form
	{
		/// <summary>
		/// Keyed by the concrete dialog type, with a boxed Point as value. It is static, so a
		/// position outlives the dialog that stored it and is shared by every instance of that
		/// type.
		/// </summary>
		private static readonly Hashtable m_locations = new Hashtable();
		protected HelpProvider m_helpProviderDialog;
		private string m_helpKeyword = string.Empty;

		public ExplorerDialog()
		{
			m_helpProviderDialog = new HelpProvider();
			// The namespace is read once, at construction, so this provider keeps whatever value
			// the application had then.
			m_helpProviderDialog.HelpNamespace = ExplorerApp.Instance.DialogHelpNamespace;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
		}

		public string HelpKeyword
		{
			get { return m_helpKeyword; }
			set
			{
				// Null becomes empty, so neither the help provider nor ShowHelp ever receives a
				// null keyword.
				m_helpKeyword = value ?? string.Empty;
				m_helpProviderDialog.SetHelpKeyword(this, m_helpKeyword);
			}
		}

		public bool PersistLocation { get; set; }

		/// <summary>Opens the help file at the dialog's keyword (nothing when there is no help file).</summary>
		public void ShowHelp()
		{
			string ns = ExplorerApp.Instance.DialogHelpNamespace;
			// Nothing opens when the namespace is null or empty or does not name an existing file.
			if (!string.IsNullOrEmpty(ns) && System.IO.File.Exists(ns))
				Help.ShowHelp(this, ns, HelpNavigator.Topic, m_helpKeyword);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			// A type only has an entry after one of its dialogs closed with PersistLocation set,
			// so the first opening still centres on the parent.
			if (PersistLocation && m_locations.Contains(GetType()))
			{
				// Without Manual the form would place itself by CenterParent and ignore the stored
				// Location.
				StartPosition = FormStartPosition.Manual;
				Location = (Point)m_locations[GetType()];
			}
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			if (PersistLocation)
				m_locations[GetType()] = Location;
			base.OnFormClosed(e);
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
	}

	/// <summary>
	/// A dialog that leads through pages (UserControls built with the dialog as argument, shown
	/// in order). Next and Back ask the shown page first; Cancel closes the dialog.
	/// </summary>
	public class WizardDialog : Form
	{
		/// <summary>A page of the wizard.</summary>
		public interface IPage
		{
			/// <summary>
			/// Returning false keeps the wizard on the shown page; from the last page, false on
			/// Next also keeps the dialog open.
			/// </summary>
			bool OnNextButtonPressed(WizardDialog workFlow);
			bool OnBackButtonPressed(WizardDialog workFlow);
		}

		/// <summary>The state of one of the wizard's buttons.</summary>
		public class ButtonStyle
		{
			private readonly Button m_button;

			internal ButtonStyle(Button button)
			{
				m_button = button;
			}

			public bool Enabled
			{
				get { return m_button.Enabled; }
				set { m_button.Enabled = value; }
			}

			public string Text
			{
				get { return m_button.Text; }
				set { m_button.Text = value; }
			}
		}

		/// <summary>
		/// The Control stays null until the page is first shown, and after that it is reused.
		/// </summary>
		private class PageInfo
		{
			public string Title;
			public Type Type;
			public Control Control;
		}

		private readonly ArrayList m_pages = new ArrayList();
		private readonly Panel m_pagePanel = new Panel();
		private readonly System.Windows.Forms.Label m_title = new System.Windows.Forms.Label();
		private readonly Button m_back = new Button();
		private readonly Button m_next = new Button();
		private readonly Button m_cancel = new Button();
		private readonly HelpProvider m_helpProvider = new HelpProvider();
		/// <summary>
		/// -1 means no page has been shown yet; OnLoad moves it to 0 when there are pages.
		/// </summary>
		private int m_current = -1;
		private string m_helpKeyword = string.Empty;

		public WizardDialog()
		{
			Size = new Size(600, 480);
			MinimumSize = new Size(400, 300);
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			m_title.Dock = DockStyle.Top;
			m_title.Height = 32;
			m_title.Font = new Font(Font.FontFamily, 10f, FontStyle.Bold);
			m_title.TextAlign = ContentAlignment.MiddleLeft;
			m_title.BackColor = SystemColors.Window;
			Panel buttons = new Panel();
			buttons.Dock = DockStyle.Bottom;
			buttons.Height = 40;
			m_back.Text = "< Back";
			m_next.Text = "Next >";
			m_cancel.Text = "Cancel";
			m_cancel.Anchor = m_next.Anchor = m_back.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
			// The offsets are taken from the panel's width before it is docked. The right and
			// bottom anchors then keep each button at that distance from the panel's right edge as
			// the form resizes.
			m_cancel.Location = new Point(buttons.Width - 85, 8);
			m_next.Location = new Point(buttons.Width - 175, 8);
			m_back.Location = new Point(buttons.Width - 255, 8);
			buttons.Controls.AddRange(new Control[] { m_back, m_next, m_cancel });
			m_back.Click += delegate { GoBack(); };
			m_next.Click += delegate { GoNext(); };
			// Cancel closes without asking the page, so no IPage callback runs.
			m_cancel.Click += delegate { DialogResult = DialogResult.Cancel; Close(); };
			m_pagePanel.Dock = DockStyle.Fill;
			// Docking runs from the last control added to the first. The title docks to the top
			// and the buttons to the bottom, and the page panel fills what is left; changing this
			// order changes that layout.
			Controls.Add(m_pagePanel);
			Controls.Add(buttons);
			Controls.Add(m_title);
			NextButtonStyle = new ButtonStyle(m_next);
			BackButtonStyle = new ButtonStyle(m_back);
			CancelButtonStyle = new ButtonStyle(m_cancel);
		}

		/// <summary>
		/// The wizard only stores this object; pages can reach it through the WizardDialog they are
		/// given.
		/// </summary>
		public object DataModel { get; set; }
		public ButtonStyle NextButtonStyle { get; private set; }
		public ButtonStyle BackButtonStyle { get; private set; }
		public ButtonStyle CancelButtonStyle { get; private set; }

		public string HelpKeyword
		{
			get { return m_helpKeyword; }
			set { m_helpKeyword = value ?? string.Empty; m_helpProvider.SetHelpKeyword(this, m_helpKeyword); }
		}

		/// <summary>The index of the page shown.</summary>
		public int CurrentPageIndex
		{
			get { return m_current; }
		}

		/// <summary>The page shown, or null.</summary>
		public Control CurrentPage
		{
			get { return m_current < 0 ? null : ((PageInfo)m_pages[m_current]).Control; }
		}

		public int PageCount
		{
			get { return m_pages.Count; }
		}

		/// <summary>
		/// The page is only recorded here. Its type is created in ShowPage through a constructor
		/// that takes the WizardDialog, and it must derive from Control.
		/// </summary>
		public void AddPage(string title, Type pageType)
		{
			PageInfo page = new PageInfo();
			page.Title = title;
			page.Type = pageType;
			m_pages.Add(page);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			// The m_current check stops a repeated load from resetting the wizard. With no pages
			// nothing is shown and CurrentPage stays null.
			if (m_current < 0 && m_pages.Count > 0)
				ShowPage(0);
		}

		/// <summary>Asks the shown page, then shows the next one; after the last one the dialog closes with OK.</summary>
		public void GoNext()
		{
			// A page that does not implement IPage never refuses.
			IPage page = CurrentPage as IPage;
			if (page != null && !page.OnNextButtonPressed(this))
				return;
			// For example, with 3 pages at index 2, 2 + 1 < 3 is false, so the dialog closes with
			// OK.
			if (m_current + 1 < m_pages.Count)
				ShowPage(m_current + 1);
			else
			{
				DialogResult = DialogResult.OK;
				Close();
			}
		}

		public void GoBack()
		{
			IPage page = CurrentPage as IPage;
			if (page != null && !page.OnBackButtonPressed(this))
				return;
			// On the first page, Back does nothing more after the page has agreed.
			if (m_current > 0)
				ShowPage(m_current - 1);
		}

		private void ShowPage(int index)
		{
			PageInfo info = (PageInfo)m_pages[index];
			// The previous page is hidden, not removed, so its controls keep their state when the
			// user returns to it.
			if (CurrentPage != null)
				CurrentPage.Visible = false;
			m_current = index;
			if (info.Control == null)
			{
				// Each page is created once, with the wizard as its only constructor argument, and
				// then docked into the page panel.
				info.Control = (Control)Activator.CreateInstance(info.Type, new object[] { this });
				info.Control.Dock = DockStyle.Fill;
				m_pagePanel.Controls.Add(info.Control);
			}
			info.Control.Visible = true;
			m_title.Text = info.Title;
		}
	}

	/// <summary>Shows restriction groups: a title, a message, details and the list of objects with their restrictions.</summary>
	public class RestrictionsDialog : Form
	{
		public enum DialogType
		{
			Information,
			Warning,
			Error
		}

		public enum ButtonConfiguration
		{
			OK,
			/// <summary>
			/// Ok is a second name for the same value, so Ok and OK compare equal.
			/// </summary>
			Ok = OK,
			OKCancel,
			YesNo
		}

		private readonly ArrayList m_groups;
		private readonly System.Windows.Forms.Label m_message = new System.Windows.Forms.Label();
		private readonly TextBox m_list = new TextBox();
		private readonly FlowLayoutPanel m_buttons = new FlowLayoutPanel();

		public RestrictionsDialog(ArrayList restrictionGroups)
		{
			// A null list is treated as empty, so OnLoad can enumerate it.
			m_groups = restrictionGroups ?? new ArrayList();
			Size = new Size(520, 360);
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;
			MinimizeBox = MaximizeBox = false;
			m_message.Dock = DockStyle.Top;
			m_message.Height = 60;
			m_message.Padding = new Padding(8);
			m_list.Multiline = true;
			m_list.ReadOnly = true;
			m_list.ScrollBars = ScrollBars.Vertical;
			m_list.Dock = DockStyle.Fill;
			m_buttons.Dock = DockStyle.Bottom;
			m_buttons.Height = 36;
			m_buttons.FlowDirection = FlowDirection.RightToLeft;
			Controls.Add(m_list);
			Controls.Add(m_buttons);
			Controls.Add(m_message);
			ItemsDisplay = true;
			Type = DialogType.Information;
			Buttons = ButtonConfiguration.OK;
		}

		public DialogType Type { get; set; }
		public ButtonConfiguration Buttons { get; set; }
		public bool ItemsDisplay { get; set; }

		public string Message
		{
			get { return m_message.Text; }
		}

		/// <summary>
		/// This stays empty until OnLoad fills the text box; SetMessagesExplicit only stores the
		/// listing.
		/// </summary>
		public string Listing
		{
			get { return m_list.Text; }
		}

		public void SetMessagesExplicit(string title, string message, string details, string listing)
		{
			Text = title;
			// When there are details they go on a second line: "Cannot delete" with details "2
			// items" gives the two lines "Cannot delete" and "2 items".
			m_message.Text = string.IsNullOrEmpty(details) ? message : message + Environment.NewLine + details;
			m_listing = listing;
		}

		private string m_listing;

		/// <summary>
		/// The buttons, the listing and the group lines are built from whatever the properties hold
		/// at load. Changes made after that are not shown.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			StringBuilder text = new StringBuilder();
			if (!string.IsNullOrEmpty(m_listing))
				text.AppendLine(m_listing);
			if (ItemsDisplay)
			{
				// Each element must be a RestrictionGroup, or the cast in this foreach throws.
				foreach (RestrictionGroup group in m_groups)
				{
					text.AppendLine(group.DisplayName);
					foreach (string line in group.GetMessages())
						text.AppendLine("    " + line);
				}
			}
			m_list.Text = text.ToString();
			// The buttons are cleared first so a repeated load does not add a second set.
			m_buttons.Controls.Clear();
			// The panel flows right to left, so the first button added stands rightmost. YesNo
			// reads Yes, No from left to right, and OKCancel reads OK, Cancel.
			if (Buttons == ButtonConfiguration.YesNo)
			{
				AddButton("No", DialogResult.No);
				AddButton("Yes", DialogResult.Yes);
			}
			else
			{
				if (Buttons == ButtonConfiguration.OKCancel)
					AddButton("Cancel", DialogResult.Cancel);
				// The OK button becomes the AcceptButton, so Enter picks it; YesNo gets no accept
				// button.
				AcceptButton = AddButton("OK", DialogResult.OK);
			}
		}

		private Button AddButton(string text, DialogResult result)
		{
			Button button = new Button();
			button.Text = text;
			// In a modal dialog, a button with a DialogResult closes the form with that result
			// when clicked.
			button.DialogResult = result;
			m_buttons.Controls.Add(button);
			return button;
		}
	}

	/// <summary>
	/// Builds search conditions: a property of the provider (or any property), an operator and a
	/// value; Add puts the condition into the list.
	/// </summary>
	public class AdvancedConditionBuilder : UserControl
	{
		/// <summary>
		/// A null Definition stands for "any property" and leads to a null property key.
		/// </summary>
		private class PropertyChoice
		{
			public PropertyDefinition Definition;

			public override string ToString()
			{
				return Definition == null ? "(any property)" : Definition.DisplayName;
			}
		}

		private readonly System.Windows.Forms.Label m_caption = new System.Windows.Forms.Label();
		private readonly System.Windows.Forms.Label m_prompt = new System.Windows.Forms.Label();
		private readonly System.Windows.Forms.Label m_searchFor = new System.Windows.Forms.Label();
		private readonly ComboBox m_property = new ComboBox();
		private readonly ComboBox m_operator = new ComboBox();
		private readonly TextBox m_value = new TextBox();
		private readonly Button m_add = new Button();
		private readonly Button m_remove = new Button();
		private readonly ListBox m_criteria = new ListBox();
		/// <summary>
		/// Kept in step with m_criteria.Items: the condition at index i is listed at row i, and
		/// RemoveSelected relies on this.
		/// </summary>
		private readonly ArrayList m_conditions = new ArrayList();
		private PropertyProvider m_provider;

		public AdvancedConditionBuilder()
		{
			m_caption.SetBounds(4, 4, 400, 16);
			m_prompt.SetBounds(4, 22, 400, 16);
			m_searchFor.SetBounds(4, 42, 90, 16);
			m_property.DropDownStyle = ComboBoxStyle.DropDownList;
			m_property.SetBounds(4, 60, 150, 21);
			m_operator.DropDownStyle = ComboBoxStyle.DropDownList;
			m_operator.SetBounds(160, 60, 110, 21);
			// Every ConditionType value is offered, in enum order, and the first is preselected.
			foreach (SearchCondition.ConditionType type in Enum.GetValues(typeof(SearchCondition.ConditionType)))
				m_operator.Items.Add(type);
			m_operator.SelectedIndex = 0;
			m_value.SetBounds(276, 60, 120, 21);
			m_add.Text = "Add";
			m_add.SetBounds(402, 59, 60, 23);
			m_remove.Text = "Remove";
			m_remove.SetBounds(402, 88, 60, 23);
			m_criteria.SetBounds(4, 88, 392, 100);
			// The list grows downwards only: the Add/Remove buttons stand to its right.
			m_criteria.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Bottom;
			m_add.Click += delegate { AddCurrent(); };
			m_remove.Click += delegate { RemoveSelected(); };
			Controls.AddRange(new Control[] { m_caption, m_prompt, m_searchFor, m_property, m_operator, m_value, m_add, m_remove, m_criteria });
			Size = new Size(470, 200);
		}

		public string Caption
		{
			get { return m_caption.Text; }
			set { m_caption.Text = value; }
		}

		public string CriteriaPrompt
		{
			get { return m_prompt.Text; }
			set { m_prompt.Text = value; }
		}

		public string SearchForLabel
		{
			get { return m_searchFor.Text; }
			set { m_searchFor.Text = value; }
		}

		public PropertyProvider Provider
		{
			get { return m_provider; }
			set
			{
				m_provider = value;
				// The list is rebuilt with the any-property entry first and selected. Conditions
				// already listed keep the text they were given when they were added.
				m_property.Items.Clear();
				m_property.Items.Add(new PropertyChoice());
				if (m_provider != null)
				{
					foreach (PropertyDefinition def in m_provider.Definitions.Values)
					{
						PropertyChoice choice = new PropertyChoice();
						choice.Definition = def;
						m_property.Items.Add(choice);
					}
				}
				m_property.SelectedIndex = 0;
			}
		}

		/// <summary>The conditions built (SearchCondition items).</summary>
		public ArrayList AdvancedSearchCriteria
		{
			// This is the live list, not a copy. Changing it directly leaves the ListBox out of
			// step with it.
			get { return m_conditions; }
		}

		public void ResetCriteria()
		{
			// Both collections are cleared together to keep the index pairing.
			m_conditions.Clear();
			m_criteria.Items.Clear();
		}

		public void AddCriteria(SearchCondition[] conditions)
		{
			if (conditions == null)
				return;
			foreach (SearchCondition condition in conditions)
				Add(condition);
		}

		/// <summary>Adds the condition set in the fields, when a value is given (or the operator needs none).</summary>
		public bool AddCurrent()
		{
			SearchCondition.ConditionType type = (SearchCondition.ConditionType)m_operator.SelectedItem;
			// IsEmpty and IsNotEmpty take no value; for them the text is ignored and null is
			// stored.
			bool needsValue = type != SearchCondition.ConditionType.IsEmpty && type != SearchCondition.ConditionType.IsNotEmpty;
			// A value of only whitespace counts as none. Nothing is added, the field is left as it
			// is, and false is returned.
			if (needsValue && m_value.Text.Trim().Length == 0)
				return false;
			PropertyChoice choice = m_property.SelectedItem as PropertyChoice;
			// The value is trimmed: "  10 " is stored as "10".
			Add(new SearchCondition(choice == null || choice.Definition == null ? null : choice.Definition.Key, type, needsValue ? m_value.Text.Trim() : null));
			m_value.Text = string.Empty;
			return true;
		}

		public void SetCurrent(string propertyKey, SearchCondition.ConditionType type, string value)
		{
			for (int i = 0; i < m_property.Items.Count; i++)
			{
				PropertyChoice choice = (PropertyChoice)m_property.Items[i];
				// There is no break, so the last match wins. A key that matches no entry leaves
				// the selection unchanged.
				if ((choice.Definition == null && propertyKey == null) || (choice.Definition != null && choice.Definition.Key == propertyKey))
					m_property.SelectedIndex = i;
			}
			m_operator.SelectedItem = type;
			m_value.Text = value;
		}

		private void Add(SearchCondition condition)
		{
			m_conditions.Add(condition);
			// The row shows "(any property)" when there is no provider or it has no definition for
			// the key. Otherwise it shows the display name, then the operator's enum name, then
			// the value.
			PropertyDefinition def = m_provider == null ? null : m_provider.Definitions[condition.PropertyKey];
			m_criteria.Items.Add((def == null ? "(any property)" : def.DisplayName) + " " + condition.Type + " " + condition.Value);
		}

		private void RemoveSelected()
		{
			int index = m_criteria.SelectedIndex;
			if (index < 0)
				return;
			// The same index is removed from both collections, which keeps them paired.
			m_conditions.RemoveAt(index);
			m_criteria.Items.RemoveAt(index);
		}
	}
}

namespace Connectivity.Explorer.Document
{
	/// <summary>Things that can't be done, grouped by the object they concern.</summary>
	/// <remarks>Kept with the framework (namespace of the document commands), as RestrictionsDialog shows it.</remarks>
	public abstract class RestrictionGroup
	{
		/// <summary>
		/// The values are flags and can be combined.
		/// </summary>
		[Flags]
		public enum ListDisplayTypes
		{
			None = 0,
			Name = 1,
			FullPath = 2,
			Warning = 4
		}

		/// <summary>
		/// These are parallel lists: m_codes[i] goes with m_details[i].
		/// </summary>
		private readonly ArrayList m_codes = new ArrayList();
		private readonly ArrayList m_details = new ArrayList();

		protected RestrictionGroup(string restrictedEntity, ListDisplayTypes displayTypes)
		{
			RestrictedEntity = restrictedEntity;
			DisplayTypes = displayTypes;
		}

		/// <summary>
		/// The int is cast to the flags, so bits that name no member are kept as they are.
		/// </summary>
		protected RestrictionGroup(string restrictedEntity, int displayTypes)
			: this(restrictedEntity, (ListDisplayTypes)displayTypes)
		{
		}

		public string RestrictedEntity { get; private set; }
		public ListDisplayTypes DisplayTypes { get; private set; }

		public void AddRestriction(object code, string detail)
		{
			m_codes.Add(code);
			m_details.Add(detail);
		}

		public int Count
		{
			get { return m_codes.Count; }
		}

		/// <summary>The object the restrictions concern (its name or path).</summary>
		public virtual object GetRestrictedObject()
		{
			return RestrictedEntity;
		}

		/// <summary>
		/// Subclasses turn a code into its text; GetMessages calls this once per restriction.
		/// </summary>
		protected abstract string GetRestrictionMessage(object code);

		/// <summary>The restrictions as lines of text.</summary>
		public string[] GetMessages()
		{
			string[] lines = new string[m_codes.Count];
			for (int i = 0; i < m_codes.Count; i++)
			{
				string detail = m_details[i] as string;
				// For example, message "Read only" with detail "locked" gives "Read only
				// (locked)". A null or empty detail adds nothing.
				lines[i] = GetRestrictionMessage(m_codes[i]) + (string.IsNullOrEmpty(detail) ? string.Empty : " (" + detail + ")");
			}
			return lines;
		}

		public string DisplayName
		{
			get
			{
				// With FullPath set, or with no entity, the value is returned unchanged. Otherwise
				// only the file name is kept, so "C:\a\b.txt" shows as "b.txt".
				if ((DisplayTypes & ListDisplayTypes.FullPath) != 0 || RestrictedEntity == null)
					return RestrictedEntity;
				return System.IO.Path.GetFileName(RestrictedEntity);
			}
		}
	}

}
