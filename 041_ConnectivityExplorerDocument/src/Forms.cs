/*
 * Builds the explorer's document dialogs in code, placing controls at fixed coordinates, mostly
 * through the DialogLayout helpers, which create a control, size it and add it to a parent. Each
 * dialog takes its input from constructor arguments or from properties set before it is shown.
 * Results go back in one of two ways: by writing into a shared object (the add-command helper's
 * FilesToAdd, the check-in data model, the check-in options, the global preferences), or through
 * properties the caller reads after a DialogResult of OK. OK handlers that validate show a message
 * box on bad input and return without closing. Folder trees and lists come from the vault through
 * the Folders service, and the options dialog adds pages from a static list read while it is
 * constructed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Document
{
	/// <summary>Layout helpers of the document dialogs.</summary>
	internal static class DialogLayout
	{
		/// <summary>
		/// Makes an 80 by 25 button at (x, y) with the given anchor and adds it to parent; the
		/// caller still wires Click or DialogResult.
		/// </summary>
		public static Button Button(Control parent, string text, int x, int y, AnchorStyles anchor)
		{
			Button button = new Button();
			button.Text = text;
			button.SetBounds(x, y, 80, 25);
			button.Anchor = anchor;
			parent.Controls.Add(button);
			return button;
		}

		/// <summary>
		/// Label height is fixed at 18; only the width is the caller's, so long captions must be
		/// given room explicitly.
		/// </summary>
		public static System.Windows.Forms.Label Label(Control parent, string text, int x, int y, int width)
		{
			System.Windows.Forms.Label label = new System.Windows.Forms.Label();
			label.Text = text;
			label.SetBounds(x, y, width, 18);
			parent.Controls.Add(label);
			return label;
		}

		/// <summary>
		/// Check box height is fixed at 22 and the box starts unticked.
		/// </summary>
		public static CheckBox Check(Control parent, string text, int x, int y, int width)
		{
			CheckBox check = new CheckBox();
			check.Text = text;
			check.SetBounds(x, y, width, 22);
			parent.Controls.Add(check);
			return check;
		}
	}

	/// <summary>
	/// The add-files dialog: the files and folders to add (folders with all their files) and the
	/// vault folder to add them to. OK fills the helper's FilesToAdd.
	/// </summary>
	public class AddFilesForm : ExplorerDialog
	{
		/// <summary>A local file or folder to add, and its vault path.</summary>
		public class AddFilesVaultHierarchyItem : VaultHierarchyItem
		{
			/// <summary>
			/// The disk path as given, or as found while Collect walks a folder; VirtualPath holds
			/// the matching vault path.
			/// </summary>
			public string LocalPath { get; set; }
			/// <summary>
			/// Set from Directory.Exists while collecting; a directory gets an item of its own
			/// ahead of the items for its contents.
			/// </summary>
			public bool IsDirectory { get; set; }
			public string DwfLocalPath { get; set; }
			public BOMData Bom { get; set; }
		}

		protected Button m_okButton;
		protected Button m_cancelButton;
		protected TextBox m_topFolderTB;
		/// <summary>
		/// Shows only the paths passed in; folder contents are not listed here and are expanded
		/// only on OK.
		/// </summary>
		private readonly ListBox m_files = new ListBox();
		private readonly AddCommandHelper m_helper;
		/// <summary>
		/// Not null once the helper constructor runs; the parameterless constructor leaves it null,
		/// but m_helper is then null too and OnOk returns before reading it.
		/// </summary>
		private readonly string[] m_filesAndFolders;

		/// <summary>
		/// Builds the layout only; the helper-taking constructor chains here first, so every
		/// control exists before its fields are filled.
		/// </summary>
		public AddFilesForm()
		{
			Text = "Add Files";
			ClientSize = new Size(520, 360);
			DialogLayout.Label(this, "Vault folder:", 8, 12, 90);
			m_topFolderTB = new TextBox();
			m_topFolderTB.SetBounds(100, 9, 410, 22);
			m_topFolderTB.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			Controls.Add(m_topFolderTB);
			m_files.SetBounds(8, 40, 502, 270);
			m_files.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			m_files.HorizontalScrollbar = true;
			Controls.Add(m_files);
			m_okButton = DialogLayout.Button(this, "OK", 340, 325, AnchorStyles.Bottom | AnchorStyles.Right);
			m_cancelButton = DialogLayout.Button(this, "Cancel", 430, 325, AnchorStyles.Bottom | AnchorStyles.Right);
			// OK gets no DialogResult of its own, so pressing it, or Enter through AcceptButton,
			// closes the form only when OnOk sets one.
			m_cancelButton.DialogResult = DialogResult.Cancel;
			m_okButton.Click += OnOk;
			AcceptButton = m_okButton;
			CancelButton = m_cancelButton;
		}

		public AddFilesForm(AddCommandHelper helper, bool topmost, string[] filesAndFolders) : this()
		{
			m_helper = helper;
			// A null list becomes empty, so OK then hands the helper an empty FilesToAdd.
			m_filesAndFolders = filesAndFolders ?? new string[0];
			TopMost = topmost;
			// Without a target folder the vault root "$" is proposed.
			m_topFolderTB.Text = helper.TargetFolder == null ? "$" : helper.TargetFolder.FullName;
			foreach (string path in m_filesAndFolders)
				m_files.Items.Add(path);
		}

		private void OnOk(object sender, EventArgs e)
		{
			// Without a helper, OK does nothing and the dialog stays open.
			if (m_helper == null)
				return;
			// Trailing slashes are dropped so Collect never doubles one: "$/Designs/" becomes
			// "$/Designs", and "$/" becomes "$", giving children "$/name".
			string root = m_topFolderTB.Text.Trim().TrimEnd('/');
			if (!root.StartsWith("$"))
			{
				Connectivity.Common.CommonMessageBox.Show("A vault folder path starts with $.", Text);
				return;
			}
			ArrayList items = new ArrayList();
			foreach (string path in m_filesAndFolders)
				Collect(path, root, items);
			// FilesToAdd is replaced, not appended to; each directory comes before the entries
			// found inside it.
			m_helper.FilesToAdd = items;
			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// Adds an item for path under vaultFolder, then recurses into a directory's entries with
		/// that directory's vault path as their parent. Example: folder C:\Work\Asm holding a.ipt
		/// under "$/Designs" gives "$/Designs/Asm" and then "$/Designs/Asm/a.ipt".
		/// </summary>
		private static void Collect(string path, string vaultFolder, ArrayList items)
		{
			AddFilesVaultHierarchyItem item = new AddFilesVaultHierarchyItem();
			// The trailing separator is trimmed first, because Path.GetFileName of "C:\Work\Asm\"
			// is empty.
			item.Name = Path.GetFileName(path.TrimEnd(Path.DirectorySeparatorChar));
			item.LocalPath = path;
			item.VirtualPath = vaultFolder + "/" + item.Name;
			// Anything that is not an existing directory, a missing path included, is taken as a
			// file and not descended into.
			item.IsDirectory = Directory.Exists(path);
			items.Add(item);
			if (!item.IsDirectory)
				return;
			// Files and subfolders come back in the order the file system gives; an exception
			// thrown here, say for an unreadable folder, is caught neither here nor in OnOk.
			foreach (string entry in Directory.GetFileSystemEntries(path))
				Collect(entry, item.VirtualPath, items);
		}
	}

	/// <summary>
	/// The check-in dialog: the files that may be checked in (ticked ones are), the comment,
	/// and whether to keep them checked out or delete the local copies. Settings changes the
	/// related files taken along.
	/// </summary>
	public class CheckInForm : ExplorerDialog
	{
		/// <summary>
		/// Shared with the check-in command: the dialog fills itself from it and writes the user's
		/// choices back into it.
		/// </summary>
		private readonly CheckInCommand.CheckInDataModel m_model;
		protected Button m_okButton;
		protected Button m_cancelButton;
		protected Button m_settingsButton;
		/// <summary>
		/// Each item is an Entry wrapping a model item, so the ticked entries map straight back to
		/// the model's objects.
		/// </summary>
		private readonly CheckedListBox m_files = new CheckedListBox();
		private readonly TextBox m_comment = new TextBox();
		private readonly CheckBox m_keepCheckedOut;
		private readonly CheckBox m_deleteLocal;

		public CheckInForm()
		{
			Text = "Check In";
			ClientSize = new Size(520, 400);
			DialogLayout.Label(this, "Files to check in:", 8, 8, 300);
			m_files.SetBounds(8, 28, 502, 200);
			m_files.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
			m_files.CheckOnClick = true;
			Controls.Add(m_files);
			DialogLayout.Label(this, "Comment:", 8, 236, 100).Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			m_comment.Multiline = true;
			m_comment.SetBounds(8, 256, 502, 50);
			m_comment.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Controls.Add(m_comment);
			m_keepCheckedOut = DialogLayout.Check(this, "Keep files checked out", 8, 312, 200);
			m_deleteLocal = DialogLayout.Check(this, "Delete working copy", 220, 312, 200);
			m_keepCheckedOut.Anchor = m_deleteLocal.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			m_settingsButton = DialogLayout.Button(this, "Settings...", 8, 365, AnchorStyles.Bottom | AnchorStyles.Left);
			m_okButton = DialogLayout.Button(this, "OK", 340, 365, AnchorStyles.Bottom | AnchorStyles.Right);
			m_cancelButton = DialogLayout.Button(this, "Cancel", 430, 365, AnchorStyles.Bottom | AnchorStyles.Right);
			m_cancelButton.DialogResult = DialogResult.Cancel;
			// Clicking calls the virtual SettingsButton_Click, which does nothing in this class
			// unless a derived form overrides it.
			m_settingsButton.Click += delegate(object sender, EventArgs e) { SettingsButton_Click(sender, e); };
			m_okButton.Click += OnOk;
			CancelButton = m_cancelButton;
		}

		/// <summary>
		/// SetDialogData runs with an empty list here, so the first fill skips TakeDialogData and
		/// shows the model's own selection.
		/// </summary>
		public CheckInForm(CheckInCommand.CheckInDataModel model) : this()
		{
			m_model = model;
			SetDialogData();
		}

		/// <summary>Shows the model's files (ticked when selected) and options.</summary>
		protected void SetDialogData()
		{
			if (m_model == null)
				return;
			// On a refill, the current ticks, comment and options are saved to the model first, so
			// they survive Refresh and the rebuild.
			if (m_files.Items.Count > 0)
				TakeDialogData();
			m_model.Refresh();
			m_files.Items.Clear();
			// An item is ticked when no selection exists yet (a null SelectedFiles ticks
			// everything), or when the selection holds the same object or another one with the
			// same VirtualPath.
			foreach (EnhancedHierarchyItem item in m_model.CheckInList)
				m_files.Items.Add(new Entry(item), m_model.SelectedFiles == null || m_model.SelectedFiles.Contains(item) || ContainsPath(m_model.SelectedFiles, item));
			// Mono's list draws a refilled item's old check state until it is painted again.
			m_files.Invalidate();
			m_comment.Text = m_model.Comment;
			m_keepCheckedOut.Checked = m_model.KeepCheckedOutState;
			m_deleteLocal.Checked = m_model.DeleteLocalCopyState;
		}

		/// <summary>
		/// Compares vault paths with string ==, which is ordinal and case-sensitive; the scan is
		/// linear, so a fill costs list size times selection size.
		/// </summary>
		private static bool ContainsPath(ArrayList items, EnhancedHierarchyItem item)
		{
			foreach (EnhancedHierarchyItem other in items)
			{
				if (other.VirtualPath == item.VirtualPath)
					return true;
			}
			return false;
		}

		/// <summary>
		/// The CheckedListBox displays ToString, so the vault path is shown while the item object
		/// itself is kept.
		/// </summary>
		private class Entry
		{
			public readonly EnhancedHierarchyItem Item;

			public Entry(EnhancedHierarchyItem item)
			{
				Item = item;
			}

			public override string ToString()
			{
				return Item.VirtualPath;
			}
		}

		protected virtual void SettingsButton_Click(object sender, EventArgs e)
		{
		}

		private void OnOk(object sender, EventArgs e)
		{
			// An empty selection is refused and the dialog stays open; the model is left untouched
			// in that case.
			if (m_files.CheckedItems.Count == 0)
			{
				Connectivity.Common.CommonMessageBox.Show("Choose at least one file to check in.", Text);
				return;
			}
			TakeDialogData();
			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>Puts the ticked files, the comment and the options shown into the model (before it is shown again, or on OK).</summary>
		private void TakeDialogData()
		{
			// SelectedFiles becomes a new list in display order, replacing the earlier selection
			// rather than merging with it.
			ArrayList selected = new ArrayList();
			foreach (Entry entry in m_files.CheckedItems)
				selected.Add(entry.Item);
			m_model.SelectedFiles = selected;
			m_model.Comment = m_comment.Text;
			m_model.KeepCheckedOutState = m_keepCheckedOut.Checked;
			m_model.DeleteLocalCopyState = m_deleteLocal.Checked;
		}
	}

	/// <summary>The check-in options: whether the check-in dialog is shown, and which related files it takes along.</summary>
	public class CheckInOptionsSettingsForm : ExplorerDialog
	{
		protected Button m_okButton;
		protected Button m_cancelButton;
		protected Button m_helpButton;
		private readonly CheckBox m_suppress;

		public CheckInOptionsSettingsForm()
		{
			Text = "Check In Options";
			ClientSize = new Size(420, 300);
			m_suppress = DialogLayout.Check(this, "Don't show the check-in dialog", 8, 8, 300);
			m_okButton = DialogLayout.Button(this, "OK", 150, 265, AnchorStyles.Bottom | AnchorStyles.Right);
			m_cancelButton = DialogLayout.Button(this, "Cancel", 240, 265, AnchorStyles.Bottom | AnchorStyles.Right);
			m_helpButton = DialogLayout.Button(this, "Help", 330, 265, AnchorStyles.Bottom | AnchorStyles.Right);
			m_cancelButton.DialogResult = DialogResult.Cancel;
			// OK runs SaveFormSetting and then SaveOptionSettings; both are virtual, and the base
			// SaveFormSetting does nothing.
			m_okButton.Click += delegate
			{
				SaveFormSetting();
				SaveOptionSettings();
				DialogResult = DialogResult.OK;
				Close();
			};
			m_helpButton.Click += delegate { ShowHelp(); };
			CancelButton = m_cancelButton;
			// The stored option is read on Load, not in the constructor, and is skipped in the
			// designer.
			Load += delegate { if (!DesignMode) init(); };
		}

		protected virtual void init()
		{
			m_suppress.Checked = ExplorerCheckInDialogOptions.Suppressed;
		}

		public virtual void SaveFormSetting()
		{
		}

		public virtual void SaveOptionSettings()
		{
			// Writes the box back to the shared option, which init reads again the next time a
			// form loads.
			ExplorerCheckInDialogOptions.Suppressed = m_suppress.Checked;
		}
	}

	/// <summary>The DWF and BOM settings of adding or checking in files.</summary>
	public class AddFilesSettingsForm : ExplorerDialog
	{
		private readonly CheckBox m_generateDwfs;
		private readonly CheckBox m_applyToAll;
		private readonly CheckBox m_extractBom;
		private readonly ComboBox m_template = new ComboBox();

		public AddFilesSettingsForm()
		{
			Text = "Settings";
			ClientSize = new Size(360, 170);
			m_generateDwfs = DialogLayout.Check(this, "Create DWF attachments", 8, 8, 300);
			m_applyToAll = DialogLayout.Check(this, "Apply to all files", 28, 32, 280);
			m_extractBom = DialogLayout.Check(this, "Extract BOM with template:", 8, 64, 300);
			m_template.DropDownStyle = ComboBoxStyle.DropDownList;
			m_template.SetBounds(28, 90, 320, 22);
			Controls.Add(m_template);
			Button ok = DialogLayout.Button(this, "OK", 180, 135, AnchorStyles.Bottom | AnchorStyles.Right);
			Button cancel = DialogLayout.Button(this, "Cancel", 270, 135, AnchorStyles.Bottom | AnchorStyles.Right);
			ok.DialogResult = DialogResult.OK;
			cancel.DialogResult = DialogResult.Cancel;
			AcceptButton = ok;
			CancelButton = cancel;
			// Apply to all is enabled only while DWF creation is ticked and the caller has not
			// disabled it; the template list follows the BOM box in the same way.
			m_generateDwfs.CheckedChanged += delegate { m_applyToAll.Enabled = m_generateDwfs.Checked && !DisableApplyToAllFiles; };
			m_extractBom.CheckedChanged += delegate { m_template.Enabled = m_extractBom.Checked; };
		}

		public bool GenerateDwfs { get { return m_generateDwfs.Checked; } set { m_generateDwfs.Checked = value; } }
		public bool ApplyToAllFiles { get { return m_applyToAll.Checked; } set { m_applyToAll.Checked = value; } }
		public bool ExtractBom { get { return m_extractBom.Checked; } set { m_extractBom.Checked = value; } }

		private bool m_disableApplyToAll;

		/// <summary>
		/// The setter re-applies the same enable rule at once, so it does not matter whether it is
		/// set before or after GenerateDwfs.
		/// </summary>
		public bool DisableApplyToAllFiles
		{
			get { return m_disableApplyToAll; }
			set { m_disableApplyToAll = value; m_applyToAll.Enabled = !value && m_generateDwfs.Checked; }
		}

		/// <summary>
		/// Matched to template names ignoring case on load; with no match nothing is selected, so
		/// BomTemplate returns null.
		/// </summary>
		public string DefaultBomTemplateName { get; set; }

		/// <summary>The templates to choose from (set by the caller; none without an extractor).</summary>
		public static Func<Connectivity.BOM.BOMInterfaces.IExtractionTemplate[]> AvailableTemplates;

		/// <summary>The chosen template, or null.</summary>
		public Connectivity.BOM.BOMInterfaces.IExtractionTemplate BomTemplate
		{
			// A null SelectedItem fails the as test, giving null.
			get { return m_template.SelectedItem as TemplateItem == null ? null : ((TemplateItem)m_template.SelectedItem).Template; }
		}

		private class TemplateItem
		{
			public Connectivity.BOM.BOMInterfaces.IExtractionTemplate Template;
			/// <summary>
			/// The combo box shows each template by its Name.
			/// </summary>
			public override string ToString() { return Template.Name; }
		}

		/// <summary>
		/// Templates are fetched on every load, after base.OnLoad; a null provider or a null array
		/// leaves the list empty. If two names equal the default ignoring case, the later one ends
		/// up selected.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			m_template.Items.Clear();
			Connectivity.BOM.BOMInterfaces.IExtractionTemplate[] templates = AvailableTemplates == null ? null : AvailableTemplates();
			if (templates != null)
			{
				foreach (Connectivity.BOM.BOMInterfaces.IExtractionTemplate template in templates)
				{
					TemplateItem item = new TemplateItem();
					item.Template = template;
					m_template.Items.Add(item);
					if (string.Equals(template.Name, DefaultBomTemplateName, StringComparison.OrdinalIgnoreCase))
						m_template.SelectedItem = item;
				}
			}
			// Re-applied here because CheckedChanged fires only on a change: a box never ticked
			// would otherwise leave the template list and Apply to all enabled.
			m_template.Enabled = m_extractBom.Checked;
			m_applyToAll.Enabled = m_generateDwfs.Checked && !m_disableApplyToAll;
		}
	}

	/// <summary>Which related files a command takes along: none, children or parents, and how deep.</summary>
	public class RelationsSettingsControl : UserControl
	{
		/// <summary>
		/// All three radio buttons share this control as parent, so ticking one unticks the other
		/// two.
		/// </summary>
		private readonly RadioButton m_none = new RadioButton();
		private readonly RadioButton m_children = new RadioButton();
		private readonly RadioButton m_parents = new RadioButton();
		private readonly CheckBox m_recurseChildren = new CheckBox();
		private readonly CheckBox m_recurseParents = new CheckBox();

		public RelationsSettingsControl()
		{
			m_none.Text = "No related files";
			m_children.Text = "Include children";
			m_parents.Text = "Include parents";
			m_recurseChildren.Text = "All levels of children";
			m_recurseParents.Text = "All levels of parents";
			m_none.SetBounds(4, 4, 220, 22);
			m_children.SetBounds(4, 28, 220, 22);
			m_recurseChildren.SetBounds(24, 52, 220, 22);
			m_parents.SetBounds(4, 76, 220, 22);
			m_recurseParents.SetBounds(24, 100, 220, 22);
			// An untouched control reports None, with child recursion already ticked.
			m_none.Checked = true;
			m_recurseChildren.Checked = true;
			Controls.AddRange(new Control[] { m_none, m_children, m_recurseChildren, m_parents, m_recurseParents });
			Size = new Size(260, 128);
		}

		public FileVersion.DependencyRelationEnum Relations
		{
			get
			{
				// Tested in the order All, Children, Parents, None; All comes back only when the
				// children and parents options are both ticked.
				if (m_children.Checked && m_parents.Checked)
					return FileVersion.DependencyRelationEnum.All;
				if (m_children.Checked)
					return FileVersion.DependencyRelationEnum.Children;
				if (m_parents.Checked)
					return FileVersion.DependencyRelationEnum.Parents;
				return FileVersion.DependencyRelationEnum.None;
			}
			set
			{
				// Children and All tick the children option, only Parents ticks the parents
				// option, and None is ticked when neither is. Example: All leaves parents and None
				// unticked.
				m_children.Checked = value == FileVersion.DependencyRelationEnum.Children || value == FileVersion.DependencyRelationEnum.All;
				m_parents.Checked = value == FileVersion.DependencyRelationEnum.Parents;
				m_none.Checked = !m_children.Checked && !m_parents.Checked;
			}
		}

		public bool RecurseChildren
		{
			get { return m_recurseChildren.Checked; }
			set { m_recurseChildren.Checked = value; }
		}

		public bool RecurseParents
		{
			get { return m_recurseParents.Checked; }
			set { m_recurseParents.Checked = value; }
		}

		/// <summary>
		/// Enables or disables the parents option and its recursion box together; the getter reads
		/// only the parents option.
		/// </summary>
		public bool ParentSelectionEnabled
		{
			get { return m_parents.Enabled; }
			set { m_parents.Enabled = m_recurseParents.Enabled = value; }
		}
	}

	/// <summary>Chooses a vault folder from a tree (optionally making a new one).</summary>
	public class SelectFolderDialog : ExplorerDialog
	{
		private readonly TreeView m_tree = new TreeView();
		private readonly Button m_newFolder;
		private readonly Folder m_root;
		private readonly string m_newFolderName;

		/// <summary>
		/// Starts at the root folder itself, with "New Folder" as the name MakeFolder uses.
		/// </summary>
		public SelectFolderDialog(Folder root) : this(root, root.FullName, "New Folder")
		{
		}

		public SelectFolderDialog(Folder root, string initialPath, string newFolderName)
		{
			m_root = root;
			m_newFolderName = newFolderName;
			InitialFolderPath = initialPath;
			// Starts equal to the initial path, so OK without touching the tree returns that path.
			SelectedFolderPath = initialPath;
			Text = "Select Folder";
			ClientSize = new Size(360, 400);
			m_tree.SetBounds(8, 8, 344, 340);
			m_tree.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			m_tree.HideSelection = false;
			Controls.Add(m_tree);
			m_newFolder = DialogLayout.Button(this, "New Folder", 8, 360, AnchorStyles.Bottom | AnchorStyles.Left);
			// Hidden until EnableNewFolder is called.
			m_newFolder.Visible = false;
			Button ok = DialogLayout.Button(this, "OK", 180, 360, AnchorStyles.Bottom | AnchorStyles.Right);
			Button cancel = DialogLayout.Button(this, "Cancel", 270, 360, AnchorStyles.Bottom | AnchorStyles.Right);
			ok.DialogResult = DialogResult.OK;
			cancel.DialogResult = DialogResult.Cancel;
			AcceptButton = ok;
			CancelButton = cancel;
			// Every selection, including the one OnLoad makes, rewrites SelectedFolderPath from
			// the node's Folder tag.
			m_tree.AfterSelect += delegate { SelectedFolderPath = ((Folder)m_tree.SelectedNode.Tag).FullName; };
			m_newFolder.Click += delegate { MakeFolder(); };
		}

		public string InitialFolderPath { get; private set; }
		public string SelectedFolderPath { get; set; }
		public bool NewFolderCreated { get; private set; }

		public void EnableNewFolder()
		{
			m_newFolder.Visible = true;
		}

		/// <summary>
		/// Builds the whole tree, expands the root, then selects the initial path; if no node has
		/// that path, nothing is selected and SelectedFolderPath keeps the initial value.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			TreeNode root = Add(m_tree.Nodes, m_root);
			root.Expand();
			Select(m_tree.Nodes, InitialFolderPath);
		}

		/// <summary>
		/// Recurses through every descendant folder before the dialog shows, reading each level
		/// with Folders.GetFolders; the vault root is labelled "$" and every other folder by its
		/// name.
		/// </summary>
		private TreeNode Add(TreeNodeCollection nodes, Folder folder)
		{
			TreeNode node = nodes.Add(folder.IsVaultRoot ? "$" : folder.Name);
			node.Tag = folder;
			foreach (Folder child in Folders.GetFolders(folder, false))
				Add(node.Nodes, child);
			return node;
		}

		/// <summary>
		/// Depth-first search for the first node whose folder FullName equals path exactly
		/// (ordinal, case-sensitive); returns whether one was found and selected.
		/// </summary>
		private bool Select(TreeNodeCollection nodes, string path)
		{
			foreach (TreeNode node in nodes)
			{
				if (((Folder)node.Tag).FullName == path)
				{
					m_tree.SelectedNode = node;
					return true;
				}
				if (Select(node.Nodes, path))
					return true;
			}
			return false;
		}

		/// <summary>Makes a folder (the dialog's new-folder name) under the selected one.</summary>
		public void MakeFolder()
		{
			// With no selection, the new folder goes under the top node. Selecting the new node
			// fires AfterSelect, which points SelectedFolderPath at the new folder.
			TreeNode parent = m_tree.SelectedNode ?? m_tree.Nodes[0];
			Folder folder = Folders.AddFolder((Folder)parent.Tag, m_newFolderName);
			TreeNode node = parent.Nodes.Add(folder.Name);
			node.Tag = folder;
			m_tree.SelectedNode = node;
			NewFolderCreated = true;
		}
	}

	/// <summary>Lists the folders a file version is in; choosing one shows it in the navigation tree.</summary>
	public class ShowFoldersDialog : ExplorerDialog
	{
		private readonly ListBox m_folders = new ListBox();

		public ShowFoldersDialog(FileVersion fileVersion)
		{
			Text = "Go To Folder - " + fileVersion.Name;
			ClientSize = new Size(400, 240);
			m_folders.SetBounds(8, 8, 384, 190);
			m_folders.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Controls.Add(m_folders);
			// One entry per folder holding the file, by full path; the first is preselected so Go
			// To works without a click.
			foreach (Folder folder in fileVersion.File.ParentFolders)
				m_folders.Items.Add(folder.FullName);
			if (m_folders.Items.Count > 0)
				m_folders.SelectedIndex = 0;
			Button go = DialogLayout.Button(this, "Go To", 220, 206, AnchorStyles.Bottom | AnchorStyles.Right);
			Button close = DialogLayout.Button(this, "Close", 310, 206, AnchorStyles.Bottom | AnchorStyles.Right);
			close.DialogResult = DialogResult.Cancel;
			CancelButton = close;
			go.Click += delegate { GoTo(); };
			m_folders.DoubleClick += delegate { GoTo(); };
		}

		/// <summary>Selects the chosen folder in the main window's navigation tree.</summary>
		public void GoTo()
		{
			// With nothing selected or no main window, the dialog just closes with OK.
			string path = m_folders.SelectedItem as string;
			ExplorerForm form = ExplorerApp.Application.ExplorerForm;
			if (path != null && form != null)
			{
				Folder folder = Folders.GetFolderByPath(path);
				SelectPath(form, path, folder);
			}
			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// Walks the navigation tree from its first top node one path segment at a time, expanding
		/// each node before its children are searched. Example: "$/Designs/Parts" splits into
		/// Designs and Parts. A segment with no matching child stops the walk, and nothing is
		/// selected.
		/// </summary>
		private static void SelectPath(ExplorerForm form, string path, Folder folder)
		{
			NavigationControl navigation = form.NavigationControl;
			TreeNode node = navigation.Tree.Nodes.Count > 0 ? navigation.Tree.Nodes[0] : null;
			string[] parts = path.TrimStart('$').Trim('/').Split(new char[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
			foreach (string part in parts)
			{
				if (node == null)
					return;
				node.Expand();
				TreeNode next = null;
				foreach (TreeNode child in node.Nodes)
				{
					// The loop does not break, so if several children share the text, the last one
					// is taken.
					if (child.Text == part)
						next = child;
				}
				node = next;
			}
			// The folder selected already (an object's view shows in its place): no selection
			// change brings its views back, so they are shown here.
			if (node != null && node == navigation.Tree.SelectedNode)
				form.ShowObjectView(node.Tag as IExplorerObject);
			else if (node != null)
				navigation.Tree.SelectedNode = node;
		}
	}

	/// <summary>Asks where a report goes in the vault: its file name, folder and comment.</summary>
	public class AddReportForm : ExplorerDialog
	{
		private readonly TextBox m_name = new TextBox();
		private readonly TextBox m_folder = new TextBox();
		private readonly TextBox m_comment = new TextBox();

		public AddReportForm(Folder folder, object dataModel)
		{
			Text = "Add Report to Vault";
			ClientSize = new Size(420, 190);
			DialogLayout.Label(this, "File name:", 8, 12, 90);
			DialogLayout.Label(this, "Vault folder:", 8, 42, 90);
			DialogLayout.Label(this, "Comment:", 8, 72, 90);
			m_name.SetBounds(100, 9, 310, 22);
			m_folder.SetBounds(100, 39, 310, 22);
			m_comment.SetBounds(100, 69, 310, 70);
			m_comment.Multiline = true;
			// Prefilled with the given folder's full name; the user may type another path.
			m_folder.Text = folder.FullName;
			Controls.AddRange(new Control[] { m_name, m_folder, m_comment });
			Button ok = DialogLayout.Button(this, "OK", 240, 155, AnchorStyles.Bottom | AnchorStyles.Right);
			Button cancel = DialogLayout.Button(this, "Cancel", 330, 155, AnchorStyles.Bottom | AnchorStyles.Right);
			cancel.DialogResult = DialogResult.Cancel;
			CancelButton = cancel;
			ok.Click += delegate
			{
				// Needs a non-blank name and a folder path the vault reports as existing;
				// otherwise the dialog stays open.
				if (m_name.Text.Trim().Length == 0 || !Folders.FolderPathExists(m_folder.Text.Trim()))
				{
					Connectivity.Common.CommonMessageBox.Show("Give a file name and an existing vault folder.", Text);
					return;
				}
				DialogResult = DialogResult.OK;
				Close();
			};
		}

		/// <summary>
		/// Read back trimmed, so surrounding spaces never reach the vault name.
		/// </summary>
		public string ReportFileName
		{
			get { return m_name.Text.Trim(); }
			set { m_name.Text = value; }
		}

		public string FolderPath
		{
			get { return m_folder.Text.Trim(); }
			set { m_folder.Text = value; }
		}

		/// <summary>
		/// Looked up from the current text on every read; nothing is cached.
		/// </summary>
		public Folder SelectedFolder
		{
			get { return Folders.GetFolderByPath(FolderPath); }
		}

		public string Comments
		{
			get { return m_comment.Text; }
			set { m_comment.Text = value; }
		}
	}

	/// <summary>
	/// The DWF viewer control. No DWF viewer is installed here, so IsDWFViewerInstalled is false
	/// and the views show their "viewer not installed" text; which versions could be viewed is
	/// still worked out (a DWF file itself, or its DWF attachment).
	/// </summary>
	public class DWFControl : Control
	{
		public DWFControl()
		{
		}

		public void CreateViewer(bool readOnly)
		{
		}

		public string SourceFile { get; set; }

		public bool IsDWFViewerInstalled
		{
			get { return false; }
		}

		/// <summary>
		/// A version whose name ends in ".dwf", in any case, is its own viewable; any other version
		/// asks for its associated DWF version, and the result is true only when one comes back.
		/// Null input gives false with viewable null.
		/// </summary>
		public static bool IsFileVersionViewable(FileVersion fileVersion, out FileVersion viewable)
		{
			viewable = null;
			if (fileVersion == null)
				return false;
			if (string.Equals(Path.GetExtension(fileVersion.Name), ".dwf", StringComparison.OrdinalIgnoreCase))
			{
				viewable = fileVersion;
				return true;
			}
			viewable = fileVersion.GetAssociatedDWFFileVersion();
			return viewable != null;
		}

		/// <summary>A warning about viewing the version (its DWF older than the file), or "".</summary>
		public static string CheckFileForWarnings(FileVersion fileVersion)
		{
			return string.Empty;
		}
	}
}

namespace Connectivity.Explorer.Framework
{
	using Connectivity.Explorer.Document;

	/// <summary>
	/// The explorer's options dialog as plug-ins extend it: a page per option control that
	/// registered (OptionPages), OK saves them through their own OK handling.
	/// </summary>
	public class OptionsExtForm : ExplorerDialog
	{
		/// <summary>Builds the option pages: a title and a control each.</summary>
		public static readonly List<KeyValuePair<string, Func<Control>>> OptionPages = new List<KeyValuePair<string, Func<Control>>>();

		/// <summary>
		/// Holds the General tab first, followed by one tab per registered page.
		/// </summary>
		private readonly TabControl m_tabs = new TabControl();

		/// <summary>
		/// OptionPages is read only here, so pages registered later appear only in forms created
		/// afterwards.
		/// </summary>
		public OptionsExtForm()
		{
			Text = "Options";
			ClientSize = new Size(460, 360);
			m_tabs.SetBounds(8, 8, 444, 305);
			m_tabs.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Controls.Add(m_tabs);
			TabPage general = new TabPage("General");
			CheckBox large = DialogLayout.Check(general, "Use large status icons", 8, 8, 300);
			CheckBox hidden = DialogLayout.Check(general, "Show hidden files", 8, 34, 300);
			large.Checked = UseLargeStatusIcons.Setting;
			hidden.Checked = ExplorerApp.GlobalPreferences.Get("GeneralOptions", "ShowHiddenFiles", false);
			m_tabs.TabPages.Add(general);
			// Each factory is called once per form, so every dialog gets new controls, in
			// registration order.
			foreach (KeyValuePair<string, Func<Control>> page in OptionPages)
			{
				TabPage tab = new TabPage(page.Key);
				Control control = page.Value();
				control.Dock = DockStyle.Fill;
				tab.Controls.Add(control);
				m_tabs.TabPages.Add(tab);
			}
			Button ok = DialogLayout.Button(this, "OK", 280, 325, AnchorStyles.Bottom | AnchorStyles.Right);
			Button cancel = DialogLayout.Button(this, "Cancel", 370, 325, AnchorStyles.Bottom | AnchorStyles.Right);
			cancel.DialogResult = DialogResult.Cancel;
			CancelButton = cancel;
			ok.Click += delegate
			{
				// Writes the two General settings under "GeneralOptions", then saves the
				// preferences store before closing.
				ExplorerApp.GlobalPreferences.Set("GeneralOptions", "UseLargeStatusIcons", large.Checked);
				ExplorerApp.GlobalPreferences.Set("GeneralOptions", "ShowHiddenFiles", hidden.Checked);
				ExplorerApp.GlobalPreferences.Save("");
				DialogResult = DialogResult.OK;
				Close();
			};
		}
	}

}
